/*
 * Exercises the club pages outside the boards: the clubs main page, category lists, creating a
 * club, joining and leaving, a club's home and member pages, and the sysop's pages for members,
 * mail and management. Tests that change data make their own club with CreateClub and remove it
 * with RemoveClub at their end, while read-only tests check clubs with ids 1 and 2 that are
 * already there. A typical step is a Get of a page, a Post of fields built by Form, and checks on
 * that same Client's Body or Location. Join fills the join form from the labels of the open-info
 * checkboxes it is given.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa clubs: club main, categories, creating, joining, a club's home, members, management.</summary>
    public class PelvoRaClubsTests
    {
        /// <summary>
        /// The clubs main page, and the redirect target of several tests.
        /// </summary>
        const string Main = "/DesktopDefault.aspx?pageid=30";
        /// <summary>
        /// Folder on disk where each club gets a clubId_N folder for its files.
        /// </summary>
        static readonly string ClubsDir = Src("Clubs/ClubsDir");

        /// <summary>The fields of a post: control ids (or names) and values, in pairs.</summary>
        static Dictionary<string, string> Form(params string[] idValues)
        {
            var form = new Dictionary<string, string>();
            // Reads the arguments in pairs, so an even count is expected; a repeated id keeps its
            // last value and a null value is stored as null.
            for (int i = 0; i < idValues.Length; i += 2) form[idValues[i]] = idValues[i + 1];
            return form;
        }

        static void Join(Client user, int clubId, params string[] openInfo)
        {
            // Loads the join form so the Post below submits it.
            user.Get("/Clubs/UserJoin.aspx?clubId=" + clubId);
            var fields = new List<string> { "txtSelfIntroduction", "안녕하세요", "btnJoin", "가입" };
            foreach (string label in openInfo)
                fields.AddRange(new[] { Regex.Match(user.Body, "name=\"([^\"]*)\" value=\"" + label + "\"").Groups[1].Value, label });
            user.Post(Form(fields.ToArray()));
        }

        [Fact]
        public void ClubMain_ListsNewestAndMostJoinedClubs_WithLinksByVisitor()
        {
            // A guest sees the same club in both the newest and most joined lists, and its links
            // call NotYetLogined instead of opening the club home.
            string guest = new Client().Get(Main);
            Assert.Equal(2, Regex.Matches(guest, ">닷넷 개발자 모임</a>").Count);
            Assert.Contains("href=\"javascript:NotYetLogined()\"", guest);
            Assert.DoesNotContain("pageid=33", guest);

            string member = new Client().SignIn("member").Get(Main);
            // Signed in, club links lead to the club home (pageid 33) and the create link appears.
            Assert.Contains("href=\"/DesktopDefault.aspx?pageid=33&amp;clubId=1\">닷넷 개발자 모임</a>", member);
            Assert.Contains("href=\"/DesktopDefault.aspx?pageid=32\">클럽 만들기</a>", member);
        }

        [Fact]
        public void ClubMain_SearchesByNameIntroductionOrSysop()
        {
            var member = new Client().SignIn("member");
            // Method "0", "1" or "2" selects the search type, and only the text after "찾은 클럽:" up
            // to the end of its table is returned.
            Func<string, string, string> search = (method, text) =>
            {
                member.Get(Main);
                member.Post(Form("rdobtnlstSearchMethod", method, "txtSearch", text, "btnSearch", "찾기"));
                return Regex.Match(member.Body, "찾은 클럽:(.*?)</table>", RegexOptions.Singleline).Groups[1].Value;
            };
            string byName = search("0", "산행");
            Assert.Contains("클럽명=산행", byName);
            Assert.Contains("주말 산행", byName);
            Assert.DoesNotContain("닷넷 개발자 모임", byName);
            // Method "1" finds the club by its introduction text.
            Assert.Contains("닷넷 개발자 모임", search("1", "C#"));
            // Method "2" finds only clubs whose sysop is member.
            string bySysop = search("2", "member");
            Assert.Contains("주말 산행", bySysop);
            Assert.DoesNotContain("비밀 독서회", bySysop);
        }

        [Fact]
        public void ClubsOfACategory_AreListed_AndTheCategoryIsRequired()
        {
            var guest = new Client();
            string body = guest.Get(Main);
            // The main page links each category to pageid 31 with its classId.
            Assert.Contains("<a href='/DesktopDefault.aspx?pageid=31&classId=3'>스포츠/레저</a>", body);
            body = guest.Get("/DesktopDefault.aspx?pageid=31&classId=3");
            Assert.Contains(">스포츠/레저</span>", body);
            Assert.Contains("주말 산행", body);
            Assert.DoesNotContain("닷넷 개발자 모임", body);

            // Without classId the category page fails with 500 and says which parameter is needed.
            guest.Get("/DesktopDefault.aspx?pageid=31");
            Assert.Equal(HttpStatusCode.InternalServerError, guest.Status);
            Assert.Contains("classId 파라메터가 필요합니다.", guest.Body);
        }

        [Fact]
        public void ClubAnnouncements_LinkTheNoticeBoardsNewestPosts()
        {
            string body = new Client().Get(Main);
            // The announcement links open the notice board post with group0=1:1, and the
            // club-opened notice is listed before the service-start post.
            Assert.Contains("&TableId=2&page=0&group0=1:1'>클럽 서비스를 시작합니다</a>", body);
            Assert.True(body.IndexOf("닷넷 개발자 모임&quot;이 열렸습니다") < body.IndexOf("클럽 서비스를 시작합니다"));
        }

        [Fact]
        public void CreateClub_MakesFiveBoardsAndTheFolder_AndRefusesATakenName()
        {
            var admin = new Client().SignIn("admin");
            string name;
            int clubId = CreateClub(admin, "1", out name);
            // Creating a club also makes its clubId_N folder.
            Assert.True(Directory.Exists(Path.Combine(ClubsDir, "clubId_" + clubId)));
            string home = admin.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId);
            Assert.Contains("<b>" + name + "</b>", home);
            // The new club's home menu lists five boards.
            Assert.Equal(5, Regex.Matches(home, "<option value=\"\\d+\">게시판\\d</option>").Count);

            admin.Get("/DesktopDefault.aspx?pageid=32");
            // A second club with the same name is refused with an alert.
            admin.Post(Form("txtClubName", name, "drpdnlstClass", "2", "rdobtnlstPublicType", "0", "txtIntro", "같은 이름", "btnSubmit", "만들기"));
            Assert.Contains("alert('동일한 이름의 클럽이 이미 존제합니다.')", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void JoinChangeJoinDetailsAndWithdraw_TheSysopMayNotWithdraw()
        {
            var admin = new Client().SignIn("admin");
            var member = new Client().SignIn("member");
            string name;
            int clubId = CreateClub(admin, "1", out name);
            // Joining with 이메일 checked marks the email as open to other members.
            Join(member, clubId, "이메일");
            Assert.Contains("alert('가입되었습니다.')", member.Body);
            // The joined club then appears among the member's clubs on the main page.
            Assert.Contains("<option value=\"" + clubId + "\">" + name + "</option>", member.Get(Main));
            member.Get("/Clubs/UserJoin.aspx?clubId=" + clubId);
            // Opening the join page again reports that the member has already joined.
            Assert.Contains("alert('이미 가입하셨습니다.')", member.Body);

            // openerUri writes = as ^ inside the query, and the page sends the opener to it with =
            // restored: pageid^30 becomes pageid=30.
            member.Get("/Clubs/UserJoinInfoModify.aspx?clubId=" + clubId + "&openerUri=/DesktopDefault.aspx?pageid^30");
            Assert.Matches("checked=\"checked\" value=\"이메일\"", member.Body);
            // Unchecking option 0 (email) and checking option 1 (birthday) changes what the sysop
            // may see.
            member.Post(Form("chkboxlstOpenInfo$0", null, "chkboxlstOpenInfo$1", "생일", "txtSelfIntroduction", "바뀐 소개", "btnModify", "수정"));
            Assert.Contains("opener.document.location.href='/DesktopDefault.aspx?pageid=30'", member.Body);
            string detail = admin.Get("/Clubs/ClubUserDetail.aspx?clubId=" + clubId + "&userId=member");
            Assert.Contains("이메일: 공개안함", detail);
            Assert.Contains("생일: 1985년 05월 05일", detail);
            Assert.Contains("바뀐 소개", detail);

            // Withdrawing alerts, then submits a form back to the openerUri page.
            member.Get("/Clubs/WithdrawFormClub.aspx?clubId=" + clubId + "&openerUri=/DesktopDefault.aspx?pageid^30");
            Assert.Contains("alert('클럽에서 탈퇴했습니다.');document.redir.submit();", member.Body);
            Assert.Contains("<form action=\"/DesktopDefault.aspx?pageid=30\" target=\"_self\"", member.Body);
            Assert.DoesNotContain("<option value=\"" + clubId + "\">", member.Get(Main));
            // The sysop's own withdrawal is refused.
            admin.Get("/Clubs/WithdrawFormClub.aspx?clubId=" + clubId);
            Assert.Contains("alert('시삽은 탈퇴할 수 없습니다.')", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void ClubHome_IsDrawnFromItsSkin_WithBoardFragmentsAndMenus()
        {
            var member = new Client().SignIn("member");
            string home = member.Get("/DesktopDefault.aspx?pageid=33&clubId=1");
            Assert.Contains("<b>닷넷 개발자 모임</b>", home);
            Assert.Contains("개설: 2004년 03월 05일", home);
            // The home page is built from the skin, with the notice board's newest posts drawn in.
            Assert.Matches("<b>공지사항</b><br><table[^>]*datlstSkinBoard", home);
            Assert.Matches("<a href=\"/DesktopDefault.aspx\\?pageid=37&amp;TableId=\\d+&amp;clubId=1&amp;page=0&amp;group0=1:2\">\\[Re\\]DataGrid 질문입니다</a>  - 관리자", home);
            Assert.Contains("<a href=\"/DesktopDefault.aspx?pageid=35&amp;clubId=1\">회원 목록</a>", home);
            Assert.Contains("javascript:WithdrawalFromClub(1,", home);

            // The board picked on the home page stays picked in the side menu of the board list.
            string board2 = Regex.Match(home, "<option value=\"(\\d+)\">게시판2</option>").Groups[1].Value;
            // Choosing a board in the home menu posts back and redirects to its list, with dlIdx2
            // marking the menu entry.
            member.Post(Form("__EVENTTARGET", member.Name("drpdnlstMenuList"), "drpdnlstMenuList", board2));
            Assert.Equal("/DesktopDefault.aspx?pageid=36&clubId=1&TableId=" + board2 + "&dlIdx2=2", member.Location);
            member.Get(member.Location);
            Assert.Contains("<option selected=\"selected\" value=\"" + board2 + "\">게시판2</option>", member.Body);
            // Value "0" in the same menu returns to the club home.
            member.Post(Form("__EVENTTARGET", member.Name("drpdnlstMenuList"), "drpdnlstMenuList", "0"));
            Assert.Equal("/DesktopDefault.aspx?pageid=33&clubId=1", member.Location);
        }

        [Fact]
        public void MemberList_AndMemberDetail_ShowOnlyOpenInformation()
        {
            var member = new Client().SignIn("member");
            string list = member.Get("/DesktopDefault.aspx?pageid=35&clubId=1");
            // The member list shows id, name and join date.
            Assert.Contains("<td>admin</td><td>관리자</td><td>2004-03-05</td>", list);
            Assert.Contains("javascript:OpenClubPage(\"ClubUserDetail.aspx\", 1, \"admin\")", list);
            string detail = member.Get("/Clubs/ClubUserDetail.aspx?clubId=1&userId=admin");
            // Only the information the member made open is shown; birthday reads as not open.
            Assert.Contains("이메일: admin@127.0.0.1", detail);
            Assert.Contains("생일: 공개안함", detail);
            Assert.Contains("모임을 만든 사람입니다.", detail);
        }

        [Fact]
        public void ExpelAMember_TheSysopCannotBeExpelled()
        {
            var admin = new Client().SignIn("admin");
            string name;
            int clubId = CreateClub(admin, "0", out name);
            // No open-info labels are passed, so the member joins with nothing checked.
            Join(new Client().SignIn("member"), clubId);
            string page = "/Clubs/GoAwayMember.aspx?clubId=" + clubId + "&userId=";
            Assert.Contains(">회원</span>", admin.Get(page + "member"));
            // Posting only the button triggers the expulsion of the member shown on the page.
            admin.Post(Form("btnGoAway", "강제 탈퇴"));
            Assert.Contains("alert('강제 탈퇴처리 되었습니다.')", admin.Body);
            admin.Get(page + "member");
            // Once expelled, the user is reported as not a club member.
            Assert.Contains("alert('클럽회원이 아닙니다.')", admin.Body);
            admin.Get(page + "admin");
            admin.Post(Form("btnGoAway", "강제 탈퇴"));
            // The sysop cannot be expelled.
            Assert.Contains("alert('시삽은 강제탈퇴가 안됩니다.')", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void WaitingMembers_OfAClosedClub_AreApprovedByTheSysop()
        {
            var admin = new Client().SignIn("admin");
            var member = new Client().SignIn("member");
            string name;
            // Publicity type "2" makes new members wait for the sysop's approval, as the checks
            // below show.
            int clubId = CreateClub(admin, "2", out name);
            Join(member, clubId);
            Assert.Contains("승인후 이용이 가능합니다", member.Body);
            member.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId);
            // A waiting member cannot open the club home yet.
            Assert.Contains("alert('아직 시삽의 승인이 나지 안았습니다.')", member.Body);
            member.Get("/Clubs/waitinguserlist.aspx?clubId=" + clubId);
            Assert.Contains("alert('시삽만 이용할 수있는 페이지 입니다.')", member.Body);

            admin.Get("/Clubs/waitinguserlist.aspx?clubId=" + clubId);
            Assert.Contains("<td>member</td><td>회원</td>", admin.Body);
            // Approving posts back the agree link, and the member leaves the waiting list.
            admin.PostBack(admin.Link("lnkbtnAgree"));
            Assert.DoesNotContain("<td>member</td>", admin.Body);
            member.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId);
            Assert.Contains("<b>" + name + "</b>", member.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void MailToAllMembers_GoesThroughTheSmtpStandIn_WithItsAttachment()
        {
            var admin = new Client().SignIn("admin");
            var member = new Client().SignIn("member");
            string name;
            int clubId = CreateClub(admin, "0", out name);
            Join(member, clubId);
            string page = "/Clubs/SendMailToClubMember.aspx?clubId=" + clubId;
            member.Get(page);
            // Only the sysop may open the mail page.
            Assert.Contains("alert('시삽만 이용할 수있는 페이지 입니다.')", member.Body);

            admin.Get(page);
            // The attachment is uploaded first and listed before the mail is sent.
            admin.Post(Form("btnFileAttach", "첨부"), new Dictionary<string, (string, byte[])> { ["fileAttach"] = ("club-note.txt", Encoding.UTF8.GetBytes("club file")) });
            Assert.Contains(">club-note.txt</option>", admin.Body);
            // A fresh token in the message lets WaitForDrop pick out this mail.
            string token = Guid.NewGuid().ToString("N");
            admin.Post(Form("txtSubject", "모임 안내", "txtMessage", "금요일에 만나요 " + token, "btnSend", "보내기"));
            string mail = Mail.WaitForDrop(token);
            Assert.NotNull(mail);
            // The mail goes to the joined member's address and carries the attachment by name.
            Assert.Contains("<member@127.0.0.1>", mail);
            Assert.Contains("filename=\"club-note.txt\"", mail);
            // Removes the attachment by its list option value.
            admin.Post(Form("lstboxAttached", Regex.Match(admin.Body, "<option value=\"(\\d+)\">club-note.txt").Groups[1].Value, "btnFileDelete", "빼기"));
            Assert.DoesNotContain("club-note.txt", admin.Body);
            RemoveClub(admin, clubId);
        }

        [Fact]
        public void ClubManagement_SavesSettingsAndBoards_KeepsFilesAndTheLogo_AndRemovesTheClub()
        {
            var admin = new Client().SignIn("admin");
            string name;
            int clubId = CreateClub(admin, "1", out name);
            string page = "/DesktopDefault.aspx?pageid=34&clubId=" + clubId;
            admin.Get(page);
            // Saving moves the club to category 3 and renames and retypes the first board, then
            // redirects to the main page.
            admin.Post(Form("drpdnlstClass", "3", "txtBoardSubject01", "공지", "rdobtnlstBoardType01", "공지사항", "btnCommit", "저장"));
            Assert.Equal(Main, admin.Location);
            Assert.Contains(name, admin.Get("/DesktopDefault.aspx?pageid=31&classId=3"));
            admin.Get(page);
            Assert.Contains("<option selected=\"selected\" value=\"3\">스포츠/레저</option>", admin.Body);
            // The saved board subject is shown again, under its rendered control name.
            Assert.Contains("value=\"공지\" maxlength=\"50\" name=\"ctl01$ctl00$txtBoardSubject01\"", admin.Body);

            string file = Path.Combine(ClubsDir, "clubId_" + clubId, "logo.txt");
            // The upload is saved in the club's own folder.
            admin.Post(Form("btnFileUpload", "올리기"), new Dictionary<string, (string, byte[])> { ["fileForUpload"] = ("logo.txt", Encoding.UTF8.GetBytes("club file")) });
            Assert.Contains(">logo.txt</option>", admin.Body);
            Assert.True(File.Exists(file));
            // Deleting the listed file also removes it from disk.
            admin.Post(Form("lstboxClubFiles", Regex.Match(admin.Body, "<option value=\"([^\"]*)\">logo.txt").Groups[1].Value, "btnFileDelete", "지우기"));
            Assert.DoesNotContain("logo.txt", admin.Body);
            Assert.False(File.Exists(file));
            // A file named ClubLogo.jpg is the logo on the club's home page.
            admin.Post(Form("btnFileUpload", "올리기"), new Dictionary<string, (string, byte[])> { ["fileForUpload"] = ("ClubLogo.jpg", new byte[] { 1 }) });
            // ClubLogo.jpg is shown on the club home from the club's folder URL.
            Assert.Contains("<img src='/Clubs/ClubsDir/clubId_" + clubId + "/ClubLogo.jpg'>", admin.Get("/DesktopDefault.aspx?pageid=33&clubId=" + clubId));

            RemoveClub(admin, clubId);
            // Removing the club deletes its folder and drops it from the main page.
            Assert.False(Directory.Exists(Path.GetDirectoryName(file)));
            Assert.DoesNotContain(name, admin.Get(Main));
        }

        [Fact]
        public void MyClubs_OfTheClubsTemplate_LeadToTheClubHome()
        {
            // A guest's my-clubs list holds only a placeholder asking to sign in.
            Assert.Contains("<option selected=\"selected\" value=\"\">---- 로그인 후 사용가능 ----</option>", new Client().Get(Main));
            var member = new Client().SignIn("member");
            member.Get(Main);
            Assert.Contains("<option value=\"2\">주말 산행</option>", member.Body);
            // Picking a club posts back and redirects to its home, with a dlIdx1 value for the
            // menu.
            member.Post(Form("__EVENTTARGET", member.Name("drpdnlstMyClubs"), "drpdnlstMyClubs", "2"));
            Assert.Matches("^/DesktopDefault.aspx\\?pageid=33&clubId=2&dlIdx1=\\d+$", member.Location);
            member.Get(member.Location);
            Assert.Contains("<option selected=\"selected\" value=\"2\">주말 산행</option>", member.Body);
            // The empty value goes back to the clubs main page.
            member.Post(Form("__EVENTTARGET", member.Name("drpdnlstMyClubs"), "drpdnlstMyClubs", ""));
            Assert.Equal(Main, member.Location);
        }
    }
}
