/*
 * Tests the home site's pages through a Client for browser sessions and through HttpClient where
 * the raw response, headers or a SOAP call are needed. Covered here: signing in and out by the
 * login module and the login box, joining and later editing one's own details, the joining web
 * service, the hot news block and the fragment board that the administrator edits, the fragment
 * board's popup, the signed-in user's info box, announcements and contacts, a stored document, the
 * welcome image and a validated sample form. Tests that change shared settings put them back
 * afterwards (the hot news text is posted again, and the fragment board is reset in a finally
 * block), so other tests see the seeded state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa home, sign-in, joining, admin settings, announcements, contacts, documents.</summary>
    public class PelvoRaHomeTests
    {
        /// <summary>
        /// The join page also serves as the page where a signed-in user edits their details.
        /// </summary>
        const string Home = "/DesktopDefault.aspx", JoinPage = Home + "?pageid=3";
        /// <summary>
        /// The edit page for the home page's fragment board module, number 14.
        /// </summary>
        const string EditFrag = "/Home/Admin/EditFragBoard.aspx?mcKey=__Module14&mId=14";

        [Fact]
        public void LoginModule_RefusesAWrongPassword_SignsIn_AndMakesTheWelcomeImage()
        {
            var browser = new Client();
            browser.LogIn(LoginPage, "member", "wrong");
            Assert.Contains("alert('입력하신 ID나 비밀번호가 맞지 안습니다.')", browser.Body);

            browser = new Client().SignIn("member");
            // After a successful sign-in the client is redirected to the site root.
            Assert.Equal("/", browser.Location);
            string home = browser.Get(Home);
            Assert.Contains("<img src='/User/UserDir/Users1/member/Welcome.gif'", home);
            // Fetched with a plain HttpClient that has no session, which shows the welcome image
            // exists as a file at that address.
            Assert.True(IsGif(new HttpClient().GetByteArrayAsync(Web.PelvoRa + "User/UserDir/Users1/member/Welcome.gif").Result));
        }

        [Fact]
        public void LoginBox_SignsInAndOut()
        {
            var browser = new Client();
            browser.Get(Home);
            // The first attempt uses a wrong password, so the box shows the refusal message.
            browser.Click("rolingbtnLogin", set: new Dictionary<string, string> { { "txtLoginID1", "admin" }, { "txtLoginPassword1", "nimda" } });
            Assert.Contains("맞지 안습니다", browser.Body);

            browser.Get(Home);
            browser.Click("rolingbtnLogin", set: new Dictionary<string, string> { { "txtLoginID1", "admin" }, { "txtLoginPassword1", "admin" } });
            Assert.Equal("/Default.aspx", browser.Location);
            Assert.Contains("/User/UserDir/Users1/admin/Welcome.gif", browser.Get(Home));

            // Signing out redirects home, where the login box is shown again and the welcome image
            // is gone.
            browser.Click("rolingbtnLogout");
            Assert.Equal(Home, browser.Location);
            Assert.Contains("txtLoginID1", browser.Get(Home));
            Assert.DoesNotContain("Welcome.gif", browser.Body);
        }

        [Fact]
        public void Joining_AddsAUser_WhoChangesTheirOwnDetails()
        {
            var random = new Random();
            // A random ID of "t" and seven digits, so that repeated runs do not collide with IDs
            // made earlier.
            string id = "t" + random.Next(1000000, 9999999);
            var browser = new Client();
            browser.Get(JoinPage);
            browser.Post(JoinForm(id, Joomin(random)));
            // A successful join redirects to page 1 and signs the new user in, which is why their
            // welcome image shows on the home page.
            Assert.Equal(Home + "?pageid=1", browser.Location);
            Assert.Contains("/User/UserDir/Users1/" + id + "/Welcome.gif", browser.Get(Home));

            // The form comes filled in; an empty password keeps the old one.
            string form = browser.Get(JoinPage);
            // While editing, the ID field is disabled, so the ID cannot change.
            Assert.Matches("value=\"" + id + "\"[^>]*disabled", form);
            Assert.Contains("value=\"02-111-2222\"", form);
            browser.Post(new Dictionary<string, string> { { "txtName", "바뀐이름" }, { "txtPhone", "02-333-4444" }, { "btnSubmit", "1" } });
            Assert.Equal(Home + "?pageid=1", browser.Location);
            Assert.Contains("value=\"02-333-4444\"", browser.Get(JoinPage));
            Assert.Contains("value=\"바뀐이름\"", browser.Body);
            // Signing in with the password used at joining still works, which shows that the edit
            // kept it.
            new Client().SignIn(id, "pw" + id);
        }

        [Fact]
        public void Joining_RefusesATakenIDOrResidentNumber_AWrongCheckDigit_AndADayTheMonthLacks()
        {
            var random = new Random();
            string[] joomin = Joomin(random);
            var browser = new Client();
            browser.Get(JoinPage);
            // "member" already exists, so the join is refused before the resident number is
            // checked.
            browser.Post(JoinForm("member", joomin));
            Assert.Contains("alert('이미 존제하는 ID입니다.')", browser.Body);

            browser.Get(JoinPage);
            // A fixed resident number that is already registered.
            browser.Post(JoinForm("t" + random.Next(1000000, 9999999), new[] { "800101", "1000008" }));
            Assert.Contains("alert('이미 존제하는 주민번호 입니다.')", browser.Body);

            browser.Get(JoinPage);
            // Raises the last digit of the second part by one, wrapping around (for example,
            // "1234567" becomes "1234568" and a final 9 becomes 0), so that the check digit no
            // longer matches.
            joomin[1] = joomin[1].Substring(0, 6) + (joomin[1][6] - '0' + 1) % 10;
            browser.Post(JoinForm("t" + random.Next(1000000, 9999999), joomin));
            Assert.Contains("alert('입력하신 정보가 올바르지 않습니다..')", browser.Body);

            browser.Get(JoinPage);
            var february30 = JoinForm("t" + random.Next(1000000, 9999999), Joomin(random));
            // February 30 does not exist, so the form is refused.
            february30["drpdnlstMonth"] = "2";
            february30["drpdnlstDay"] = "30";
            browser.Post(february30);
            Assert.Contains("alert('입력하신 정보가 올바르지 않습니다..')", browser.Body);
        }

        /// <summary>
        /// Builds a SOAP 1.1 envelope for the joining service, sends it with the matching
        /// SOAPAction header, and returns the text of the &lt;methodResult&gt; element. The
        /// pattern's "." does not cross line breaks, so the result must be on one line; when
        /// nothing matches, an empty string is returned.
        /// </summary>
        static string Soap(string method, string args)
        {
            string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                "<soap:Body><" + method + " xmlns=\"http://tempuri.org/\">" + args + "</" + method + "></soap:Body></soap:Envelope>";
            var request = new HttpRequestMessage(HttpMethod.Post, Web.PelvoRa + "WebServices/Joining.asmx") { Content = new StringContent(envelope, Encoding.UTF8, "text/xml") };
            request.Headers.Add("SOAPAction", "\"http://tempuri.org/" + method + "\"");
            string body = Encoding.UTF8.GetString(new HttpClient().SendAsync(request).Result.Content.ReadAsByteArrayAsync().Result);
            return Regex.Match(body, "<" + method + "Result>(.*)</" + method + "Result>").Groups[1].Value;
        }

        [Fact]
        public void JoiningService_ChecksIDsAndFindsAddresses_OverSoapAndHttpGet()
        {
            // true: the ID is taken (the joining page's script then refuses it).
            Assert.Equal("true", Soap("IDDuplicationCheck", "<inputID>member</inputID>"));
            Assert.Equal("false", Soap("IDDuplicationCheck", "<inputID>nobody99</inputID>"));
            // The service returns an array of strings, each a postal code and an address joined by
            // "$".
            Assert.Equal("<string>135-080$서울시 강남구 역삼동</string><string>135-081$서울시 강남구 역삼1동</string>",
                Soap("GetZipAddrs", "<dongName>역삼</dongName>"));
            // The same method, called by HTTP GET with the dong name URL-escaped.
            Assert.Contains("<string>137-070$서울시 서초구 서초동</string>", Web.Get(Web.PelvoRa + "WebServices/Joining.asmx/GetZipAddrs?dongName=" + Uri.EscapeDataString("서초")));
        }

        [Fact]
        public void Home_ShowsTheHotNews_WhichTheAdministratorEdits()
        {
            string news = "<b>PelvoRa</b>에 오신 것을 환영합니다.";
            // A member's home page has no link for editing the hot news.
            Assert.DoesNotContain("EditHotNews.aspx", new Client().SignIn("member").Get(Home));
            var admin = new Client().SignIn("admin");
            Assert.Contains("HotNewsContent\">" + news + "</div>", admin.Get(Home));
            Assert.Contains("href=\"/Home/Admin/EditHotNews.aspx\">편집</a>", admin.Body);

            admin.Get("/Home/Admin/EditHotNews.aspx");
            // Saving redirects to the root.
            admin.Post(new Dictionary<string, string> { { "txtNewsContent", "<i>새 소식</i>" }, { "btnSave", "1" } });
            Assert.Equal("/", admin.Location);
            // The new text is shown unencoded on the home page to any visitor, here a fresh
            // Client.
            Assert.Contains("HotNewsContent\"><i>새 소식</i></div>", new Client().Get(Home));

            admin.Get("/Home/Admin/EditHotNews.aspx");
            // In the edit box the stored text is shown encoded.
            Assert.Contains("&lt;i&gt;새 소식&lt;/i&gt;</textarea>", admin.Body);
            // Posts the original text again so that other tests see the seeded hot news.
            admin.Post(new Dictionary<string, string> { { "txtNewsContent", news }, { "btnSave", "1" } });
        }

        /// <summary>
        /// The fragment board's markup, from datlstSkinBoard to the first "&lt;/table&gt;";
        /// Singleline lets "." match across line breaks.
        /// </summary>
        static string Fragment(string page) => Regex.Match(page, "datlstSkinBoard.*?</table>", RegexOptions.Singleline).Value;

        [Fact]
        public void FragBoard_ShowsTheNewestPostsInEachTemplate_AsEditFragBoardSetsIt()
        {
            var admin = new Client().SignIn("admin");
            string home = admin.Get(Home);
            // The & in the edit link's address is written as &amp; in the href.
            Assert.Contains("href=\"" + EditFrag.Replace("&", "&amp;") + "\">편집</a>", home);
            // Each step below changes the module's settings; the finally block resets them whether
            // or not an assert fails.
            try
            {
                // 0: links open the post in a popup.
                Assert.InRange(Regex.Matches(Fragment(home), "href='javascript:OpenFragBoardChailWin\\(\"&TableName=Lacture01&id=\\d+\", \"fragChildWin14\"\\)'").Count, 3, 5);
                Assert.Contains("var uri = \"/Home/FragBoardChaild.aspx?bypass=true\" + parm;", home);

                // 1: links to the content page, with writer and date; 2: also the content.
                admin.Get(EditFrag);
                admin.Post(new Dictionary<string, string> { { "rdobtnlstFragBoardType", "1" }, { "btnSave", "1" } });
                Assert.Equal("/", admin.Location);
                string list = Fragment(new Client().Get(Home));
                // With type 1, each post links to the board's content page, and its writer and
                // date are shown after a dash.
                Assert.InRange(Regex.Matches(list, "<a href='/DesktopDefault.aspx\\?pageid=12&TableId=1&page=0&group0=\\d+:\\d+'>[^<]+</a>").Count, 3, 5);
                Assert.Matches("- [^ ]+ \\(\\d{4}-\\d\\d-\\d\\d\\)", list);
                Assert.DoesNotContain("#666666", list);

                admin.Get(EditFrag);
                Assert.Contains("value=\"1\" checked=\"checked\"", admin.Body);
                admin.Post(new Dictionary<string, string> { { "rdobtnlstFragBoardType", "2" }, { "btnSave", "1" } });
                // Type 2 also shows each post's content, in grey.
                Assert.InRange(Regex.Matches(Fragment(new Client().Get(Home)), "<font color=\"#666666\">").Count, 3, 5);

                // Removed: the module says it has no setting.
                admin.Get(EditFrag);
                admin.Press("btnRemoveSetting");
                // Once the setting is removed, the home page shows the module's "no setting"
                // message.
                Assert.Contains("모듈에 대한 설정이 되지 않았습니다.", new Client().Get(Home));

                // Open at start: the first post opens once per browser session.
                admin.Get(EditFrag);
                admin.Post(new Dictionary<string, string> { { "rdobtnlstFragBoardType", "0" }, { "chkboxOpenWindowAtStart", "on" }, { "btnSave", "1" } });
                var guest = new Client();
                // With open-at-start on, a new session's first home page queues the popup in the
                // onload array, and its second home page does not.
                Assert.Matches("__onloadFunctionArray = +new Array\\('OpenFragBoardChailWin", guest.Get(Home));
                Assert.DoesNotContain("new Array('OpenFragBoardChailWin", guest.Get(Home));
            }
            finally
            {
                admin.Get(EditFrag);
                // Resets the setting to board 1, type 0, with open-at-start off.
                admin.Post(new Dictionary<string, string> { { "drpdnlstBoardSelect", "1" }, { "rdobtnlstFragBoardType", "0" }, { "chkboxOpenWindowAtStart", null }, { "btnSave", "1" } });
            }
        }

        [Fact]
        public void FragBoardChaild_ShowsThePost_OfAKnownBoardOnly()
        {
            // The popup, loaded with bypass=true, shows the subject of post 1 and its content with
            // the line break rendered as <br>.
            string popup = Web.Get(Web.PelvoRa + "Home/FragBoardChaild.aspx?bypass=true&TableName=Lacture01&id=1");
            Assert.Contains("<td id=\"tdSubject\" height=\"20\">ASP.NET 강좌를 시작합니다</td>", popup);
            Assert.Contains("첫 강좌입니다.<br>질문은 답글로 남겨 주세요.</td>", popup);
            // The content of post 3 is loaded in an iframe from the lecture content page instead
            // of inline.
            Assert.Contains("<iframe src=\"/NewStudy/Lacture/GetLactureHTMLContent.aspx?ID=3&Table=Lacture01&bypass=true\"",
                Web.Get(Web.PelvoRa + "Home/FragBoardChaild.aspx?bypass=true&TableName=Lacture01&id=3"));
            // Users is not one of the known board tables, so the subject cell stays empty.
            Assert.Contains("<td id=\"tdSubject\" height=\"20\"></td>", Web.Get(Web.PelvoRa + "Home/FragBoardChaild.aspx?bypass=true&TableName=Users&id=1"));
        }

        [Fact]
        public void UserInfoView_ShowsTheAvatarAndNewMailOfTheSignedInUser()
        {
            Assert.Contains("로그인하시면 아바타와 새 메일을 볼 수 있습니다.", new Client().Get(Home));
            string home = new Client().SignIn("member").Get(Home);
            // The avatar box takes a signed-in user to page 72 when clicked.
            Assert.Contains("AvatarPlugIn1_tableOuter\" cellpadding=\"0\" bgcolor=\"\" cellspacing=\"0\" onclick=\"window.location.href=&#39;/DesktopDefault.aspx?pageid=72&#39;\"", home);
            Assert.Matches("새 메일 \\d+통<br>\\s*새 메세지 \\d+개", home);
            Assert.DoesNotContain("로그인하시면", home);
        }

        [Fact]
        public void AnnouncementsAndContacts_ListTheRowsOfTheirModule()
        {
            string page = Web.Get(Web.PelvoRa + "DesktopDefault.aspx?pageid=4");
            // The announcements are listed newest first, each with its date; the (?s) lets the
            // pattern span the lines between them.
            Assert.Matches("<b>회원 가입 안내</b>\\s*<span>2004-03-02</span>(?s).*<b>PelvoRa를 열었습니다</b>", page);
            Assert.Matches("<td>관리자</td><td>운영</td><td>admin@127.0.0.1</td><td>02-000-0000</td>", page);
            Assert.Contains("<td>회원</td><td>강좌</td>", page);
        }

        [Fact]
        public void ViewDocument_SendsTheStoredDocument()
        {
            HttpResponseMessage response = new HttpClient().GetAsync(Web.PelvoRa + "ViewDocument.aspx?DocumentId=1").Result;
            Assert.Equal("text/plain; charset=utf-8", response.Content.Headers.ContentType.ToString());
            // The header carries only the file name, with no "attachment" disposition type.
            Assert.Equal("filename=PelvoRa.txt", response.Content.Headers.GetValues("Content-Disposition").Single());
            Assert.Equal("PelvoRa 이용 안내입니다.", Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result));
        }

        [Fact]
        public void GetWelcome_DrawsTheNameOnTheWelcomeBoard()
        {
            var client = new HttpClient();
            byte[] first = client.GetByteArrayAsync(Web.PelvoRa + "GetWelcome.aspx?userName=" + Uri.EscapeDataString("홍길동")).Result;
            byte[] second = client.GetByteArrayAsync(Web.PelvoRa + "GetWelcome.aspx?userName=" + Uri.EscapeDataString("이순신")).Result;
            Assert.True(IsGif(first) && IsGif(second));
            // Two different names give two different GIF images.
            Assert.NotEqual(first, second);
        }

        [Fact]
        public void WebForm1_ValidatesItsTwoFields()
        {
            var browser = new Client();
            browser.Get("/WebForm1.aspx");
            // Submitting the empty form shows both validator messages.
            browser.Press("Button1");
            Assert.Contains("TextBox1을 입력하세요.", browser.Body);
            Assert.Contains("TextBox2를 입력하세요.", browser.Body);

            // With both fields filled in, the postback succeeds and the page starts with its
            // postback text.
            browser.Post(new Dictionary<string, string> { { "TextBox1", "a" }, { "TextBox2", "b" }, { "Button1", "1" } });
            Assert.StartsWith("포스트 백!", browser.Body);
            Assert.DoesNotContain("입력하세요.", browser.Body);
        }
    }
}
