/*
 * Drives the lecture board pages end to end through signed-in and anonymous Client sessions. Write
 * posts an entry and reads the new post's ID and thread back from the list. Each test then views,
 * searches, replies to, edits or deletes posts through the same postbacks the pages' buttons send.
 * Subjects carry a Tag() value, and the checks match on it, so a test picks out its own rows among
 * whatever the board already holds. The settings test puts the board's header back in a finally
 * block.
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
    /// <summary>PelvoRa lecture boards: NewStudy/Lacture, NewStudy/Menu, board 1 on the 강좌게시판_* pages.</summary>
    public class PelvoRaLectureTests
    {
        /// <summary>
        /// List is the board list page. Content is the content page of board 1 at list page 0, to
        /// which the tests append groupN=thread:id selections.
        /// </summary>
        const string List = "/DesktopDefault.aspx?pageid=11", Content = "/DesktopDefault.aspx?pageid=12&TableId=1&page=0";

        /// <summary>Writes a post on board 1 (files by input id) and returns its ID and thread (from the board list).</summary>
        static (string Id, string Group) Write(Client writer, string subject, string content, string format = "0", Dictionary<string, (string, byte[])> files = null)
        {
            // The write form is fetched first, and the Post below submits it. A stored write
            // redirects to List, which the next assertion checks.
            writer.Get("/DesktopDefault.aspx?pageid=13&TableId=1");
            // rdobtnFormat "0" gives a plain-text body, shown encoded, and "1" gives an HTML body,
            // shown in an iframe. files maps each file input id to a file name and its bytes.
            writer.Post(new Dictionary<string, string> { ["txtSubject"] = subject, ["txtContent"] = content, ["rdobtnFormat"] = format, ["btnWrite"] = "글쓰기" }, files);
            Assert.Equal(List, writer.Location);
            // The list is reloaded with firstAcc=true so that no search kept from before hides the
            // new row. The subject is escaped because it goes into a regex. A link
            // "group0=5:17'>subject<" yields Group 5 and Id 17.
            Match m = Regex.Match(writer.Get(List + "&firstAcc=true"), "group0=(\\d+):(\\d+)'>" + Regex.Escape(subject) + "<");
            Assert.True(m.Success, subject);
            // The link gives the thread first and the post ID second, hence the swapped order in
            // the tuple.
            return (m.Groups[2].Value, m.Groups[1].Value);
        }

        /// <summary>Deletes the n-th post shown, as the confirmed delete button does (a postback of lnkbtnDelete).</summary>
        static void Delete(Client client, int n = 0) => client.PostBack(client.Link("lnkbtnDelete", n));

        [Fact]
        public void List_PagesAndStacksSearchConditions()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            // Eleven posts overflow the list into a second page. Only post 7 gets the word seven
            // in its content, so a content search can single it out.
            for (int i = 1; i <= 11; i++) Write(member, "p" + tag + " " + i, "글 " + i + (i == 7 ? " seven" : ""));

            var guest = new Client();
            guest.Get(List);
            // search fills the list's search controls by their rendered names through guest.Name
            // and posts back the page guest currently holds.
            Func<string, string, string> search = (type, word) => guest.Post(new Dictionary<string, string>
                { [guest.Name("rdobtnlstSearchType")] = type, [guest.Name("txtSearch")] = word, [guest.Name("btnSearch")] = "검색" });
            search("Subject", "p" + tag);
            // Range(2, 10).Reverse() yields 11 down to 2: the newest ten of the eleven posts,
            // newest first.
            Assert.Equal(Enumerable.Range(2, 10).Reverse().Select(i => "p" + tag + " " + i), Rows(guest.Body));
            // The page echoes the active conditions as "Subject=word", and the following < shows
            // this is the only condition so far.
            Assert.Contains("Subject=p" + tag + "<", guest.Body);

            // The pager's page 2, and the page kept for the content links (LactureParams).
            Match page2 = Regex.Match(guest.Body, "__doPostBack\\(&#39;([^&]*)&#39;,&#39;&#39;\\)\">2<");
            // Posting only __EVENTTARGET fires the pager link found above, which leaves post 1
            // alone on page 2.
            guest.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = page2.Groups[1].Value });
            Assert.Equal(new[] { "p" + tag + " 1" }, Rows(guest.Body));
            // The page number kept for the content links is zero-based, so page 2 is stored as
            // page=1.
            Assert.Contains("value=\"page=1\"", guest.Body);

            // The content search is stacked on the subject search. The echo joins both conditions
            // with a comma, and only post 7 matches both.
            search("Content", "seven");
            Assert.Equal(new[] { "p" + tag + " 7" }, Rows(guest.Body));
            Assert.Contains("Subject=p" + tag + ", Content=seven", guest.Body);
            // A writer name containing an apostrophe adds a third condition that matches no row.
            search("Writer", "O'Neil");
            Assert.Empty(Rows(guest.Body));

            // Each press of the previous-search button drops the latest condition. Two presses
            // take three conditions back to the subject search alone, which shows ten rows again.
            guest.Post(new Dictionary<string, string> { [guest.Name("btnPrevSearch")] = "이전 검색" });
            guest.Post(new Dictionary<string, string> { [guest.Name("btnPrevSearch")] = "이전 검색" });
            Assert.Equal(10, Rows(guest.Body).Length);
            Assert.Contains("Subject=p" + tag + "<", guest.Body);
            // A new visit from the menu (firstAcc) drops the conditions.
            Assert.DoesNotContain("btnPrevSearch", guest.Get(List + "&firstAcc=true"));
        }

        [Fact]
        public void Content_ShowsTheSelectedPostsWithTheirThread()
        {
            var member = new Client().SignIn("member");
            string tag = Tag();
            var first = Write(member, "a" + tag, "첫째 줄\n<둘째>");
            var other = Write(member, "b" + tag, "다른 글");
            // The list's check boxes lead to one content page for several threads (group0, group1, ...).
            string body = new Client().Get(Content + "&group0=" + first.Group + ":" + first.Id + "&group1=" + other.Group + ":" + other.Id);
            Assert.Contains(">a" + tag + "</span>", body);
            Assert.Contains(">b" + tag + "</span>", body);
            // The plain-text body is HTML-encoded and its line break becomes <br>.
            Assert.Contains("첫째 줄<br>&lt;둘째&gt;", body);
            // The link to post b carries the same group1 selection it was opened with, followed by
            // &.
            Assert.Contains("group1=" + other.Group + ":" + other.Id + "&'>b" + tag + "</a>", body);

            // Board 2, the club announcements, on the club board pages.
            Assert.Contains("클럽 서비스를 시작합니다", new Client().Get("/DesktopDefault.aspx?pageid=41"));
        }

        [Fact]
        public void Write_StoresAttachmentsAndAnHtmlBody_ServedBack()
        {
            var member = new Client().SignIn("member");
            byte[] gif = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==");
            string subject = "h" + Tag();
            // The HTML body refers to an image as $$pic.gif$$. The served HTML rewrites it into a
            // GetLactureImage.ashx link to the attachment of that name.
            var post = Write(member, subject, "<p>그림 <img src=\"$$pic.gif$$\"></p>", "1", new Dictionary<string, (string, byte[])>
                { ["File1"] = ("pic.gif", gif), ["File2"] = ("notes.txt", Encoding.UTF8.GetBytes("안녕")) });
            // After the write the client is on the list, where the new post shows the file mark.
            Assert.Contains("alt=\"file\"", member.Body);

            string body = member.Get(Content + "&group0=" + post.Group + ":" + post.Id);
            // An HTML body is not placed inline. The content page embeds it through an iframe
            // addressed by post ID and table Lacture01.
            Assert.Contains("<iframe src=\"/NewStudy/Lacture/GetLactureHTMLContent.aspx?ID=" + post.Id + "&Table=Lacture01&bypass=true\"", body);
            // Each attachment link shows its byte count in brackets. notes.txt holds 안녕, two
            // Hangul syllables of three UTF-8 bytes each, so it shows 6.
            Assert.Contains(">pic.gif(43)</a>", body);
            Assert.Contains(">notes.txt(6)</a>", body);

            Assert.Contains("<img src=\"GetLactureImage.ashx?ID=" + post.Id + "&Table=Lacture01&FileName=pic.gif&bypass=true\">",
                member.Get("/NewStudy/Lacture/GetLactureHTMLContent.aspx?ID=" + post.Id + "&Table=Lacture01&bypass=true"));
            // Without mode=download the handler returns the stored bytes, which must equal the
            // uploaded ones.
            member.Get("/NewStudy/Lacture/GetLactureImage.ashx?ID=" + post.Id + "&Table=Lacture01&FileName=pic.gif&bypass=true");
            Assert.Equal(gif, member.Bytes);
            // With mode=download the file comes as an attachment under its stored name.
            member.Get("/NewStudy/Lacture/GetLactureImage.ashx?mode=download&ID=" + post.Id + "&Table=Lacture01&FileName=notes.txt");
            Assert.Equal("안녕", member.Body);
            Assert.Equal("attachment", member.Response.Content.Headers.ContentDisposition.DispositionType);
            Assert.Equal("notes.txt", member.Response.Content.Headers.ContentDisposition.FileName);
        }

        [Fact]
        public void Write_WithoutSubjectOrAsGuest_StoresNothing()
        {
            var member = new Client().SignIn("member");
            string tag = Tag();
            member.Get("/DesktopDefault.aspx?pageid=13&TableId=1");
            // txtSubject is not sent. The page answers 200 instead of redirecting to the list as a
            // stored write does.
            member.Post(new Dictionary<string, string> { [member.Name("txtContent")] = "n" + tag, [member.Name("btnWrite")] = "글쓰기" });
            Assert.Equal(HttpStatusCode.OK, member.Status);
            member.Get(List + "&firstAcc=true");
            // A content search on the unique text shows the condition in effect and no rows, so
            // nothing was stored.
            member.Post(new Dictionary<string, string> { [member.Name("rdobtnlstSearchType")] = "Content", [member.Name("txtSearch")] = "n" + tag, [member.Name("btnSearch")] = "검색" });
            Assert.Contains("Content=n" + tag + "<", member.Body);
            Assert.Empty(Rows(member.Body));

            var guest = new Client();
            guest.Get("/DesktopDefault.aspx?pageid=13&TableId=1");
            // An anonymous visit to the write page is redirected to pageid=2 with a ReturnUrl.
            Assert.StartsWith("/DesktopDefault.aspx?pageid=2&ReturnUrl=", guest.Location);
        }

        [Fact]
        public void Reply_GoesUnderItsPost()
        {
            var member = new Client().SignIn("member");
            string tag = Tag();
            var post = Write(member, "r" + tag, "질문");
            // A second, newer post makes the thread order visible in the list.
            Write(member, "s" + tag, "다음 글");
            member.Get(Content + "&group0=" + post.Group + ":" + post.Id);
            member.Press("btnReply");
            // The reply button redirects to the reply page with the parent's ID, the list page,
            // the table and a before value.
            Assert.StartsWith("/DesktopDefault.aspx?pageid=15&id=" + post.Id + "&page=0&TableId=1&before=", member.Location);
            member.Get(member.Location);
            // The reply subject is prefilled with [Re] followed by the parent's subject.
            Assert.Contains("value=\"[Re]r" + tag + "\"", member.Body);
            // btnWriteAndBefore stores the reply and returns to the content page it was opened
            // from.
            member.Post(new Dictionary<string, string> { [member.Name("txtContent")] = "답", [member.Name("btnWriteAndBefore")] = "x" });
            Assert.Equal(Content + "&group0=" + post.Group + ":" + post.Id, member.Location);

            var rows = Rows(member.Get(List + "&firstAcc=true")).ToList();
            // Threads keep their place: the newer post s stays above r even though r now has a
            // newer reply, and the reply sits in the row right after r.
            Assert.True(rows.IndexOf("s" + tag) < rows.IndexOf("r" + tag));
            Assert.Equal("[Re]r" + tag, rows[rows.IndexOf("r" + tag) + 1]);
            // The reply row is indented with non-breaking spaces and links into the parent's
            // thread.
            Assert.Contains("&nbsp;&nbsp;&nbsp;<a href='/DesktopDefault.aspx?pageid=12&TableId=1&page=0&group0=" + post.Group + ":", member.Body);
            Assert.Contains(">[Re]r" + tag + "</a>", member.Get(Content + "&group0=" + post.Group + ":" + post.Id));
        }

        [Fact]
        public void Edit_KeepsOrDeletesTheOldFiles_CountsTheFilesLeft_AndOnlyTheWriterMayEdit()
        {
            var member = new Client().SignIn("member");
            string subject = "e" + Tag();
            var post = Write(member, subject, "처음", "0", new Dictionary<string, (string, byte[])> { ["File1"] = ("a.txt", new byte[] { 97 }) });
            // edit opens the post, follows the edit button and posts a changed subject. keep
            // decides whether chkBox keeps the old files, and file, when given, uploads a one-byte
            // replacement through File1.
            Func<bool, string, string> edit = (keep, file) =>
            {
                member.Get(Content + "&group0=" + post.Group + ":" + post.Id);
                member.Press("btnEdit");
                member.Get(member.Location);
                member.Post(new Dictionary<string, string> { [member.Name("txtSubject")] = subject + "!", [member.Name("chkBox")] = keep ? "on" : null,
                    [member.Name("btnWriteAndBefore")] = "x" }, file == null ? null : new Dictionary<string, (string, byte[])> { [member.Name("File1")] = (file, new byte[] { 98 }) });
                Assert.Equal(Content + "&group0=" + post.Group + ":" + post.Id, member.Location);
                return member.Get(member.Location);
            };
            // With the box ticked, a.txt stays and b.txt is added, each one byte long as (1)
            // shows.
            string kept = edit(true, "b.txt");
            Assert.Contains(">" + subject + "!</span>", kept);
            Assert.Contains(">a.txt(1)</a>", kept);
            Assert.Contains(">b.txt(1)</a>", kept);
            // With the box unticked, both earlier files go and only the new c.txt remains.
            string replaced = edit(false, "c.txt");
            Assert.DoesNotContain("a.txt", replaced);
            Assert.DoesNotContain("b.txt", replaced);
            Assert.Contains(">c.txt(1)</a>", replaced);
            // Replaced by no file, the post has none, and the list shows no file mark.
            edit(false, null);
            // Only the list row of the renamed post, up to its </tr>, is searched for the file
            // mark image.
            Assert.DoesNotContain("file.gif", Regex.Match(member.Get(List), Regex.Escape(subject) + "!<.*?</tr>", RegexOptions.Singleline).Value);

            // Another writer's post: the edit button is off, and the edit page sends the member back.
            var admins = Write(new Client().SignIn("admin"), "x" + Tag(), "관리자 글");
            // On the admin's post, the content page renders the member's edit button as disabled.
            Assert.Contains("value=\"수정\" disabled=\"disabled\"", member.Get(Content + "&group0=" + admins.Group + ":" + admins.Id));
            // Opening the edit page directly is answered with a script alert.
            member.Get("/DesktopDefault.aspx?pageid=14&id=" + admins.Id + "&page=0&TableId=1");
            Assert.Contains("alert('수정할 수 있는 권한이 없습니다.');", member.Body);
        }

        [Fact]
        public void Delete_RemovesAPostWithoutReplies()
        {
            var member = new Client().SignIn("member");
            string tag = Tag();
            var post = Write(member, "d" + tag, "지울 글");
            member.Get(Content + "&group0=" + post.Group + ":" + post.Id);
            member.Press("btnReply");
            member.Get(member.Location);
            member.Post(new Dictionary<string, string> { [member.Name("txtContent")] = "답", [member.Name("btnWriteAndList")] = "x" });
            // The reply's ID is read from the list link inside the post's thread whose text starts
            // with [Re].
            string reply = Regex.Match(member.Get(List + "&firstAcc=true"), "group0=" + post.Group + ":(\\d+)'>\\[Re\\]").Groups[1].Value;

            // Post and reply are selected in one group as "id,reply", so the content page shows
            // them in that order and Delete's index picks one of them.
            member.Get(Content + "&group0=" + post.Group + ":" + post.Id + "," + reply);
            Delete(member, 0);
            // Deleting the parent first fails because a reply still hangs under it.
            Assert.Contains("alert('딸린글이 있어서 지울수가 없습니다.');", member.Body);
            member.Get(Content + "&group0=" + post.Group + ":" + post.Id + "," + reply);
            Delete(member, 1);
            // Deleting the reply, at index 1, redirects to the same thread, where only the parent
            // is left.
            Assert.Equal(Content + "&group0=" + post.Group + ":" + post.Id + "&", member.Location);
            member.Get(member.Location);
            Delete(member, 0);
            // With no replies left, the parent is deleted and the redirect goes to list page 0.
            Assert.Equal(List + "&page=0&TableId=1", member.Location);
            Assert.DoesNotContain("d" + tag, member.Get(List + "&firstAcc=true"));
        }

        [Fact]
        public void VisitCount_GoesUpOnceForEachVisitFromTheList()
        {
            var post = Write(new Client().SignIn("member"), "v" + Tag(), "조회");
            var guest = new Client();
            Func<string> viewed = () => Regex.Match(guest.Get(Content + "&group0=" + post.Group + ":" + post.Id), "lblViewed_0\">(\\d+)<").Groups[1].Value;
            // A list visit arms a single count. The next view shows the count from before it and
            // raises it: 0 then 1, and later views show 1 until the list is visited again, after
            // which 1 then 2.
            guest.Get(List);
            Assert.Equal("0", viewed());
            Assert.Equal("1", viewed());
            Assert.Equal("1", viewed());
            guest.Get(List);
            Assert.Equal("1", viewed());
            Assert.Equal("2", viewed());
        }

        [Fact]
        public void BoardSettings_AreEditedByTheAdministrator()
        {
            var admin = new Client().SignIn("admin");
            // The link is HTML-decoded because the page writes & in the href as &amp;.
            string link = WebUtility.HtmlDecode(Regex.Match(admin.Get(List), "hyplnkEdit\" href=\"([^\"]*)\">모듈수정<").Groups[1].Value);
            Assert.Equal("/NewStudy/Lacture/EditModules/LactureListEdit.aspx?moduleId=112", link);
            Assert.DoesNotContain("모듈수정", new Client().SignIn("member").Get(List));
            Func<string, string, string> save = (display, html) =>
            {
                // The edit page is opened with List as the referrer. Saving redirects to the
                // absolute list URL under Web.PelvoRa.
                admin.Get(link, List);
                Assert.Contains("value=\"Lacture01\"", admin.Body);
                Assert.Contains("checked=\"checked\" value=\"1\"", admin.Body);   // Administrators
                // display sets rdobtnlstSubjectDiepMethod and html sets the header shown on the
                // list. lnkbtnUpdate is fired through __EVENTTARGET.
                admin.Post(new Dictionary<string, string> { ["rdobtnlstSubjectDiepMethod"] = display, ["txtHtml"] = html, ["__EVENTTARGET"] = "lnkbtnUpdate" });
                Assert.Equal(Web.PelvoRa + List.TrimStart('/'), admin.Location);
                return admin.Get(List);
            };
            try
            {
                // The list shows the new header at once: saving drops the board's cached settings.
                Assert.Contains("<i>바뀐 머리</i>", save("2", "<i>바뀐 머리</i>"));
            }
            finally
            {
                // The finally block saves choice 0 and an empty header even when the first
                // assertion fails, so the header is gone afterwards.
                Assert.DoesNotContain("<i>바뀐 머리</i>", save("0", ""));
            }
        }

        [Fact]
        public void Menu_SignsOut()
        {
            var member = new Client().SignIn("member");
            member.Get("/DesktopDefault.aspx?pageid=10");
            string button = member.Name("imgbtnLogout");
            // An image button is fired by posting its click coordinates as name.x and name.y.
            member.Post(new Dictionary<string, string> { [button + ".x"] = "1", [button + ".y"] = "1" });
            // Sign-out clears the portalroles cookie by sending it with an empty value.
            Assert.Contains(member.Response.Headers.GetValues("Set-Cookie"), c => c.StartsWith("portalroles=;"));
            Assert.DoesNotContain("imgbtnLogout", member.Get("/DesktopDefault.aspx?pageid=10"));
            // Once signed out, the client is redirected from the write page just as a guest is.
            member.Get("/DesktopDefault.aspx?pageid=13&TableId=1");
            Assert.StartsWith("/DesktopDefault.aspx?pageid=2&ReturnUrl=", member.Location);
        }
    }
}
