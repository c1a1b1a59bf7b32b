/*
 * Drives the club board pages over HTTP as signed-in users, inside one club that the Club fixture
 * creates before this class's tests and removes after them. Club.Write posts as the sysop through
 * the write form, then reads the new post's PID and thread (MID) back from the board list link.
 * Those two numbers build the group0=MID:PID query that the content, reply, edit and delete steps
 * open. Each Client is used as a browser session: a Get loads a page, and the next Post or Press
 * submits that page's form, after which Body, Location and Status describe the reply.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa club boards: Clubs/Board on the 클럽보드_* pages, in a club the tests make and remove.</summary>
    public class PelvoRaClubBoardTests : IClassFixture<PelvoRaClubBoardTests.Club>
    {
        /// <summary>A club of the administrator (its sysop), made with ClubCreate and removed with ClubMangement.</summary>
        public sealed class Club : IDisposable
        {
            /// <summary>
            /// One signed-in admin client is made for the fixture, and every test reuses it, with
            /// its session, through club.Admin.
            /// </summary>
            public readonly Client Admin = new Client().SignIn("admin");
            public readonly int Id;
            /// <summary>
            /// Board ids in the order the club home lists its 게시판N options; tests index them from
            /// 0, so board 0 is the first option.
            /// </summary>
            public readonly string[] Boards;

            public Club()
            {
                // Publicity type "0" is passed here, and the club's name from the out parameter is
                // not kept.
                Id = CreateClub(Admin, "0", out string name);
                // The pattern needs value right after <option, so an option rendered with
                // selected="selected" first would not be counted.
                Boards = Regex.Matches(Admin.Get("/DesktopDefault.aspx?pageid=33&clubId=" + Id), "<option value=\"(\\d+)\">게시판\\d</option>")
                    .Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
                // The tests depend on a new club having exactly five boards; if this fails, the
                // constructor throws and so every test in the class fails.
                Assert.Equal(5, Boards.Length);
            }

            public string List(int board) => "/DesktopDefault.aspx?pageid=36&TableId=" + Boards[board] + "&clubId=" + Id;
            /// <summary>
            /// The query is left open so callers append &amp;group0=MID:PID, and more groups, to
            /// pick the posts shown.
            /// </summary>
            public string Content(int board) => "/DesktopDefault.aspx?pageid=37&TableId=" + Boards[board] + "&clubId=" + Id + "&page=0";

            /// <summary>Writes a post as the sysop and returns its PID and thread (MID) from the board list.</summary>
            public (string Pid, string Mid) Write(int board, string subject, string content, string format = "0",
                Dictionary<string, (string, byte[])> files = null, string expression = "1")
            {
                // The write form must be fetched first so the following Post submits that page's
                // form.
                Admin.Get("/DesktopDefault.aspx?pageid=38&TableId=" + Boards[board] + "&clubId=" + Id);
                // Format "1" is used elsewhere for an HTML body; expression selects the avatar
                // expression option, which the edit test later finds still checked.
                Admin.Post(new Dictionary<string, string> { [Admin.Name("txtSubject")] = subject, [Admin.Name("txtContent")] = content,
                    [Admin.Name("rdobtnFormat")] = format, [Admin.Name("chkboxUseAvatar")] = "on", [Admin.Name("rdobtnlstAvatarExp")] = expression,
                    [Admin.Name("btnWrite")] = "x" }, files);
                // A stored post redirects to the board list, so any other Location means the write
                // did not go through.
                Assert.Equal(List(board), Admin.Location);
                // The list link reads group0=MID:PID, so group 1 is the thread and group 2 the
                // post; for a link "group0=12:34'>s<" this returns Pid "34" and Mid "12".
                // Regex.Escape keeps the subject's characters literal.
                Match m = Regex.Match(Admin.Get(List(board)), "group0=(\\d+):(\\d+)'>" + Regex.Escape(subject) + "<");
                Assert.True(m.Success, subject);
                return (m.Groups[2].Value, m.Groups[1].Value);
            }

            /// <summary>
            /// Removes the club once, after every test of the class has run.
            /// </summary>
            public void Dispose() => RemoveClub(Admin, Id);
        }

        readonly Club club;
        /// <summary>
        /// xUnit passes in the one shared fixture instance.
        /// </summary>
        public PelvoRaClubBoardTests(Club club) { this.club = club; }

        /// <summary>Deletes the n-th post shown, as the confirmed delete button does (a postback of lnkbtnDelete).</summary>
        static void Delete(Client client, int n = 0) =>
            client.PostBack(Regex.Matches(client.Body, "_BelvoTro_ClubDeleteConfirm\\(&#39;([^&]*)&#39;\\)")[n].Groups[1].Value);

        [Fact]
        public void List_PagesAndStacksSearchConditions()
        {
            string tag = Tag();
            // Eleven posts fill one ten-row page and leave one for page 2; only post 7 has "seven"
            // in its content.
            for (int i = 1; i <= 11; i++) club.Write(0, "p" + tag + " " + i, "글 " + i + (i == 7 ? " seven" : ""));

            var member = new Client().SignIn("member");
            // Newest first: Range(2, 10) gives 2..11, reversed to 11 down to 2, so post 1 is
            // pushed to page 2.
            Assert.Equal(Enumerable.Range(2, 10).Reverse().Select(i => "p" + tag + " " + i), Rows(member.Get(club.List(0))));
            // The pager's page 2, and the page kept for the content links (ClubParams).
            Match page2 = Regex.Match(member.Body, "__doPostBack\\(&#39;([^&]*)&#39;,&#39;&#39;\\)\">2<");
            // Posting the pager link's event target is how the page-2 link is followed.
            member.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = page2.Groups[1].Value });
            Assert.Equal(new[] { "p" + tag + " 1" }, Rows(member.Body));
            // The page shown as 2 is kept as page=1, so the kept page counts from zero.
            Assert.Contains("value=\"page=1\"", member.Body);

            // Submits the search form of whatever list page the member last loaded.
            Func<string, string, string> search = (type, word) => member.Post(new Dictionary<string, string>
                { [member.Name("rdobtnlstSearchType")] = type, [member.Name("txtSearch")] = word, [member.Name("btnSearch")] = "검색" });
            member.Get(club.List(0));
            // " 1" with its leading space matches posts 1, 10 and 11 but not 2 to 9.
            search("Subject", " 1");
            Assert.Equal(new[] { "p" + tag + " 11", "p" + tag + " 10", "p" + tag + " 1" }, Rows(member.Body));
            // Conditions stack: subject " 1" and content "seven" together match nothing, since
            // post 7's subject lacks " 1", and the page then lists both conditions.
            search("Content", "seven");
            Assert.Empty(Rows(member.Body));
            Assert.Contains("Subject= 1, Content=seven", member.Body);
            Action prev = () => member.Post(new Dictionary<string, string> { [member.Name("btnPrevSearch")] = "이전 검색" });
            // Each step back drops one condition; after two the full first page of ten rows
            // returns and the previous-search button is gone.
            prev();
            prev();
            Assert.Equal(10, Rows(member.Body).Length);
            Assert.DoesNotContain("btnPrevSearch", member.Body);
            // Searched on its own, the content condition finds post 7.
            search("Content", "seven");
            Assert.Equal(new[] { "p" + tag + " 7" }, Rows(member.Body));
            // A writer name with a quote in it yields an empty list.
            search("Writer", "O'Neil");
            Assert.Empty(Rows(member.Body));
        }

        [Fact]
        public void Content_ShowsTheSelectedPostsWithTheirThreads()
        {
            string tag = Tag();
            var first = club.Write(1, "a" + tag, "첫째 줄\n<둘째>");
            var other = club.Write(1, "b" + tag, "다른 글");
            // MakeClubContentParam: one content page for several threads (group0, group1, ...).
            string body = new Client().SignIn("member").Get(club.Content(1) + "&group0=" + first.Mid + ":" + first.Pid + "&group1=" + other.Mid + ":" + other.Pid + "&");
            Assert.Contains(">a" + tag + "</span>", body);
            Assert.Contains(">b" + tag + "</span>", body);
            // In the default format "0" the newline becomes <br> and the angle brackets are
            // HTML-encoded.
            Assert.Contains("첫째 줄<br>&lt;둘째&gt;", body);
            // Each shown post carries a link that reopens it by its own group value.
            Assert.Contains("group1=" + other.Mid + ":" + other.Pid + "&'>b" + tag + "</a>", body);
            // A member on a board of the sysop's: no reply, no edit.
            Assert.DoesNotContain("value=\"답변\"", body);
            // The reply button is absent and the edit button is rendered disabled for a member on
            // the sysop's board.
            Assert.Contains("value=\"수정\" disabled=\"disabled\"", body);
        }

        [Fact]
        public void Write_StoresAttachmentsAndAnHtmlBody_ServedBack()
        {
            // Image bytes that are later compared byte for byte with what the image handler
            // returns.
            byte[] gif = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==");
            // Board index 1 is the second board, so its table name ends in _02; index 4 gives _05
            // in the settings test.
            string subject = "h" + Tag(), table = "Club" + club.Id + "_02";
            // Format "1" stores the body as HTML, and the $$pic.gif$$ placeholder names an
            // attachment that is served back as a GetClubImage.ashx URL.
            var post = club.Write(1, subject, "<p>그림 <img src=\"$$pic.gif$$\"></p>", "1", new Dictionary<string, (string, byte[])>
                { ["File1"] = ("pic.gif", gif), ["File2"] = ("notes.txt", Encoding.UTF8.GetBytes("안녕")) });
            // After the write, the list page marks the post as having files.
            Assert.Contains("alt=\"file\"", club.Admin.Body);

            var member = new Client().SignIn("member");
            string body = member.Get(club.Content(1) + "&group0=" + post.Mid + ":" + post.Pid);
            // The HTML body is not inlined but loaded from GetClubHTMLContent.aspx in an iframe.
            Assert.Contains("<iframe src=\"/Clubs/Board/GetClubHTMLContent.aspx?PID=" + post.Pid + "&Table=" + table + "&bypass=true\"", body);
            // Each file link shows its size in bytes; for notes.txt, "안녕" is two Hangul syllables
            // of three UTF-8 bytes each, hence 6.
            Assert.Contains(">pic.gif(43)</a>", body);
            // The href is HTML-encoded (&amp;), so it is decoded before being requested.
            string download = WebUtility.HtmlDecode(Regex.Match(body, "href=\"([^\"]*)\">notes.txt\\(6\\)</a>").Groups[1].Value);
            Assert.StartsWith("/Clubs/Board/GetClubImage.ashx?bypass=true&mode=download&PID=" + post.Pid, download);

            Assert.Contains("<img src=\"GetClubImage.ashx?PID=" + post.Pid + "&Table=" + table + "&FileName=pic.gif&bypass=true\">",
                member.Get("/Clubs/Board/GetClubHTMLContent.aspx?PID=" + post.Pid + "&Table=" + table + "&bypass=true"));
            // The image is compared as raw bytes, not as text.
            member.Get("/Clubs/Board/GetClubImage.ashx?PID=" + post.Pid + "&Table=" + table + "&FileName=pic.gif&bypass=true");
            Assert.Equal(gif, member.Bytes);
            member.Get(download);
            Assert.Equal("안녕", member.Body);
            // The download link answers with an attachment disposition that carries the original
            // file name.
            Assert.Equal("attachment", member.Response.Content.Headers.ContentDisposition.DispositionType);
            Assert.Equal("notes.txt", member.Response.Content.Headers.ContentDisposition.FileName);
        }

        [Fact]
        public void Write_WithoutSubjectOrByAMemberOnTheSysopsBoard_StoresNothing()
        {
            string tag = Tag();
            club.Admin.Get("/DesktopDefault.aspx?pageid=38&TableId=" + club.Boards[0] + "&clubId=" + club.Id);
            // Only content is posted, with no subject; the page still answers 200 but nothing
            // reaches the list.
            club.Admin.Post(new Dictionary<string, string> { [club.Admin.Name("txtContent")] = "n" + tag, [club.Admin.Name("btnWrite")] = "x" });
            Assert.Equal(HttpStatusCode.OK, club.Admin.Status);
            Assert.DoesNotContain("n" + tag, club.Admin.Get(club.List(0)));

            var member = new Client().SignIn("member");
            // A member opening the write page of a sysop's board gets an alert, and the list hides
            // the write button.
            member.Get("/DesktopDefault.aspx?pageid=38&TableId=" + club.Boards[0] + "&clubId=" + club.Id);
            Assert.Contains("alert('클럽 관리자만 사용할 수 있습니다.');", member.Body);
            Assert.DoesNotContain("btnWriteNew", member.Get(club.List(0)));
        }

        [Fact]
        public void Reply_GoesUnderItsPost()
        {
            string tag = Tag();
            var post = club.Write(2, "r" + tag, "질문");
            club.Write(2, "s" + tag, "다음 글");
            var admin = club.Admin;
            admin.Get(club.Content(2) + "&group0=" + post.Mid + ":" + post.Pid);
            // The reply button redirects to the reply page (pageid 40) with the post's pid and a
            // before value.
            admin.Press("btnReply");
            Assert.StartsWith("/DesktopDefault.aspx?pageid=40&pid=" + post.Pid + "&page=0&&clubId=" + club.Id + "&TableId=" + club.Boards[2] + "&before=", admin.Location);
            admin.Get(admin.Location);
            // The reply form's subject is prefilled as "[Re]" plus the original subject.
            Assert.Contains("value=\"[Re]r" + tag + "\"", admin.Body);
            // btnWriteAndBefore returns to the content page the reply started from.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtContent")] = "답", [admin.Name("btnWriteAndBefore")] = "x" });
            Assert.Equal(club.Content(2) + "&group0=" + post.Mid + ":" + post.Pid, admin.Location);

            var rows = Rows(admin.Get(club.List(2))).ToList();
            // Although s was written after r, the list has s above r, with the reply directly
            // under its post.
            Assert.True(rows.IndexOf("s" + tag) < rows.IndexOf("r" + tag));
            Assert.Equal("[Re]r" + tag, rows[rows.IndexOf("r" + tag) + 1]);
            Assert.Contains(">[Re]r" + tag + "</a>", admin.Get(club.Content(2) + "&group0=" + post.Mid + ":" + post.Pid));
        }

        [Fact]
        public void Edit_KeepsOrReplacesTheFiles_AndTheAvatarExpression_AndCountsTheFilesLeft()
        {
            string subject = "e" + Tag();
            // The post starts with avatar expression "3" and a one-byte file a.txt.
            var post = club.Write(3, subject, "처음", "0", new Dictionary<string, (string, byte[])> { ["File1"] = ("a.txt", new byte[] { 97 }) }, "3");
            var admin = club.Admin;
            // keep true sends chkBox "on" to keep the stored files; false sends null. file, when
            // given, is uploaded as a new one-byte File1.
            Func<bool, string, string> edit = (keep, file) =>
            {
                admin.Get(club.Content(3) + "&group0=" + post.Mid + ":" + post.Pid);
                admin.Press("btnEdit");
                admin.Get(admin.Location);
                // Each time the edit form opens, expression "3" is still checked, so edits keep
                // it.
                Assert.Contains("value=\"3\" checked=\"checked\"", admin.Body);
                admin.Post(new Dictionary<string, string> { [admin.Name("txtSubject")] = subject + "!", [admin.Name("chkBox")] = keep ? "on" : null,
                    [admin.Name("btnWriteAndBefore")] = "x" }, file == null ? null : new Dictionary<string, (string, byte[])> { ["File1"] = (file, new byte[] { 98 }) });
                Assert.Equal(club.Content(3) + "&group0=" + post.Mid + ":" + post.Pid, admin.Location);
                return admin.Get(admin.Location);
            };
            // Keeping files adds b.txt next to a.txt.
            string kept = edit(true, "b.txt");
            Assert.Contains(">" + subject + "!</span>", kept);
            Assert.Contains(">a.txt(1)</a>", kept);
            Assert.Contains(">b.txt(1)</a>", kept);
            // Unchecked, the new upload replaces every earlier file, leaving only c.txt.
            string replaced = edit(false, "c.txt");
            Assert.DoesNotContain("a.txt", replaced);
            Assert.DoesNotContain("b.txt", replaced);
            Assert.Contains(">c.txt(1)</a>", replaced);
            // Replaced by no file, the post has none, and the list shows no file mark.
            edit(false, null);
            // Singleline lets the match run from the edited subject across line breaks to its
            // row's </tr>, where no file mark may appear.
            Assert.DoesNotContain("file.gif", Regex.Match(admin.Get(club.List(3)), Regex.Escape(subject) + "!<.*?</tr>", RegexOptions.Singleline).Value);
        }

        [Fact]
        public void Delete_RemovesAPostWithoutReplies()
        {
            string tag = Tag();
            var post = club.Write(2, "d" + tag, "지울 글");
            var admin = club.Admin;
            admin.Get(club.Content(2) + "&group0=" + post.Mid + ":" + post.Pid);
            admin.Press("btnReply");
            admin.Get(admin.Location);
            // btnWriteAndList returns to the board list instead of the content page.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtContent")] = "답", [admin.Name("btnWriteAndList")] = "x" });
            // The reply shares the post's thread, so its PID is read from a list link with the
            // same MID.
            string reply = Regex.Match(admin.Get(club.List(2)), "group0=" + post.Mid + ":(\\d+)'>\\[Re\\]d" + tag).Groups[1].Value;

            // A comma joins both PIDs in one group, so the page shows the post's delete button
            // first and the reply's second.
            string both = club.Content(2) + "&group0=" + post.Mid + ":" + post.Pid + "," + reply;
            admin.Get(both);
            Delete(admin, 0);
            // A post with a reply cannot be deleted; the page answers with an alert.
            Assert.Contains("alert('딸린글이 있어서 지울수가 없습니다.');", admin.Body);
            admin.Get(both);
            Delete(admin, 1);
            // Deleting the reply leaves the content page of the post alone.
            Assert.Equal(club.Content(2) + "&group0=" + post.Mid + ":" + post.Pid + "&", admin.Location);
            admin.Get(admin.Location);
            Delete(admin, 0);
            // Deleting a thread's last post goes back to the board list.
            Assert.Equal("/DesktopDefault.aspx?pageid=36&page=0&clubId=" + club.Id + "&TableId=" + club.Boards[2], admin.Location);
            Assert.DoesNotContain("d" + tag, admin.Get(club.List(2)));
        }

        [Fact]
        public void VisitCount_GoesUpOnceForEachVisitFromTheList()
        {
            var post = club.Write(1, "v" + Tag(), "조회");
            var member = new Client().SignIn("member");
            // Opens the post and reads its view count label.
            Func<string> viewed = () => Regex.Match(member.Get(club.Content(1) + "&group0=" + post.Mid + ":" + post.Pid), "lblViewed_0\">(\\d+)<").Groups[1].Value;
            member.Get(club.List(1));
            // The first view after the list shows 0 and later views show 1, so one list visit adds
            // one view and the page shows the count from before that view.
            Assert.Equal("0", viewed());
            Assert.Equal("1", viewed());
            Assert.Equal("1", viewed());
            member.Get(club.List(1));
            // A new list visit adds exactly one more view, shown on the view after it.
            Assert.Equal("1", viewed());
            Assert.Equal("2", viewed());
        }

        [Fact]
        public void BoardSettings_AreEditedByTheAdministrator()
        {
            var admin = club.Admin;
            // The edit link is shown to the admin only, and its href is HTML-decoded before use.
            string link = WebUtility.HtmlDecode(Regex.Match(admin.Get(club.List(4)), "hyplnkEdit\" href=\"([^\"]*)\">모듈수정<").Groups[1].Value);
            Assert.Equal("/Clubs/Board/EditModules/ClubListEdit.aspx?moduleId=361&clubId=" + club.Id + "&TableId=" + club.Boards[4], link);
            Assert.DoesNotContain("모듈수정", new Client().SignIn("member").Get(club.List(4)));

            admin.Get(link, club.List(4));
            // The settings page names the board's table; index 4 is the fifth board, hence _05.
            Assert.Contains("value=\"Club" + club.Id + "_05\"", admin.Body);
            // These field names are posted as they stand, and __EVENTTARGET set to lnkbtnUpdate
            // triggers the save postback.
            admin.Post(new Dictionary<string, string> { ["rdobtnlstSubjectDiepMethod"] = "2", ["txtHtml"] = "<i>바뀐 머리</i>", ["rdobtnlstType"] = "1",
                ["__EVENTTARGET"] = "lnkbtnUpdate" });
            // The save redirects to the list as an absolute URL: the Web.PelvoRa base plus the
            // list path without its leading slash.
            Assert.Equal(Web.PelvoRa + club.List(4).TrimStart('/'), admin.Location);
            // The new header HTML is shown on the list unencoded.
            Assert.Contains("<i>바뀐 머리</i>", admin.Get(club.List(4)));
            // Type 1 (공지사항): every member may write there.
            Assert.Contains("btnWriteNew", new Client().SignIn("member").Get(club.List(4)));
        }
    }
}
