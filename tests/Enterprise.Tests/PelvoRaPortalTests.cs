using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>The PelvoRa portal framework (issue 13): pages, templates, modules, sign-in, roles, cache.</summary>
    public class PelvoRaPortalTests
    {
        const string Desktop = "Mozilla/5.0 (X11; Linux x86_64; rv:100.0) Gecko/20100101 Firefox/100.0";
        const string Mobile = "Nokia6600/1.0 (4.09.1) SymbianOS/7.0s Series60/2.0 Profile/MIDP-2.0 Configuration/CLDC-1.0";
        const string LoginPage = "/DesktopDefault.aspx?pageid=2";

        /// <summary>A browser that keeps cookies and shows redirects instead of following them.</summary>
        sealed class Client
        {
            readonly HttpClient http;
            public HttpStatusCode Status;
            public string Location, Body;

            public Client(string userAgent = Desktop)
            {
                http = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer(), AllowAutoRedirect = false });
                http.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", userAgent);
            }

            public string Get(string path) => Send(new HttpRequestMessage(HttpMethod.Get, Web.PelvoRa + path.TrimStart('/')));

            public string Post(string path, Dictionary<string, string> form) =>
                Send(new HttpRequestMessage(HttpMethod.Post, Web.PelvoRa + path.TrimStart('/')) { Content = new FormUrlEncodedContent(form) });

            string Send(HttpRequestMessage request)
            {
                HttpResponseMessage response = http.SendAsync(request).Result;
                Status = response.StatusCode;
                Location = response.Headers.Location?.OriginalString;
                Body = Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result);
                return Body;
            }

            /// <summary>Fills the login form of the page at <paramref name="path"/> and posts it.</summary>
            public void SignIn(string path, string id, string password)
            {
                Get(path);
                var form = new Dictionary<string, string>();
                foreach (Match input in Regex.Matches(Body, "<input[^>]*>"))
                {
                    string name = Regex.Match(input.Value, "name=\"([^\"]*)\"").Groups[1].Value;
                    if (name == "" || input.Value.Contains("type=\"submit\"")) continue;
                    form[name] = name.EndsWith("txtLoginID") ? id : name.EndsWith("txtLoginPassword") ? password
                        : WebUtility.HtmlDecode(Regex.Match(input.Value, "value=\"([^\"]*)\"").Groups[1].Value);
                }
                form[Regex.Match(Body, "name=\"([^\"]*btnLogin)\"").Groups[1].Value] = "로그인";
                Post(WebUtility.HtmlDecode(Regex.Match(Body, "<form[^>]*action=\"([^\"]*)\"").Groups[1].Value), form);
            }
        }

        static Client SignedIn(string id)
        {
            var client = new Client();
            client.SignIn(LoginPage, id, id);
            Assert.Equal(HttpStatusCode.Found, client.Status);
            return client;
        }

        /// <summary>The markup of a template's pane, up to the next pane or the end of the form ("" when hidden).</summary>
        static string Pane(string body, string pane)
        {
            int start = body.IndexOf("_" + pane + "\"");
            if (start < 0) return "";
            int end = body.IndexOf("Pane\"", start + pane.Length + 2);
            return body.Substring(start, (end < 0 ? body.IndexOf("</form>", start) : end) - start);
        }

        [Fact]
        public void Default_SendsDesktopBrowsersToDesktopDefaultAndMobileOnesToMobileDefault()
        {
            var desktop = new Client();
            desktop.Get("/");
            Assert.EndsWith("/DesktopDefault.aspx", desktop.Location);

            var mobile = new Client(Mobile);
            mobile.Get("/Default.aspx");
            Assert.EndsWith("/MobileDefault.aspx", mobile.Location);
            mobile.Get("/MobileDefault.aspx");
            Assert.Equal(HttpStatusCode.OK, mobile.Status);
        }

        [Fact]
        public void EveryPageOfTheConfiguration_OpensWithItsTemplate()
        {
            string sql = File.ReadAllText(FindUp("db/PelvoRa.sql"));
            var templates = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(sql, @"\((\d+), '(\w+)', '/Templates/\w+\.ascx'\)"))
                templates[m.Groups[1].Value] = m.Groups[2].Value;
            var guest = new Client();
            var admin = SignedIn("admin");
            int pages = 0;
            foreach (Match m in Regex.Matches(sql, @"\((\d+), \d+, \d+, '[^']+', (\d+), '([^']+)'\)"))
            {
                bool open = m.Groups[3].Value == "All Users;";
                // Signed-in users' club pages fill the "my clubs" list with issue 17's Club_GetUserClubs.
                if (!open && m.Groups[2].Value == "3") continue;
                // Issue 20's product page needs ?prodId=, its badge page ?kind=, and its cart page only alerts.
                if (m.Groups[1].Value == "52" || m.Groups[1].Value == "53" || m.Groups[1].Value == "82") continue;
                string body = (open ? guest : admin).Get("/DesktopDefault.aspx?pageid=" + m.Groups[1].Value);
                Assert.True(HttpStatusCode.OK == (open ? guest : admin).Status, "page " + m.Groups[1].Value);
                Assert.Contains("class=\"" + templates[m.Groups[2].Value] + "\"", body);
                pages++;
            }
            Assert.True(pages > 30);
        }

        [Fact]
        public void ModulesGoIntoTheirPanes_AndEmptyPanesStayHidden()
        {
            string body = new Client().Get(LoginPage);
            Assert.Contains("Rolloverhyperlink1", Pane(body, "LeftPane"));
            Assert.Contains("txtLoginID", Pane(body, "ContentPane"));
            Assert.DoesNotContain("RightPane", body);
        }

        [Fact]
        public void ModuleWithCacheTime_IsServedFromTheCache()
        {
            // The general menu of the admin page (관리메인) has CacheTime 5: after 5 s the first request renders it
            // (its controls keep view state), the next one writes the cached text (no controls, less view state).
            var admin = SignedIn("admin");
            Thread.Sleep(6000);
            string rendered = admin.Get("/DesktopDefault.aspx?pageid=80");
            string cached = admin.Get("/DesktopDefault.aspx?pageid=80");
            Assert.Contains("hyplnkAdmin", Pane(cached, "LeftPane"));
            Assert.Equal(Pane(rendered, "LeftPane"), Pane(cached, "LeftPane"));
            Func<string, int> viewState = b => Regex.Match(b, "id=\"__VIEWSTATE\" value=\"([^\"]*)\"").Groups[1].Value.Length;
            Assert.True(viewState(cached) < viewState(rendered));
        }

        [Fact]
        public void GuestOnAMembersPage_SignsInAndComesBack()
        {
            var guest = new Client();
            guest.Get("/DesktopDefault.aspx?pageid=70&x=1");
            Assert.Equal(HttpStatusCode.Found, guest.Status);
            string login = guest.Location;
            Assert.Equal(LoginPage + "&ReturnUrl=/DesktopDefault.aspx?pageid=70$x=1", login);

            guest.SignIn(login, "member", "wrong");
            Assert.Equal(HttpStatusCode.OK, guest.Status);
            Assert.Contains("맞지 안습니다", guest.Body);

            guest.SignIn(login, "member", "member");
            Assert.Equal("/DesktopDefault.aspx?pageid=70&x=1", guest.Location);
            guest.Get(guest.Location);
            Assert.Equal(HttpStatusCode.OK, guest.Status);
            Assert.Contains("class=\"MyPageTemplate01\"", guest.Body);
        }

        [Fact]
        public void MemberWithoutThePagesRoles_GetsAccessDenied()
        {
            var member = SignedIn("member");
            member.Get("/DesktopDefault.aspx?pageid=80");
            Assert.Equal("/Admin/AccessDenied.aspx", member.Location);
            member.Get("/DesktopDefault.aspx?pageid=81");
            Assert.Equal("/Admin/AccessDenied.aspx", member.Location);
            member.Get(member.Location);
            Assert.Contains("권한이 없습니다", member.Body);

            // AdminTemplate011 sends guests there too, not to the login page.
            var guest = new Client();
            guest.Get("/DesktopDefault.aspx?pageid=81");
            Assert.Equal("/Admin/AccessDenied.aspx", guest.Location);
        }

        [Fact]
        public void GeneralMenu_ShowsTheAdminLinkToTheAdministratorOnly()
        {
            Assert.DoesNotContain("hyplnkAdmin", new Client().Get(LoginPage));
            Assert.DoesNotContain("hyplnkAdmin", SignedIn("member").Get(LoginPage));
            Assert.Matches("hyplnkAdmin\" href=\"/DesktopDefault.aspx\\?pageid=80\">관리</a>", SignedIn("admin").Get(LoginPage));
        }

        static string FindUp(string path)
        {
            for (var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); dir != null; dir = dir.Parent)
                if (File.Exists(Path.Combine(dir.FullName, path))) return Path.Combine(dir.FullName, path);
            throw new FileNotFoundException(path);
        }
    }
}
