/*
 * Exercises the HTTP handlers, modules and Global event logging of three sample sites through the
 * running web host. Page tests read the log files the host writes under .run/web/C:, using Logged,
 * which records a file's length, runs the request and returns only the text appended after it.
 * Other tests compare response bodies, redirects and status codes, or decode a GIF with
 * System.Drawing. Post replays a page's hidden fields together with given name and value pairs to
 * drive postbacks. LogDir is also used by Ex02Tests.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>008_Chapter14 (page, handlers, Global with 042's LogEvent), 037_HttpHandlers and 042_HTTPModules.</summary>
    public class HandlersModulesTests
    {
        const string Chapter14 = Web.Samples + "008_Chapter14/";
        const string Handlers = Web.Samples + "037_HttpHandlers/";
        const string Modules = Web.Samples + "042_HTTPModules/";
        /// <summary>
        /// This is the first line of the bodies from both 008 and 042, as the tests on Chap14_06
        /// and ErrorReport expect.
        /// </summary>
        const string ModuleLine = "beginRequest : HTTP 모듈 안에서<br>";

        /// <summary>
        /// Walks up from the test binaries' folder until it reaches the one holding Enterprise.sln.
        /// </summary>
        internal static readonly string LogDir = FindLogDir(AppDomain.CurrentDomain.BaseDirectory);

        /// <summary>
        /// Trimming '/' makes GetDirectoryName go up one level, turning "/a/b/bin/" into "/a/b"
        /// rather than "/a/b/bin".
        /// </summary>
        static string FindLogDir(string dir) =>
            File.Exists(Path.Combine(dir, "Enterprise.sln")) ? Path.Combine(dir, ".run", "web", "C:")
                : FindLogDir(Path.GetDirectoryName(dir.TrimEnd('/')));

        /// <summary>What a request adds to a C:\ log file of the web host.</summary>
        static string Logged(string name, Action request)
        {
            string log = Path.Combine(LogDir, name);
            // Starts at 0 when the log does not exist yet, so the whole new file counts as added.
            long from = File.Exists(log) ? new FileInfo(log).Length : 0;
            request();
            // The file is opened with shared read-write access because the host may still be
            // writing to it.
            using (var file = new FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                file.Position = from;
                return new StreamReader(file, Encoding.UTF8).ReadToEnd();
            }
        }

        /// <summary>
        /// fields alternate name and value; for example, "Button1", "Button1" sets form["Button1"]
        /// = "Button1" on top of the page's hidden fields.
        /// </summary>
        static HttpResponseMessage Post(HttpClient browser, string url, string page, params string[] fields)
        {
            var form = Web.Hidden(page);
            for (int i = 0; i < fields.Length; i += 2) form[fields[i]] = fields[i + 1];
            return browser.PostAsync(url, new FormUrlEncodedContent(form)).Result;
        }

        [Fact]
        public void Chap14Ex01_LogsEachPageAndApplicationStageInOrder()
        {
            // The pause lets lines written after the response has been sent reach the file before
            // it is read.
            string added = Logged("Chap14_Ex01.log", () => { Web.Get(Chapter14 + "Chap14_Ex01.aspx"); Thread.Sleep(500); });
            // Lines without a tab are skipped; the stage name is the second tab-separated field.
            string[] stages = added.Replace("\r", "").Split('\n').Where(l => l.Contains("\t")).Select(l => l.Split('\t')[1]).ToArray();
            string[] expected = { "Global_BeginRequest", "Application_BeginRequest", "Application_AuthenticateRequest",
                "Application_ResolveRequestCache", "페이지 생성", "Application_AcquireRequestState",
                "Application_PreRequestHandlerExecute", "처리 페이지 생성(Init)", "처리 페이지 로드(Load)",
                "처리 페이지 언로드(Unload)", "Application_PostRequestHandlerExecute", "Application_ReleaseRequestState",
                "필터링 처리 수행", "Application_UpdateRequestCache", "Application_EndRequest" };
            // Start and end of the application and the session come only now and then; Mono sends the headers
            // and content when the response is flushed, before or after EndRequest.
            string[] sending = { "Application_PreSendRequestHeaders", "Application_PreSendRequestContent" };
            // This drops the events that do not come on every request and the two sending events
            // whose place varies, leaving a fixed order to compare.
            Assert.Equal(expected, stages.Where(s => !s.StartsWith("Session_") && s != "Application_Start"
                && s != "Application_End" && !sending.Contains(s)).ToArray());
            // For the sending events, only their order relative to each other is checked.
            Assert.Equal(sending, stages.Where(s => sending.Contains(s)).ToArray());
        }

        [Fact]
        public void Chap14Ex01_Button1sErrorReachesApplicationError()
        {
            using (var browser = Web.Browser())
            {
                string page = browser.GetStringAsync(Chapter14 + "Chap14_Ex01.aspx").Result;
                HttpResponseMessage response = null;
                // The response is captured inside the lambda so its status can be checked once
                // Logged has read the log.
                string added = Logged("Chap14_Ex01.log", () => response = Post(browser, Chapter14 + "Chap14_Ex01.aspx", page, "Button1", "Button1"));
                Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode);
                Assert.Contains("\tApplication_Error : ", added);
            }
        }

        [Fact]
        public void Chap14_06_AnswersItsHeading_BetweenLogEventsLineAndGlobalsEndRequestLine()
        {
            // The whole body is checked: the module's line, then the handler's heading, then the
            // EndRequest line of Global.
            Assert.Equal(ModuleLine + "<H3>Chap14_06.ashx : HTTP 핸들러 테스트</H3>LogEvent_EndRequest : Global.aspx 안에서<br>",
                Web.Get(Chapter14 + "Chap14_06.ashx"));
        }

        static Bitmap Picture(string query, out HttpResponseMessage response)
        {
            using (var browser = Web.Browser())
            {
                response = browser.GetAsync(Chapter14 + "Chap14_08.ashx?" + query).Result;
                byte[] bytes = response.Content.ReadAsByteArrayAsync().Result;
                // The GIF signature is checked before decoding, so a text error page fails here
                // rather than inside Bitmap.
                Assert.Equal("GIF8", Encoding.ASCII.GetString(bytes, 0, 4));
                return new Bitmap(new MemoryStream(bytes));
            }
        }

        // The GIF's palette rounds each colour a little.
        static bool Near(Color expected, Color actual) =>
            Math.Abs(expected.R - actual.R) < 40 && Math.Abs(expected.G - actual.G) < 40 && Math.Abs(expected.B - actual.B) < 40;

        [Fact]
        public void Chap14_08_DrawsTheTextAsAGif()
        {
            HttpResponseMessage response;
            // %23FF0000 is an escaped "#FF0000", and the Korean text is percent-encoded as UTF-8.
            using (Bitmap gif = Picture("fColor=%23FF0000&bColor=yellow&text=" + Uri.EscapeDataString("한글") + "&angle=10", out response))
            {
                Assert.Equal("image/gif", response.Content.Headers.ContentType.MediaType);
                Assert.Equal(new Size(100, 100), gif.Size);
                // A corner pixel is expected to show only the background colour.
                Assert.True(Near(Color.Yellow, gif.GetPixel(2, 2)));
                // Every pixel of the 100×100 image is scanned for a red one, since where the text
                // lands depends on the angle.
                bool red = false;
                for (int x = 0; x < 100; x++)
                    for (int y = 0; y < 100; y++)
                        red |= Near(Color.Red, gif.GetPixel(x, y));
                Assert.True(red);
            }
        }

        [Fact]
        public void Chap14_08_BadColourDrawsTheErrorPicture_BadAngleFails()
        {
            HttpResponseMessage response;
            // An unknown colour name gives an image with a Wheat background instead of an error.
            using (Bitmap gif = Picture("fColor=nocolour&bColor=yellow&text=x&angle=0", out response))
                Assert.True(Near(Color.Wheat, gif.GetPixel(2, 2)));
            // A non-numeric angle produces a 500 response instead of an image.
            using (var browser = Web.Browser())
                Assert.Equal(HttpStatusCode.InternalServerError,
                    browser.GetAsync(Chapter14 + "Chap14_08.ashx?fColor=red&bColor=yellow&text=x&angle=ten").Result.StatusCode);
        }

        [Fact]
        public void HttpHandlers_AnswerTheirRegisteredPaths()
        {
            Assert.Equal("<H1>HttpHandler Test.</H1>", Web.Get(Handlers + "HandlerTest.axd"));
            string expected = "<H2>MyHandler 테스트</H2><H3>구성파일에 확장자 지정해 등록</H3>";
            // Any path ending in .my reaches the same handler, including one in a subfolder or
            // with a query string.
            Assert.Equal(expected, Web.Get(Handlers + "anything.my"));
            Assert.Equal(expected, Web.Get(Handlers + "sub/other.my?x=1"));
        }

        [Fact]
        public void LogEvent_WritesItsLineAtTheStartOf042sResponses()
        {
            string body = Web.Get(Modules + "ErrorReport.aspx");
            Assert.StartsWith(ModuleLine, body);
            Assert.DoesNotContain("LogEvent_EndRequest", body);
        }

        [Fact]
        public void ErrorLog_WritesTheErrorThenSendsTheUserToErrorPage()
        {
            // A unique missing page name ties both the log entry and the redirect to this request.
            string missing = "missing-" + Guid.NewGuid().ToString("N") + ".aspx";
            // Turning off automatic redirects lets the test see the 302 itself and its Location
            // header.
            var handler = new HttpClientHandler { AllowAutoRedirect = false };
            HttpResponseMessage response = null;
            string added = Logged("Chap14_Ex03.log", () =>
            {
                using (var client = new HttpClient(handler))
                    response = client.GetAsync(Modules + missing + "?q=1").Result;
            });
            Assert.Equal(HttpStatusCode.Found, response.StatusCode);
            // The SourcePage in the redirect leaves out the query string, while the log line
            // includes "?q=1".
            Assert.Equal("/042_HTTPModules/ErrorReport.aspx?SourcePage=/042_HTTPModules/" + missing,
                response.Headers.Location.OriginalString);
            Assert.Contains("에러 !! \nURL : /042_HTTPModules/" + missing + "?q=1\n메세지 : ", added);
            Assert.Contains("\nStackTrace : ", added);
        }

        [Fact]
        public void ChangePath_SendsASignedInUsersHomeToTheirOwnFolder()
        {
            using (var browser = Web.Browser())
            {
                // The default handler follows the redirect, so the final request URI is the login
                // page with its ReturnUrl.
                HttpResponseMessage login = browser.GetAsync(Modules + "ex04/home.aspx?a=1").Result;
                Assert.Contains("/042_HTTPModules/Login.aspx?ReturnUrl=", login.RequestMessage.RequestUri.ToString());
                string page = login.Content.ReadAsStringAsync().Result;
                // The form is posted back to the login URL including ReturnUrl, and the redirect
                // that follows leads back to home.aspx.
                HttpResponseMessage home = Post(browser, login.RequestMessage.RequestUri.ToString(), page,
                    "UserName", "kim", "Password", "kim", "Login", "로그인");
                // The browser's URL stays the requested home page while the content comes from the
                // user's own folder, so the path is changed on the server.
                Assert.Equal(Modules + "ex04/home.aspx?a=1", home.RequestMessage.RequestUri.ToString());
                Assert.Contains("kim 의 홈 페이지 (ex04/users/kim/home.aspx)", home.Content.ReadAsStringAsync().Result);
            }
        }
    }
}
