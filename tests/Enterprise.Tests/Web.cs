using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;

// The tests share the running whole: its databases, its mail drop folder, and web servers whose pages draw text with
// libgdiplus, whose Pango text drawing is not safe on two threads at once (the server process dies). They run one
// at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Enterprise.Tests
{
    /// <summary>Requests pages of the web parts that ./start.sh serves.</summary>
    static class Web
    {
        public const string Samples = "http://127.0.0.1:8080/";
        public const string PelvoRa = "http://127.0.0.1:8044/";

        /// <summary>A client of its own, keeping cookies like a browser does.</summary>
        public static HttpClient Browser() =>
            new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() });

        /// <summary>Opens a page in the given browser.</summary>
        public static string Open(HttpClient browser, string url)
        {
            return browser.GetStringAsync(url).Result;
        }

        /// <summary>The hidden fields (__VIEWSTATE, __EVENTVALIDATION, ...) of a page's form.</summary>
        public static Dictionary<string, string> Hidden(string page)
        {
            var form = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(page, "<input type=\"hidden\" name=\"(__\\w+)\" id=\"\\w+\" value=\"([^\"]*)\""))
                form[m.Groups[1].Value] = m.Groups[2].Value;
            return form;
        }

        /// <summary>Posts the page's form back as a browser does: its hidden fields plus the given ones.</summary>
        public static string PostBack(HttpClient browser, string url, string page, IDictionary<string, string> fields)
        {
            Dictionary<string, string> form = Hidden(page);
            foreach (var field in fields)
                form[field.Key] = field.Value;
            HttpResponseMessage response = browser.PostAsync(url, new FormUrlEncodedContent(form)).Result;
            return Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result);
        }

        /// <summary>Posts the page back as a click on a link or grid command: the postback target plus the given fields.</summary>
        public static string Click(HttpClient browser, string url, string page, string target,
            IDictionary<string, string> fields = null, string argument = "")
        {
            var form = new Dictionary<string, string>(fields ?? new Dictionary<string, string>());
            form["__EVENTTARGET"] = target;
            form["__EVENTARGUMENT"] = argument;
            return PostBack(browser, url, page, form);
        }

        public static string Get(string url)
        {
            using (var client = Browser())
            {
                HttpResponseMessage response = client.GetAsync(url).Result;
                string body = Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result);
                return body;
            }
        }
    }
}
