using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa clubs (issue 17): club main, categories, creating, joining, a club's home, members, management.</summary>
    public class PelvoRaClubsTests
    {
        const string Main = "/DesktopDefault.aspx?pageid=30";
        static readonly string ClubsDir = Path.Combine(Mail.Root, "044_PelvoRa", "src", "Clubs", "ClubsDir");

        /// <summary>A browser that keeps cookies, shows redirects and posts a page's own form back.</summary>
        sealed class Client
        {
            readonly HttpClient http = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer(), AllowAutoRedirect = false });
            public HttpStatusCode Status;
            public string Location, Body, Path;

            public string Get(string path) => Send(path, new HttpRequestMessage(HttpMethod.Get, Web.PelvoRa + path.TrimStart('/')));

            /// <summary>Posts the current page's form with the given controls (by id) set; a button is one of them.</summary>
            public string Post(params string[] idValues) => PostFile(null, null, idValues);

            public string PostFile(string fileId, string fileName, params string[] idValues)
            {
                var form = new Dictionary<string, string>();
                foreach (Match m in Regex.Matches(Body, "<input[^>]*>"))
                {
                    string name = Attr(m.Value, "name"), type = Attr(m.Value, "type");
                    if (name != "" && type != "submit" && type != "file" && (!(type == "radio" || type == "checkbox") || m.Value.Contains("checked")))
                        form[name] = Attr(m.Value, "value");
                }
                foreach (Match m in Regex.Matches(Body, "<select[^>]*name=\"([^\"]*)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
                {
                    Match option = Regex.Match(m.Groups[2].Value, "<option selected=\"selected\" value=\"([^\"]*)\"");
                    if (option.Success) form[m.Groups[1].Value] = WebUtility.HtmlDecode(option.Groups[1].Value);
                }
                foreach (Match m in Regex.Matches(Body, "<textarea[^>]*name=\"([^\"]*)\"[^>]*>\\r?\\n?(.*?)</textarea>", RegexOptions.Singleline))
                    form[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
                for (int i = 0; i < idValues.Length; i += 2)
                {
                    string name = idValues[i] == "__EVENTTARGET" ? idValues[i] : Name(idValues[i]);
                    if (idValues[i + 1] == null) form.Remove(name); else form[name] = idValues[i + 1];
                }
                var request = new HttpRequestMessage(HttpMethod.Post, Web.PelvoRa + Path.TrimStart('/'));
                if (fileId == null)
                    request.Content = new FormUrlEncodedContent(form);
                else
                {
                    var multipart = new MultipartFormDataContent();
                    foreach (var field in form) multipart.Add(new StringContent(field.Value), field.Key);
                    multipart.Add(new ByteArrayContent(Encoding.UTF8.GetBytes("club file")), Name(fileId), fileName);
                    request.Content = multipart;
                }
                return Send(Path, request);
            }

            /// <summary>The posted name of the control with this id (also of a link button's postback).</summary>
            public string Name(string id)
            {
                Match m = Regex.Match(Body, "name=\"([^\"]*\\b" + Regex.Escape(id) + ")\"");
                return m.Success ? m.Groups[1].Value : Regex.Match(Body, "__doPostBack\\(&#39;([^&]*\\b" + id + ")&#39;").Groups[1].Value;
            }

            static string Attr(string tag, string name) =>
                WebUtility.HtmlDecode(Regex.Match(tag, name + "=\"([^\"]*)\"").Groups[1].Value);

            string Send(string path, HttpRequestMessage request)
            {
                HttpResponseMessage response = http.SendAsync(request).Result;
                Status = response.StatusCode;
                Location = response.Headers.Location?.OriginalString;
                Body = Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result);
                Path = path;
                return Body;
            }
        }

        static Client SignedIn(string id)
        {
            var client = new Client();
            client.Get("/DesktopDefault.aspx?pageid=2");
            client.Post("txtLoginID", id, "txtLoginPassword", id, "btnLogin", "로그인");
            Assert.Equal(HttpStatusCode.Found, client.Status);
            return client;
        }

        /// <summary>Creates a club of a new name with ClubCreate; its id is read from the creator's "my clubs" list.</summary>
        static int CreateClub(Client sysop, string publicType, out string name)
        {
            name = "시험클럽-" + Guid.NewGuid().ToString("N").Substring(0, 8);
            sysop.Get("/DesktopDefault.aspx?pageid=32");
            sysop.Post("txtClubName", name, "drpdnlstClass", "1", "rdobtnlstPublicType", publicType, "txtIntro", "시험용 클럽", "btnSubmit", "만들기");
            Assert.Contains("클럽을 만들었습니다.", sysop.Body);
            return int.Parse(Regex.Match(sysop.Get(Main), "<option value=\"(\\d+)\">" + name + "</option>").Groups[1].Value);
        }

        static void RemoveClub(Client sysop, int clubId)
        {
            sysop.Get("/DesktopDefault.aspx?pageid=34&clubId=" + clubId);
            sysop.Post("__EVENTTARGET", sysop.Name("lnkbtnRemoveClub"));
            Assert.Contains("alert('클럽을 삭제하였습니다.')", sysop.Body);
        }

        static void Join(Client user, int clubId, params string[] openInfo)
        {
            user.Get("/Clubs/UserJoin.aspx?clubId=" + clubId);
            var fields = new List<string> { "txtSelfIntroduction", "안녕하세요", "btnJoin", "가입" };
            foreach (string label in openInfo)
                fields.AddRange(new[] { Regex.Match(user.Body, "name=\"([^\"]*)\" value=\"" + label + "\"").Groups[1].Value, label });
            user.Post(fields.ToArray());
        }

        [Fact]
        public void ClubMain_ListsNewestAndMostJoinedClubs_WithLinksByVisitor()
        {
            string guest = new Client().Get(Main);
            Assert.Equal(2, Regex.Matches(guest, ">닷넷 개발자 모임</a>").Count);
            Assert.Contains("href=\"javascript:NotYetLogined()\"", guest);
            Assert.DoesNotContain("pageid=33", guest);

            string member = SignedIn("member").Get(Main);
            Assert.Contains("href=\"/DesktopDefault.aspx?pageid=33&amp;clubId=1\">닷넷 개발자 모임</a>", member);
            Assert.Contains("href=\"/DesktopDefault.aspx?pageid=32\">클럽 만들기</a>", member);
        }

        [Fact]
        public void ClubMain_SearchesByNameIntroductionOrSysop()
        {
            var member = SignedIn("member");
            Func<string, string, string> search = (method, text) =>
            {
                member.Get(Main);
                member.Post("rdobtnlstSearchMethod", method, "txtSearch", text, "btnSearch", "찾기");
                return Regex.Match(member.Body, "찾은 클럽:(.*?)</table>", RegexOptions.Singleline).Groups[1].Value;
            };
            string byName = search("0", "산행");
            Assert.Contains("클럽명=산행", byName);
            Assert.Contains("주말 산행", byName);
            Assert.DoesNotContain("닷넷 개발자 모임", byName);
            Assert.Contains("닷넷 개발자 모임", search("1", "C#"));
            string bySysop = search("2", "member");
            Assert.Contains("주말 산행", bySysop);
            Assert.DoesNotContain("비밀 독서회", bySysop);
        }

        [Fact]
        public void ClubsOfACategory_AreListed_AndTheCategoryIsRequired()
        {
            var guest = new Client();
            string body = guest.Get(Main);
            Assert.Contains("<a href='/DesktopDefault.aspx?pageid=31&classId=3'>스포츠/레저</a>", body);
            body = guest.Get("/DesktopDefault.aspx?pageid=31&classId=3");
            Assert.Contains(">스포츠/레저</span>", body);
            Assert.Contains("주말 산행", body);
            Assert.DoesNotContain("닷넷 개발자 모임", body);

            guest.Get("/DesktopDefault.aspx?pageid=31");
            Assert.Equal(HttpStatusCode.InternalServerError, guest.Status);
            Assert.Contains("classId 파라메터가 필요합니다.", guest.Body);
        }

        [Fact]
        public void ClubAnnouncements_LinkTheNoticeBoardsNewestPosts()
        {
            string body = new Client().Get(Main);
            Assert.Contains("&TableId=2&page=0&group0=1:1'>클럽 서비스를 시작합니다</a>", body);
            Assert.True(body.IndexOf("닷넷 개발자 모임&quot;이 열렸습니다") < body.IndexOf("클럽 서비스를 시작합니다"));
        }

        [Fact]
        public void CreateClub_MakesFiveBoardsAndTheFolder_AndRefusesATakenName()
        {
            var admin = SignedIn("admin");
            string name;
            int clubId = CreateClub(admin, "1", out name);
            Assert.True(Directory.Exists(Path.Combine(ClubsDir, "clubId_" + clubId)));
            string home = admin.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId);
            Assert.Contains("<b>" + name + "</b>", home);
            Assert.Equal(5, Regex.Matches(home, "<option value=\"\\d+\">게시판\\d</option>").Count);

            admin.Get("/DesktopDefault.aspx?pageid=32");
            admin.Post("txtClubName", name, "drpdnlstClass", "2", "rdobtnlstPublicType", "0", "txtIntro", "같은 이름", "btnSubmit", "만들기");
            Assert.Contains("alert('동일한 이름의 클럽이 이미 존제합니다.')", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void JoinChangeJoinDetailsAndWithdraw_TheSysopMayNotWithdraw()
        {
            var admin = SignedIn("admin");
            var member = SignedIn("member");
            string name;
            int clubId = CreateClub(admin, "1", out name);
            Join(member, clubId, "이메일");
            Assert.Contains("alert('가입되었습니다.')", member.Body);
            Assert.Contains("<option value=\"" + clubId + "\">" + name + "</option>", member.Get(Main));
            member.Get("/Clubs/UserJoin.aspx?clubId=" + clubId);
            Assert.Contains("alert('이미 가입하셨습니다.')", member.Body);

            member.Get("/Clubs/UserJoinInfoModify.aspx?clubId=" + clubId + "&openerUri=/DesktopDefault.aspx?pageid^30");
            Assert.Matches("checked=\"checked\" value=\"이메일\"", member.Body);
            member.Post("chkboxlstOpenInfo$0", null, "chkboxlstOpenInfo$1", "생일", "txtSelfIntroduction", "바뀐 소개", "btnModify", "수정");
            Assert.Contains("opener.document.location.href='/DesktopDefault.aspx?pageid=30'", member.Body);
            string detail = admin.Get("/Clubs/ClubUserDetail.aspx?clubId=" + clubId + "&userId=member");
            Assert.Contains("이메일: 공개안함", detail);
            Assert.Contains("생일: 1985년 05월 05일", detail);
            Assert.Contains("바뀐 소개", detail);

            member.Get("/Clubs/WithdrawFormClub.aspx?clubId=" + clubId + "&openerUri=/DesktopDefault.aspx?pageid^30");
            Assert.Contains("alert('클럽에서 탈퇴했습니다.');document.redir.submit();", member.Body);
            Assert.Contains("<form action=\"/DesktopDefault.aspx?pageid=30\" target=\"_self\"", member.Body);
            Assert.DoesNotContain("<option value=\"" + clubId + "\">", member.Get(Main));
            admin.Get("/Clubs/WithdrawFormClub.aspx?clubId=" + clubId);
            Assert.Contains("alert('시삽은 탈퇴할 수 없습니다.')", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void ClubHome_IsDrawnFromItsSkin_WithBoardFragmentsAndMenus()
        {
            var member = SignedIn("member");
            string home = member.Get("/DesktopDefault.aspx?pageid=33&clubId=1");
            Assert.Contains("<b>닷넷 개발자 모임</b>", home);
            Assert.Contains("개설: 2004년 03월 05일", home);
            Assert.Matches("<b>공지사항</b><br><table[^>]*datlstSkinBoard", home);
            Assert.Matches("<a href=\"/DesktopDefault.aspx\\?pageid=37&amp;TableId=\\d+&amp;clubId=1&amp;page=0&amp;group0=1:2\">\\[Re\\]DataGrid 질문입니다</a>  - 관리자", home);
            Assert.Contains("<a href=\"/DesktopDefault.aspx?pageid=35&amp;clubId=1\">회원 목록</a>", home);
            Assert.Contains("javascript:WithdrawalFromClub(1,", home);

            // The board picked on the home page stays picked in the side menu of the board list.
            string board2 = Regex.Match(home, "<option value=\"(\\d+)\">게시판2</option>").Groups[1].Value;
            member.Post("__EVENTTARGET", member.Name("drpdnlstMenuList"), "drpdnlstMenuList", board2);
            Assert.Equal("/DesktopDefault.aspx?pageid=36&clubId=1&TableId=" + board2 + "&dlIdx2=2", member.Location);
            member.Get(member.Location);
            Assert.Contains("<option selected=\"selected\" value=\"" + board2 + "\">게시판2</option>", member.Body);
            member.Post("__EVENTTARGET", member.Name("drpdnlstMenuList"), "drpdnlstMenuList", "0");
            Assert.Equal("/DesktopDefault.aspx?pageid=33&clubId=1", member.Location);
        }

        [Fact]
        public void MemberList_AndMemberDetail_ShowOnlyOpenInformation()
        {
            var member = SignedIn("member");
            string list = member.Get("/DesktopDefault.aspx?pageid=35&clubId=1");
            Assert.Contains("<td>admin</td><td>관리자</td><td>2004-03-05</td>", list);
            Assert.Contains("javascript:OpenClubPage(\"ClubUserDetail.aspx\", 1, \"admin\")", list);
            string detail = member.Get("/Clubs/ClubUserDetail.aspx?clubId=1&userId=admin");
            Assert.Contains("이메일: admin@127.0.0.1", detail);
            Assert.Contains("생일: 공개안함", detail);
            Assert.Contains("모임을 만든 사람입니다.", detail);
        }

        [Fact]
        public void ExpelAMember_TheSysopCannotBeExpelled()
        {
            var admin = SignedIn("admin");
            string name;
            int clubId = CreateClub(admin, "0", out name);
            Join(SignedIn("member"), clubId);
            string page = "/Clubs/GoAwayMember.aspx?clubId=" + clubId + "&userId=";
            Assert.Contains(">회원</span>", admin.Get(page + "member"));
            admin.Post("btnGoAway", "강제 탈퇴");
            Assert.Contains("alert('강제 탈퇴처리 되었습니다.')", admin.Body);
            admin.Get(page + "member");
            Assert.Contains("alert('클럽회원이 아닙니다.')", admin.Body);
            admin.Get(page + "admin");
            admin.Post("btnGoAway", "강제 탈퇴");
            Assert.Contains("alert('시삽은 강제탈퇴가 안됩니다.')", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void WaitingMembers_OfAClosedClub_AreApprovedByTheSysop()
        {
            var admin = SignedIn("admin");
            var member = SignedIn("member");
            string name;
            int clubId = CreateClub(admin, "2", out name);
            Join(member, clubId);
            Assert.Contains("승인후 이용이 가능합니다", member.Body);
            member.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId);
            Assert.Contains("alert('아직 시삽의 승인이 나지 안았습니다.')", member.Body);
            member.Get("/Clubs/waitinguserlist.aspx?clubId=" + clubId);
            Assert.Contains("alert('시삽만 이용할 수있는 페이지 입니다.')", member.Body);

            admin.Get("/Clubs/waitinguserlist.aspx?clubId=" + clubId);
            Assert.Contains("<td>member</td><td>회원</td>", admin.Body);
            admin.Post("__EVENTTARGET", admin.Name("lnkbtnAgree"));
            Assert.DoesNotContain("<td>member</td>", admin.Body);
            member.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId);
            Assert.Contains("<b>" + name + "</b>", member.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void MailToAllMembers_GoesThroughTheSmtpStandIn_WithItsAttachment()
        {
            var admin = SignedIn("admin");
            var member = SignedIn("member");
            string name;
            int clubId = CreateClub(admin, "0", out name);
            Join(member, clubId);
            string page = "/Clubs/SendMailToClubMember.aspx?clubId=" + clubId;
            member.Get(page);
            Assert.Contains("alert('시삽만 이용할 수있는 페이지 입니다.')", member.Body);

            admin.Get(page);
            admin.PostFile("fileAttach", "club-note.txt", "btnFileAttach", "첨부");
            Assert.Contains(">club-note.txt</option>", admin.Body);
            string token = Guid.NewGuid().ToString("N");
            admin.Post("txtSubject", "모임 안내", "txtMessage", "금요일에 만나요 " + token, "btnSend", "보내기");
            string mail = Mail.WaitForDrop(token);
            Assert.NotNull(mail);
            Assert.Contains("<member@127.0.0.1>", mail);
            Assert.Contains("filename=\"club-note.txt\"", mail);
            admin.Post("lstboxAttached", Regex.Match(admin.Body, "<option value=\"(\\d+)\">club-note.txt").Groups[1].Value, "btnFileDelete", "빼기");
            Assert.DoesNotContain("club-note.txt", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void ClubManagement_SavesSettingsAndBoards_KeepsFiles_AndRemovesTheClub()
        {
            var admin = SignedIn("admin");
            string name;
            int clubId = CreateClub(admin, "1", out name);
            string page = "/DesktopDefault.aspx?pageid=34&clubId=" + clubId;
            admin.Get(page);
            admin.Post("drpdnlstClass", "3", "txtBoardSubject01", "공지", "rdobtnlstBoardType01", "공지사항", "btnCommit", "저장");
            Assert.Equal(Main, admin.Location);
            Assert.Contains(name, admin.Get("/DesktopDefault.aspx?pageid=31&classId=3"));
            admin.Get(page);
            Assert.Contains("<option selected=\"selected\" value=\"3\">스포츠/레저</option>", admin.Body);
            Assert.Contains("value=\"공지\" maxlength=\"50\" name=\"ctl00$ctl00$txtBoardSubject01\"", admin.Body);

            string file = Path.Combine(ClubsDir, "clubId_" + clubId, "logo.txt");
            admin.PostFile("fileForUpload", "logo.txt", "btnFileUpload", "올리기");
            Assert.Contains(">logo.txt</option>", admin.Body);
            Assert.True(File.Exists(file));
            admin.Post("lstboxClubFiles", Regex.Match(admin.Body, "<option value=\"([^\"]*)\">logo.txt").Groups[1].Value, "btnFileDelete", "지우기");
            Assert.DoesNotContain("logo.txt", admin.Body);
            Assert.False(File.Exists(file));

            RemoveClub(admin, clubId);
            Assert.False(Directory.Exists(Path.GetDirectoryName(file)));
            Assert.DoesNotContain(name, admin.Get(Main));
        }

        [Fact]
        public void MyClubs_OfTheClubsTemplate_LeadToTheClubHome()
        {
            Assert.Contains("<option selected=\"selected\" value=\"\">---- 로그인 후 사용가능 ----</option>", new Client().Get(Main));
            var member = SignedIn("member");
            member.Get(Main);
            Assert.Contains("<option value=\"2\">주말 산행</option>", member.Body);
            member.Post("__EVENTTARGET", member.Name("drpdnlstMyClubs"), "drpdnlstMyClubs", "2");
            Assert.Matches("^/DesktopDefault.aspx\\?pageid=33&clubId=2&dlIdx1=\\d+$", member.Location);
            member.Get(member.Location);
            Assert.Contains("<option selected=\"selected\" value=\"2\">주말 산행</option>", member.Body);
            member.Post("__EVENTTARGET", member.Name("drpdnlstMyClubs"), "drpdnlstMyClubs", "");
            Assert.Equal(Main, member.Location);
        }
    }
}
