using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>What the PelvoRa tests share: a browser of the portal and the steps several areas take.</summary>
    public static class PelvoRa
    {
        public const string LoginPage = "/DesktopDefault.aspx?pageid=2";

        /// <summary>A browser: keeps cookies, shows redirects instead of following them, and posts the form of the
        /// last page it got as a browser fills it.</summary>
        public sealed class Client
        {
            public readonly CookieContainer Cookies = new CookieContainer();
            readonly HttpClient http;
            public HttpResponseMessage Response;
            public HttpStatusCode Status;
            public Uri Url;
            public string Location, Body;
            public byte[] Bytes;

            public Client(string userAgent = null)
            {
                http = new HttpClient(new HttpClientHandler { CookieContainer = Cookies, AllowAutoRedirect = false });
                if (userAgent != null) http.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", userAgent);
            }

            public string Get(string path, string referer = null)
            {
                var request = new HttpRequestMessage(HttpMethod.Get, new Uri(new Uri(Web.PelvoRa), path));
                if (referer != null) request.Headers.Referrer = new Uri(new Uri(Web.PelvoRa), referer);
                return Send(request);
            }

            /// <summary>The bytes at <paramref name="path"/>, fetched with this browser's cookies; the page it shows stays.</summary>
            public byte[] Fetch(string path) => http.GetByteArrayAsync(new Uri(new Uri(Web.PelvoRa), path)).Result;

            string Send(HttpRequestMessage request)
            {
                Url = request.RequestUri;
                Response = http.SendAsync(request).Result;
                Status = Response.StatusCode;
                Location = Response.Headers.Location?.OriginalString;
                Bytes = Response.Content.ReadAsByteArrayAsync().Result;
                return Body = Encoding.UTF8.GetString(Bytes);
            }

            /// <summary>The name of the (n-th) form field whose id is <paramref name="id"/>, in naming containers or not.</summary>
            public string Name(string id, int n = 0) => Regex.Matches(Body, "name=\"((?:[^\"]*\\$)?" + Regex.Escape(id) + ")\"")[n].Groups[1].Value;

            /// <summary>The target of the (n-th) postback link whose target holds <paramref name="id"/>.</summary>
            public string Link(string id, int n = 0) => Links(Body, id)[n].Groups[1].Value;

            /// <summary>The target of the last postback link holding <paramref name="id"/> before the text <paramref name="before"/>.</summary>
            public string Link(string id, string before)
            {
                var links = Links(Body.Substring(0, Body.IndexOf(before, StringComparison.Ordinal)), id);
                return links[links.Count - 1].Groups[1].Value;
            }

            static MatchCollection Links(string body, string id) =>
                Regex.Matches(body, "__doPostBack\\((?:&#39;|')([^&']*" + Regex.Escape(id) + "[^&']*)(?:&#39;|')");

            /// <summary>The target of the (n-th) postback link that reads <paramref name="text"/>.</summary>
            public string LinkText(string text, int n = 0) =>
                Regex.Matches(Body, "__doPostBack\\(&#39;([^&]*)&#39;,&#39;&#39;\\)\">" + Regex.Escape(text) + "<")[n].Groups[1].Value;

            /// <summary>The text of the page's alert.</summary>
            public string Alert => Regex.Match(Body, "alert\\('([^']*)'\\)").Groups[1].Value;

            /// <summary>Posts the page's form as a browser fills it, changed by <paramref name="set"/> (a key is a field's
            /// name or id; null leaves the field out), with the chosen <paramref name="files"/> (by input id or name; the other
            /// file inputs go empty, as a browser sends them).</summary>
            public string Post(Dictionary<string, string> set, Dictionary<string, (string, byte[])> files = null)
            {
                var form = new Dictionary<string, string>();
                var fileInputs = new List<string>();
                foreach (Match input in Regex.Matches(Body, "<input[^>]*>"))
                {
                    string tag = input.Value, name = Attr(tag, "name"), type = Attr(tag, "type");
                    if (type == "file") fileInputs.Add(name);
                    if (name == "" || tag.Contains("disabled") || Regex.IsMatch(type, "^(submit|button|image|file)$")
                        || (type == "checkbox" || type == "radio") && !tag.Contains("checked")) continue;
                    form[name] = Regex.IsMatch(tag, "\\bvalue=\"") ? Attr(tag, "value") : type == "checkbox" ? "on" : "";
                }
                foreach (Match select in Regex.Matches(Body, "<select[^>]*>.*?</select>", RegexOptions.Singleline))
                {
                    string head = Regex.Match(select.Value, "<select[^>]*>").Value;
                    var options = Regex.Matches(select.Value, "<option[^>]*>").Cast<Match>().Select(m => m.Value).ToList();
                    // A list box sends nothing while none of its rows is chosen.
                    string chosen = options.FirstOrDefault(o => o.Contains("selected=")) ?? (head.Contains("size=") ? null : options.FirstOrDefault());
                    if (chosen != null && !head.Contains("disabled")) form[Attr(head, "name")] = Attr(chosen, "value");
                }
                foreach (Match area in Regex.Matches(Body, "<textarea[^>]*name=\"([^\"]*)\"[^>]*>\r?\n?(.*?)</textarea>", RegexOptions.Singleline))
                    form[WebUtility.HtmlDecode(area.Groups[1].Value)] = WebUtility.HtmlDecode(area.Groups[2].Value);
                foreach (var pair in set)
                {
                    string name = Field(pair.Key, form);
                    if (pair.Value == null) form.Remove(name); else form[name] = pair.Value;
                }

                HttpContent content;
                if (files == null && !Regex.IsMatch(Body, "<form[^>]*multipart/form-data"))
                    content = new StringContent(string.Join("&", form.Select(f => WebUtility.UrlEncode(f.Key) + "=" + WebUtility.UrlEncode(f.Value))),
                        Encoding.UTF8, "application/x-www-form-urlencoded");
                else
                {
                    var multipart = new MultipartFormDataContent();
                    foreach (var field in form) multipart.Add(new StringContent(field.Value), field.Key);
                    foreach (string name in fileInputs)
                    {
                        var chosen = (files ?? new Dictionary<string, (string, byte[])>()).Where(f => f.Key == name || f.Key == name.Split('$').Last())
                            .Select(f => f.Value).FirstOrDefault();
                        if (chosen.Item1 != null && chosen.Item1 != "") { multipart.Add(new ByteArrayContent(chosen.Item2), name, chosen.Item1); continue; }
                        var empty = new ByteArrayContent(new byte[0]);
                        empty.Headers.ContentDisposition = new ContentDispositionHeaderValue("form-data") { Name = "\"" + name + "\"", FileName = "\"\"" };
                        empty.Headers.ContentType = new MediaTypeHeaderValue("application/octet-stream");
                        multipart.Add(empty);
                    }
                    content = multipart;
                }
                string action = WebUtility.HtmlDecode(Regex.Match(Body, "<form[^>]*action=\"([^\"]*)\"").Groups[1].Value);
                return Send(new HttpRequestMessage(HttpMethod.Post, new Uri(Url, action)) { Content = content });
            }

            /// <summary>The name of the field a key of Post means: the key, or the name of the field whose id it is.</summary>
            string Field(string key, Dictionary<string, string> form)
            {
                Match image = Regex.Match(key, "^(.+)(\\.[xy])$");
                if (form.ContainsKey(key) || key.StartsWith("__")) return key;
                if (image.Success) return Field(image.Groups[1].Value, form) + image.Groups[2].Value;
                Match name = Regex.Match(Body, "name=\"((?:[^\"]*\\$)?" + Regex.Escape(key) + ")\"");
                return name.Success ? name.Groups[1].Value : key;
            }

            static string Attr(string tag, string name) => WebUtility.HtmlDecode(Regex.Match(tag, "\\b" + name + "=\"([^\"]*)\"").Groups[1].Value);

            /// <summary>Presses the (n-th) button <paramref name="button"/>.</summary>
            public string Press(string button, int n = 0) => Post(new Dictionary<string, string> { [Name(button, n)] = "x" });

            /// <summary>Clicks the image button <paramref name="id"/> at (x, y), with the fields <paramref name="set"/>.</summary>
            public string Click(string id, int x = 1, int y = 1, Dictionary<string, string> set = null) =>
                Post(new Dictionary<string, string>(set ?? new Dictionary<string, string>()) { [id + ".x"] = x.ToString(), [id + ".y"] = y.ToString() });

            /// <summary>Presses a postback link (LinkButton, pager, calendar) with the fields <paramref name="set"/>.</summary>
            public string PostBack(string target, string argument = "", Dictionary<string, string> set = null) =>
                Post(new Dictionary<string, string>(set ?? new Dictionary<string, string>()) { ["__EVENTTARGET"] = target, ["__EVENTARGUMENT"] = argument });

            /// <summary>Fills and posts the login form of the page at <paramref name="path"/>.</summary>
            public string LogIn(string path, string id, string password)
            {
                Get(path);
                return Post(new Dictionary<string, string> { ["txtLoginID"] = id, ["txtLoginPassword"] = password, ["btnLogin"] = "로그인" });
            }

            /// <summary>Signs in on the login page (admin's and member's password is their ID) and checks the site took it.</summary>
            public Client SignIn(string id, string password = null)
            {
                LogIn(LoginPage, id, password ?? id);
                Assert.Equal(HttpStatusCode.Found, Status);
                return this;
            }
        }

        /// <summary>A file or folder under 044_PelvoRa/src.</summary>
        public static string Src(string path) => Path.Combine(Mail.Root, "044_PelvoRa", "src", path.TrimStart('/'));

        public static string Tag() => Guid.NewGuid().ToString("N").Substring(0, 8);

        public static bool IsGif(byte[] bytes) => bytes.Length > 4 && Encoding.ASCII.GetString(bytes, 0, 4) == "GIF8";

        /// <summary>The subjects a board list (lectures, club boards) shows, in order.</summary>
        public static string[] Rows(string body) =>
            Regex.Matches(body, "group0=\\d+:\\d+'>([^<]*)</a>").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();

        /// <summary>The markup of a template's pane, up to the next pane or the end of the form ("" when hidden).</summary>
        public static string Pane(string body, string pane)
        {
            int start = body.IndexOf("_" + pane + "\"");
            if (start < 0) return "";
            int end = body.IndexOf("Pane\"", start + pane.Length + 2);
            return body.Substring(start, (end < 0 ? body.IndexOf("</form>", start) : end) - start);
        }

        /// <summary>A resident number (주민번호) with a right check digit, unique enough for a run.</summary>
        public static string[] Joomin(Random random)
        {
            string digits = string.Format("{0:00}{1:00}{2:00}1{3:00000}", random.Next(50, 100), random.Next(1, 13), random.Next(1, 29), random.Next(100000));
            int sum = digits.Select((c, i) => (c - '0') * new[] { 2, 3, 4, 5, 6, 7, 8, 9, 2, 3, 4, 5 }[i]).Sum();
            return new[] { digits.Substring(0, 6), digits.Substring(6) + (11 - sum % 11) % 10 };
        }

        /// <summary>The joining form of a new user <paramref name="id"/> (password "pw" + id).</summary>
        public static Dictionary<string, string> JoinForm(string id, string[] joomin) => new Dictionary<string, string>
        {
            ["txtUserID"] = id, ["txtName"] = "시험", ["txtPassword"] = "pw" + id, ["txtPasswordConfirm"] = "pw" + id,
            ["txtEmail"] = id + "@127.0.0.1", ["txtJoomin1"] = joomin[0], ["txtJoomin2"] = joomin[1],
            ["drpdnlstYear"] = "1980", ["drpdnlstMonth"] = "5", ["drpdnlstDay"] = "6", ["txtPhone"] = "02-111-2222",
            ["txtZip1"] = "135", ["txtZip2"] = "080", ["txtAddress1"] = "서울시 강남구 역삼동", ["txtAddress2"] = "1번지", ["btnSubmit"] = "1",
        };

        /// <summary>Creates a club of a new name (category 1) with ClubCreate; its ID is read from the sysop's "my clubs" list.</summary>
        public static int CreateClub(Client sysop, string publicType, out string name)
        {
            name = "시험클럽-" + Tag();
            sysop.Get("/DesktopDefault.aspx?pageid=32");
            sysop.Post(new Dictionary<string, string> { ["txtClubName"] = name, ["drpdnlstClass"] = "1", ["rdobtnlstPublicType"] = publicType,
                ["txtIntro"] = "시험용 클럽", ["btnSubmit"] = "만들기" });
            Assert.Contains("클럽을 만들었습니다.", sysop.Body);
            return int.Parse(Regex.Match(sysop.Get("/DesktopDefault.aspx?pageid=30"), "<option value=\"(\\d+)\">" + name + "</option>").Groups[1].Value);
        }

        /// <summary>Removes a club on its management page (클럽관리).</summary>
        public static void RemoveClub(Client sysop, int clubId)
        {
            sysop.Get("/DesktopDefault.aspx?pageid=34&clubId=" + clubId);
            sysop.PostBack(sysop.Link("lnkbtnRemoveClub"));
            Assert.Contains("alert('클럽을 삭제하였습니다.')", sysop.Body);
        }
    }
}
