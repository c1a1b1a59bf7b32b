using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>The PelvoRa portal framework: pages, templates, modules, sign-in, roles, cache.</summary>
    public class PelvoRaPortalTests
    {
        const string Desktop = "Mozilla/5.0 (X11; Linux x86_64; rv:100.0) Gecko/20100101 Firefox/100.0";
        const string Mobile = "Nokia6600/1.0 (4.09.1) SymbianOS/7.0s Series60/2.0 Profile/MIDP-2.0 Configuration/CLDC-1.0";

        [Fact]
        public void Default_SendsDesktopBrowsersToDesktopDefaultAndMobileOnesToMobileDefault()
        {
            var desktop = new Client(Desktop);
            desktop.Get("/");
            Assert.EndsWith("/DesktopDefault.aspx", desktop.Location);

            var mobile = new Client(Mobile);
            mobile.Get("/Default.aspx");
            Assert.EndsWith("/MobileDefault.aspx", mobile.Location);
            mobile.Get("/MobileDefault.aspx");
            Assert.Equal(HttpStatusCode.OK, mobile.Status);
        }

        /// <summary>The query keys the site's own links to a page carry (the other pages take none): the board lists'
        /// links and buttons (posts of db/PelvoRa.sql: lecture 1 and club notice 1 are admin's), the download list's
        /// edit and review links, the club pages' links (club 1, admin's; its board 2), the shop's product links and
        /// the admin page's badge links.</summary>
        static readonly Dictionary<int, string> Keys = new Dictionary<int, string>
        {
            [12] = "&TableId=1&page=0&group0=1:1", [13] = "&TableId=1", [14] = "&id=1&page=0&TableId=1", [15] = "&id=1&page=0&TableId=1",
            [22] = "&id=1", [23] = "&id=1&page=0", [31] = "&classId=1", [33] = "&clubId=1", [34] = "&clubId=1", [35] = "&clubId=1",
            [36] = "&clubId=1&TableId=2", [37] = "&TableId=2&clubId=1&page=0&group0=1:1", [38] = "&TableId=2&clubId=1",
            [39] = "&pid=1&page=0&clubId=1&TableId=2", [40] = "&pid=1&page=0&clubId=1&TableId=2",
            [42] = "&TableId=2&page=0&group0=1:1", [43] = "&TableId=2", [44] = "&id=1&page=0&TableId=2", [45] = "&id=1&page=0&TableId=2",
            [52] = "&prodId=1", [82] = "&kind=B",
        };

        [Fact]
        public void EveryPageOfTheConfiguration_OpensWithItsTemplate()
        {
            // Every page of the Pages table, as a guest where all users may see it, else as the administrator. The
            // cart page (쇼핑장바구니) is left out: its module only alerts and ends the response (PelvoRaShopTests).
            var pages = new List<(int Id, string Roles, string Template)>();
            using (var cn = new SqlConnection("Server=127.0.0.1;Database=PelvoRa;User ID=sa;Password=;"))
            {
                cn.Open();
                var cmd = new SqlCommand("SELECT p.PageID, p.AuthorizedRoles, t.TemplateSrc FROM Pages p JOIN PageTemplates t ON t.TemplateID = p.TemplateID", cn);
                using (SqlDataReader dr = cmd.ExecuteReader())
                    while (dr.Read()) pages.Add((dr.GetInt32(0), dr.GetString(1), System.IO.Path.GetFileNameWithoutExtension(dr.GetString(2))));
            }
            var guest = new Client();
            var admin = new Client().SignIn("admin");
            foreach (var page in pages.Where(p => p.Id != 53))
            {
                var client = page.Roles.Contains("All Users") ? guest : admin;
                string body = client.Get("/DesktopDefault.aspx?pageid=" + page.Id + (Keys.ContainsKey(page.Id) ? Keys[page.Id] : ""));
                Assert.True(HttpStatusCode.OK == client.Status, "page " + page.Id);
                Assert.Contains("class=\"" + page.Template + "\"", body);
            }
            Assert.True(pages.Count > 40);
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
            var admin = new Client().SignIn("admin");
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

            guest.LogIn(login, "member", "wrong");
            Assert.Equal(HttpStatusCode.OK, guest.Status);
            Assert.Contains("맞지 안습니다", guest.Body);

            guest.LogIn(login, "member", "member");
            Assert.Equal("/DesktopDefault.aspx?pageid=70&x=1", guest.Location);
            guest.Get(guest.Location);
            Assert.Equal(HttpStatusCode.OK, guest.Status);
            Assert.Contains("class=\"MyPageTemplate01\"", guest.Body);

            // The administrators' page (AdminTemplate01) keeps the whole address too.
            guest = new Client();
            guest.Get("/DesktopDefault.aspx?pageid=80&x=1");
            Assert.Equal(LoginPage + "&ReturnUrl=/DesktopDefault.aspx?pageid=80$x=1", guest.Location);
        }

        [Fact]
        public void MemberWithoutThePagesRoles_GetsAccessDenied()
        {
            var member = new Client().SignIn("member");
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
            Assert.DoesNotContain("hyplnkAdmin", new Client().SignIn("member").Get(LoginPage));
            Assert.Matches("hyplnkAdmin\" href=\"/DesktopDefault.aspx\\?pageid=80\">관리</a>", new Client().SignIn("admin").Get(LoginPage));
        }
    }
}
