using System.Net;
using System.Net.Http;
using System.Text;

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
