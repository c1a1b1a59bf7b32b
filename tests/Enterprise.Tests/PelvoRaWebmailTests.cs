/*
 * Tests the webmail pages (main, read, write, receipts, address book) by signing in as portal
 * users and delivering messages to the local SMTP server on port 25, which stores mail for portal
 * users in their inboxes. Deliver speaks SMTP and then waits until the server's log shows the
 * message stored; Counts reads the box figures from the main page, and Check finds the check box
 * name of a list row by its text. Results are checked in page markup, in each user's mail_file
 * folder and in messages the server drops (Mail.WaitForDrop). Subjects carry a new GUID token
 * because the inboxes keep mail from earlier runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa webmail: WebMail/* with the SMTP stand-in delivering to the portal's inboxes.</summary>
    public class PelvoRaWebmailTests
    {
        /// <summary>
        /// Read with "&amp;mailboxtype=1" shows the sent box and with "&amp;mailboxtype=2" the
        /// wastebasket; plain Read shows the inbox.
        /// </summary>
        const string Main = "/DesktopDefault.aspx?pageid=60", Read = "/DesktopDefault.aspx?pageid=61",
            Write = "/DesktopDefault.aspx?pageid=62", Receipts = "/DesktopDefault.aspx?pageid=63", Book = "/DesktopDefault.aspx?pageid=64";
        /// <summary>
        /// Mail is local only when addressed to this host with the port; the same user at the bare
        /// host is not delivered to the portal.
        /// </summary>
        const string Domain = "127.0.0.1:8044";
        /// <summary>
        /// Each user has a folder here whose mail_file subfolder holds the attachments of their
        /// mail.
        /// </summary>
        static readonly string UserDir = Src("User/UserDir/Users1");

        /// <summary>The check box of the list row that shows <paramref name="text"/>.</summary>
        static string Check(Client client, string text) =>
            Regex.Match(client.Body, "name=\"([^\"]*chkboxCheck)\"(?:(?!chkboxCheck).)*?" + Regex.Escape(text), RegexOptions.Singleline).Groups[1].Value;

        /// <summary>A message handed to the SMTP stand-in as a mail server outside the portal would, once stored; its body is
        /// HTML, or with <paramref name="plain"/> plain text ("body " and the subject).</summary>
        static void Deliver(string to, string subject, string attachment = null, byte[] data = null, bool plain = false)
        {
            // done is the log line written once a message to this recipient is stored.
            string log = Path.Combine(Mail.Root, ".run", "smtp.log"), done = "from kim@mail.example to " + to + "\n";
            // Earlier deliveries to the same recipient left the same line, so the current count is
            // taken first and the wait below looks for one more.
            int before = Regex.Matches(File.ReadAllText(log), Regex.Escape(done)).Count;
            // A multipart/mixed message with boundary "b": a text part (HTML "<p>subject</p>" or
            // plain "body subject") and optionally an attachment part.
            var mime = new StringBuilder("From: Kim <kim@mail.example>\r\nTo: " + to + "\r\nSubject: " + subject + "\r\nMIME-Version: 1.0\r\n"
                + "Content-Type: multipart/mixed; boundary=\"b\"\r\n\r\n--b\r\nContent-Type: text/" + (plain ? "plain" : "html") + "; charset=\"utf-8\"\r\n\r\n"
                + (plain ? "body " + subject : "<p>" + subject + "</p>") + "\r\n");
            // The attachment is base64 with line breaks inserted every 76 characters, as mail
            // lines must stay short.
            if (attachment != null)
                mime.Append("--b\r\nContent-Type: application/octet-stream\r\nContent-Disposition: attachment; filename=\"" + attachment
                    + "\"\r\nContent-Transfer-Encoding: base64\r\n\r\n" + Convert.ToBase64String(data, Base64FormattingOptions.InsertLineBreaks) + "\r\n");
            using (var client = new TcpClient("127.0.0.1", 25))
            {
                var reader = new StreamReader(client.GetStream(), Encoding.ASCII);
                var writer = new StreamWriter(client.GetStream(), Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
                // Reads the server's greeting before the first command.
                reader.ReadLine();
                // The DATA line sends the whole message, the closing boundary and the lone "."
                // that ends the data; each reply must start with 2 or 3 (354 after DATA).
                foreach (string line in new[] { "HELO test", "MAIL FROM:<kim@mail.example>", "RCPT TO:<" + to + ">", "DATA", mime + "--b--\r\n.", "QUIT" })
                {
                    writer.WriteLine(line);
                    Assert.Matches("^[23]", reader.ReadLine());
                }
            }
            // Polls at most 40 times 250 ms, about 10 seconds, for the stored line; it returns
            // quietly on timeout and the test's own assertions then fail.
            for (int i = 0; i < 40 && Regex.Matches(File.ReadAllText(log), Regex.Escape(done)).Count == before; i++) Thread.Sleep(250);
        }

        /// <summary>
        /// Each box row gives two numbers, so the three boxes give six, inbox first; a new inbox
        /// message raises both inbox figures by one.
        /// </summary>
        static int[] Counts(Client browser)
        {
            browser.Get(Main);
            return Regex.Matches(browser.Body, "<td id=\"\\w+\">(\\d+)</td><td>(\\d+)</td>").Cast<Match>()
                .SelectMany(m => new[] { int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value) }).ToArray();
        }

        [Fact]
        public void MailMain_CountsTheThreeBoxes_AndTheSpaceUsed()
        {
            var member = new Client().SignIn("member");
            int[] before = Counts(member);
            // A unique subject only changes the counts, so the other four figures must stay as
            // they were.
            Deliver("member@" + Domain, "count " + Guid.NewGuid().ToString("N"));
            int[] after = Counts(member);
            Assert.Equal(new[] { before[0] + 1, before[1] + 1, before[2], before[3], before[4], before[5] }, after);
            Assert.Contains("<h4>회원(member)님의 메일</h4>", member.Body);
            Match space = Regex.Match(member.Body, "전체 공간 (\\d+)KB<br />사용한 공간 (\\d+)KB<br />남은 공간 (\\d+)KB");
            // The quota is 20480 KB; used plus remaining must add up to it.
            Assert.Equal(20480, int.Parse(space.Groups[1].Value));
            Assert.Equal(20480, int.Parse(space.Groups[2].Value) + int.Parse(space.Groups[3].Value));
        }

        [Fact]
        public void WriteMail_SendsWithCcBccAttachmentAndAvatar_KeepsASentCopy_AndTheMailArrivesInTheInbox()
        {
            string token = Guid.NewGuid().ToString("N");
            var admin = new Client().SignIn("admin");
            admin.Get(Write);
            // Attaching posts back and lists the file in the attachment list before sending.
            admin.Post(new Dictionary<string, string> { ["btnFileAttach"] = "붙이기" }, new Dictionary<string, (string, byte[])> { ["fileAttach"] = ("note.txt", Encoding.ASCII.GetBytes("note " + token)) });
            // The option value is "01" followed by the file size: "note " plus a 32-character
            // token is 37 bytes, giving "0137".
            Assert.Contains("<option value=\"01" + (5 + token.Length) + "\">note.txt</option>", admin.Body);
            // Sends with Cc, Bcc, avatar expression 2 and a kept sent copy; the message has a line
            // break and "<b>" to check conversion and encoding.
            admin.Post(new Dictionary<string, string> {
                ["txtTo"] = "member@" + Domain, ["txtCC"] = "kim@mail.example", ["txtBcc"] = "lee@mail.example",
                ["txtSubject"] = "편지 " + token, ["txtMessage"] = "안녕\n<b>", ["chkboxUseAvatar"] = "on", ["rdobtnlstAvatarExp"] = "2",
                ["chkboxSaveSentBox"] = "on", ["btnSend"] = "보내기" });
            Assert.Equal("메일을 전송하였습니다.", admin.Alert);
            Assert.Contains("href='" + Main + "'", admin.Body);

            // Waits for the dropped message that holds the attachment part with the note's exact
            // base64 content.
            string sent = Mail.WaitForDrop("Content-Disposition: attachment; filename=\"note.txt\"\r\nContent-Transfer-Encoding: Base64\r\n\r\n"
                + Convert.ToBase64String(Encoding.ASCII.GetBytes("note " + token)));
            Assert.Contains("Cc: <kim@mail.example>", sent);
            // The line break became <br> and the "<b>" was HTML-encoded in the sent body.
            Assert.Contains("안녕<br>&lt;b&gt;", sent);
            Assert.Contains("/Avatar/ImageSource/Expression/exp2.gif", sent);
            // Sent mail carries a receipt image whose address holds a numeric id; fetching it
            // records the reading.
            Assert.Matches("<img src=\"http://" + Domain + "/Webmail/SetReceptionCheck.ashx\\?id=\\d+\"", sent);

            admin.Get(Read + "&mailboxtype=1");
            Assert.Contains("<b>편지 " + token + "</b>", admin.Body);
            var member = new Client().SignIn("member");
            member.Get(Read);
            Assert.Contains("<b>편지 " + token + "</b>", member.Body);
            member.PostBack(member.Link("lnkbtnSubject", "편지 " + token));
            Assert.Contains("안녕<br>&lt;b&gt;", member.Body);
            // The 37-byte attachment shows as 0KB, so sizes are rounded down to whole kilobytes.
            Assert.Matches(">note.txt</a> \\(0KB\\)", member.Body);
        }

        [Fact]
        public void MailToAPortalUser_ArrivesInTheirInbox_WithItsAttachmentInTheirMailFolder_OtherMailDoesNot()
        {
            string token = Guid.NewGuid().ToString("N");
            // Three deliveries: to the member with a CSV attachment, to a user that does not
            // exist, and to the member at the bare host.
            Deliver("member@" + Domain, "in " + token, "in.csv", Encoding.ASCII.GetBytes("a,b " + token));
            Deliver("nobody@" + Domain, "in " + token + " nobody");
            Deliver("member@127.0.0.1", "in " + token + " elsewhere");
            var member = new Client().SignIn("member");
            member.Get(Read);
            Assert.Contains("<b>in " + token + "</b>", member.Body);
            // Both undelivered subjects have the token followed by a space, which the delivered
            // subject lacks, so this catches either one.
            Assert.DoesNotContain(token + " ", member.Body);
            // The attachment was saved into the member's mail_file folder with its exact content.
            Assert.Contains(Directory.GetFiles(Path.Combine(UserDir, "member", "mail_file")), f => File.ReadAllText(f) == "a,b " + token);
            // A plain-text body is shown as well, as "body " plus the subject.
            Deliver("member@" + Domain, "text " + token, plain: true);
            member.Get(Read);
            member.PostBack(member.Link("lnkbtnSubject", "text " + token));
            Assert.Contains("body text " + token, member.Body);
        }

        [Fact]
        public void ReadMail_PagesViewsDownloadsReplies_MovesToTrashAndBack_AndDeletes()
        {
            // Eight characters of a GUID are enough to tell this run's eleven messages apart.
            string token = Guid.NewGuid().ToString("N").Substring(0, 8);
            // Eleven messages, page0 to page10; only page0 carries an attachment.
            for (int i = 0; i < 11; i++)
                Deliver("member@" + Domain, "page" + i + " " + token, i == 0 ? "p.txt" : null, Encoding.ASCII.GetBytes("p " + token));
            var member = new Client().SignIn("member");
            member.Get(Read);
            // The list shows ten messages a page, newest first, so page0, the oldest, is on the
            // second page.
            Assert.Equal(10, Regex.Matches(member.Body, "lnkbtnSubject&#39;").Count);
            Assert.DoesNotContain("page0 " + token, member.Body);
            member.PostBack(member.Link("datgrdMailList", ">2</a>"));
            Assert.Contains("<b>page0 " + token + "</b>", member.Body);

            member.PostBack(member.Link("lnkbtnSubject", "page0 " + token));
            Assert.Contains("lblSubject\">page0 " + token + "</span>", member.Body);
            Assert.Contains("&lt;kim@mail.example&gt;</a>", member.Body);
            string link = Regex.Match(member.Body, "href=\"(/WebMail/DownloadMailAttach.ashx[^\"]*)\">p.txt</a>").Groups[1].Value;
            // The saved file name is kept to check later that deleting the message removes the
            // file.
            string saved = Regex.Match(link, "savedFile=([^&]*)").Groups[1].Value;
            Assert.Equal("p " + token, Encoding.ASCII.GetString(member.Fetch(WebUtility.HtmlDecode(link))));
            member.PostBack(member.Link("btnReplyMail"));
            // Reply redirects to the write page with mode reply, the sender and the subject in the
            // query, spaces written as "+".
            Assert.Matches("&mode=reply&to=Kim\\+.*&subject=page0\\+" + token, member.Location);
            member.Get(member.Location);
            Assert.Contains("value=\"Kim &lt;kim@mail.example>\"", member.Body);
            // The reply's subject is prefixed with "[Re]".
            Assert.Contains("value=\"[Re]page0 " + token + "\"", member.Body);

            member.Get(Read);
            // Two checked rows move to the wastebasket at once.
            member.Post(new Dictionary<string, string> { [Check(member, "page10 " + token)] = "on", [Check(member, "page9 " + token)] = "on", ["btnToWastebasket"] = "휴지통으로" });
            Assert.DoesNotContain("page10 " + token, member.Body);
            member.Get(Read + "&mailboxtype=2");
            Assert.Contains("value=\"받은 편지함으로\"", member.Body);
            // In the wastebasket the same button moves mail back to the inbox, so page9 returns
            // there.
            member.Post(new Dictionary<string, string> { [Check(member, "page9 " + token)] = "on", ["btnToWastebasket"] = "받은 편지함으로" });
            Assert.DoesNotContain("page9 " + token, member.Body);
            // Emptying the wastebasket deletes page10 for good; page9 was already moved back.
            member.Post(new Dictionary<string, string> { ["btnDeleteWastebasket"] = "휴지통 비우기" });
            Assert.DoesNotContain("lnkbtnSubject", member.Body);
            member.Get(Read);
            Assert.Contains("page9 " + token, member.Body);
            Assert.DoesNotContain("page10 " + token, member.Body);
            // Deleting from the inbox removes page9 for good.
            member.Post(new Dictionary<string, string> { [Check(member, "page9 " + token)] = "on", ["btnDeleteAll"] = "삭제" });
            Assert.DoesNotContain("page9 " + token, member.Body);

            member.PostBack(member.Link("lnkbtnSubject", "page0 " + token));
            member.PostBack(member.Link("btnDeleteMail"));
            Assert.DoesNotContain("page0 " + token, member.Body);
            // Deleting the opened message also removes its attachment file from mail_file.
            Assert.False(File.Exists(Path.Combine(UserDir, "member", "mail_file", saved)));
        }

        [Fact]
        public void ReadReceipt_IsRecordedWhenTheReceiptImageIsFetched_AndTheListDeletes()
        {
            string token = Guid.NewGuid().ToString("N");
            var admin = new Client().SignIn("admin");
            admin.Get(Write);
            // Sent to an outside recipient with no other options, so the message reaches the drop
            // folder with its receipt image.
            admin.Post(new Dictionary<string, string> { ["txtTo"] = "kim@mail.example", ["txtSubject"] = "receipt " + token, ["txtMessage"] = "m", ["btnSend"] = "보내기" });
            string image = Regex.Match(Mail.WaitForDrop(token), "src=\"http://" + Domain + "(/Webmail/SetReceptionCheck.ashx\\?id=\\d+)\"").Groups[1].Value;
            Assert.NotEqual("", image);
            string row = "receipt " + token + "</td><td>kim@mail.example</td><td>[^<]+</td><td>";
            admin.Get(Receipts);
            // Before the image is fetched the read time is empty.
            Assert.Matches(row + "&nbsp;</td>", admin.Body);
            // An anonymous fetch of the image returns an empty body and records the reading time
            // shown below.
            Assert.Empty(new Client().Get(image));
            admin.Get(Receipts);
            Assert.Matches(row + "\\d{4}-\\d\\d-\\d\\d \\d\\d:\\d\\d</td>", admin.Body);
            admin.Post(new Dictionary<string, string> { [Check(admin, "receipt " + token)] = "on", ["btnDelete"] = "삭제" });
            Assert.DoesNotContain("receipt " + token, admin.Body);
        }

        [Fact]
        public void AddressBook_AddsSortsEditsDeletes_AndFillsTheRecipients()
        {
            string id = "k" + Guid.NewGuid().ToString("N").Substring(0, 8), mail = id + "@mail.example";
            var admin = new Client().SignIn("admin");
            // Name and address in the query prefill the add form; the angle brackets around the
            // address are removed.
            admin.Get(Book + "&name=" + Uri.EscapeDataString("가가") + "&email=" + Uri.EscapeDataString("<" + mail + ">"));
            Assert.Contains("value=\"" + mail + "\"", admin.Body);
            admin.Post(new Dictionary<string, string> { ["txtPhone"] = "010-1111-2222", ["txtFriendUserID"] = id, ["btnAddAddress"] = "추가" });
            Assert.Matches("<td>가가</td><td>" + id + "</td><td><a href=\"[^\"]*pageid=62&amp;mode=send&amp;to=[^\"]*\">" + mail + "</a></td><td>010-1111-2222</td>", admin.Body);
            // The book sorts by name by default, so the new entry comes before the member's.
            Assert.True(admin.Body.IndexOf(">가가<") < admin.Body.IndexOf(">회원<"));
            // Sorting by user id puts the new id, starting with "k", before "member".
            admin.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = admin.Name("drpdnlstSortMethod"), ["drpdnlstSortMethod"] = "FriendUserID" });
            Assert.True(admin.Body.IndexOf(">" + id + "<") < admin.Body.IndexOf(">member<"));

            // The row link next to the name opens the entry for editing with its phone number.
            admin.PostBack(admin.Link("datgrdAddressBook", "</a></td><td>가가<"));
            Assert.Contains("value=\"010-1111-2222\"", admin.Body);
            // Updating posts the edited phone back, and the list shows the new number.
            admin.PostBack(admin.Link("lnkbtnUpdate"), "", new Dictionary<string, string> { ["txtSelPhone"] = "010-3333-4444" });
            Assert.Contains("<td>010-3333-4444</td>", admin.Body);

            admin.Get(Write);
            // The write page offers the book's entries, and its script copies the chosen one into
            // the To box.
            Assert.Contains("<option value=\"" + mail + "\">가가</option>", admin.Body);
            Assert.Contains("document.getElementById(&#39;ctl01_ctl01_txtTo&#39;).value = document.getElementById(&#39;ctl01_ctl01_drpdnlstAddrBookTo&#39;)", admin.Body);

            admin.Get(Book);
            // With action 1 chosen, clicking the row removes the entry while the member's entry
            // stays.
            admin.PostBack(admin.Link("datgrdAddressBook", "</a></td><td>가가<"), "", new Dictionary<string, string> { ["rdobtnlstSelectAction"] = "1" });
            Assert.DoesNotContain(mail, admin.Body);
            Assert.Contains(">회원<", admin.Body);
        }
        [Fact]
        public void OverTheQuota_AttachingIsRefused_AndTheSentCopyIsNotKept_ButTheMailGoes_AttachmentsThatFitAreTaken()
        {
            // A user of their own, joined through the site, whose inbox a 14.5 MB attachment (19.8 MB as mail) fills to 300 KB
            // short of MailLimitSize (20 MB).
            var random = new Random();
            // A new user id each run, so the join does not fail on an existing account.
            string id = "w" + random.Next(1000000, 9999999);
            var user = new Client();
            user.Get("/DesktopDefault.aspx?pageid=3");
            user.Post(JoinForm(id, Joomin(random)));
            // 29 * 512 * 1024 bytes, about 14.5 MB, which fills the new user's inbox nearly to the
            // 20 MB quota.
            Deliver(id + "@" + Domain, "big", "big.bin", new byte[29 * 512 * 1024]);
            user = new Client().SignIn(id, "pw" + id);
            user.Get(Main);
            // About 20 MB used leaves a remaining space of a few hundred KB, between 100 and 199
            // KB in this check.
            Assert.Matches("사용한 공간 20\\d\\d\\dKB<br />남은 공간 1\\d\\dKB", user.Body);

            user.Get(Write);
            // Attaching with no file is refused with an alert.
            user.Post(new Dictionary<string, string> { ["btnFileAttach"] = "붙이기" }, new Dictionary<string, (string, byte[])>());
            Assert.Equal("업로드할 파일을 선택하세요.", user.Alert);
            user.Get(Write);
            // A 300 KB file exceeds the space left and is refused.
            user.Post(new Dictionary<string, string> { ["btnFileAttach"] = "붙이기" }, new Dictionary<string, (string, byte[])> { ["fileAttach"] = ("a.bin", new byte[300 * 1024]) });
            Assert.Equal("할당된 사용량을 초과하였습니다.", user.Alert);
            // Two attachments that fit in the space left together are both taken.
            user.Get(Write);
            // Two 40 KB files, 80 KB together, fit in the space left and are both listed.
            foreach (string name in new[] { "a.bin", "b.bin" })
                user.Post(new Dictionary<string, string> { ["btnFileAttach"] = "붙이기" }, new Dictionary<string, (string, byte[])> { ["fileAttach"] = (name, new byte[40 * 1024]) });
            Assert.Contains(">b.bin</option>", user.Body);
            user.Get(Write);
            // A 300 KB message body cannot be kept as a sent copy in the space left.
            user.Post(new Dictionary<string, string> { ["txtTo"] = "kim@mail.example", ["txtSubject"] = "quota " + id, ["txtMessage"] = new string('m', 300 * 1024),
                ["chkboxSaveSentBox"] = "on", ["btnSend"] = "보내기" });
            // The alert says the mail was sent but the quota was exceeded, so the sent copy was
            // not kept.
            Assert.StartsWith("메일을 전송하였습니다. \\\\n\\\\n그러나 메일 할당량을 초과하여", user.Alert);
            // Only the large message is in the inbox and the sent box is empty.
            Assert.Equal(new[] { 1, 1, 0, 0, 0, 0 }, Counts(user));

            user.Get(Read);
            user.Post(new Dictionary<string, string> { [Check(user, "big")] = "on", ["btnDeleteAll"] = "삭제" });
            // Deleting the large message leaves the user's mail_file folder empty.
            Assert.Empty(Directory.GetFiles(Path.Combine(UserDir, id, "mail_file")));
            // The server logs each stored message with its file name; the large dropped files for
            // this user are removed.
            foreach (Match big in Regex.Matches(File.ReadAllText(Path.Combine(Mail.Root, ".run", "smtp.log")), "(\\S+): stored in the inbox of " + id))
                File.Delete(Path.Combine(Mail.Drop, big.Groups[1].Value));
        }
    }
}
