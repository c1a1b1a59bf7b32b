using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Net.Mail;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>Mail through the running SMTP stand-in: its drop folder and the log of 028's OnArrival sink.</summary>
    static class Mail
    {
        /// <summary>
        /// Root is the first folder, going up from the test binaries, that holds start.sh.
        /// </summary>
        public static readonly string Root = FindRoot(AppDomain.CurrentDomain.BaseDirectory);
        public static readonly string WebDir = Path.Combine(Root, ".run", "web");
        /// <summary>
        /// The drop folder sits under the web host's C: directory inside .run/web.
        /// </summary>
        public static readonly string Drop = Path.Combine(WebDir, "C:", "Inetpub", "mailroot", "Drop");

        static string FindRoot(string dir) =>
            File.Exists(Path.Combine(dir, "start.sh")) ? dir : FindRoot(Path.GetDirectoryName(dir.TrimEnd('/')));

        public static void Send(MailMessage message)
        {
            // Disposing the client closes its connection once the message has been sent.
            using (var smtp = new SmtpClient("127.0.0.1", 25))
                smtp.Send(message);
        }

        /// <summary>The text of the dropped message that holds token, once it is there (messages in old left out).</summary>
        public static string WaitForDrop(string token, ICollection<string> old = null)
        {
            // Polls 40 times, about ten seconds in all; the sleep sits in the loop's increment, so
            // it runs after each pass and not before the first. Returns null if no file matches.
            for (int i = 0; i < 40; i++, Thread.Sleep(250))
                foreach (string file in Directory.GetFiles(Drop, "*.eml"))
                {
                    // Files listed in old are treated as empty, so they never match. This lets
                    // fixed text such as a page's subject find only the new message.
                    string text = old != null && old.Contains(file) ? "" : File.ReadAllText(file);
                    if (text.Contains(token)) return text;
                }
            return null;
        }
    }

    public class SmtpSinkLibTests
    {
        static int Arrivals()
        {
            string log = Path.Combine(Mail.WebDir, "C:", "tttt.log");
            // Counts occurrences of the sink's marker text, or returns 0 when the log does not
            // exist yet.
            return File.Exists(log) ? Regex.Matches(File.ReadAllText(log), "에 OnArrival 메소드 호출 :").Count : 0;
        }

        [Fact]
        public void OnArrival_LogsEachArrivingMessage_WhichThenGoesOnToTheDropFolder()
        {
            int before = Arrivals();
            string token = Guid.NewGuid().ToString("N");
            Mail.Send(new MailMessage("from@mail.example", "to@mail.example", "sink " + token, "body"));
            Assert.NotNull(Mail.WaitForDrop(token));
            // The test checks for "greater than" rather than exactly one more, because mail from
            // other tests may also arrive.
            Assert.True(Arrivals() > before);
        }
    }

    public class QuavoToTests
    {
        const string Part = Web.Samples + "048_QuavoTo/";

        static HttpResponseMessage PostSendMail(string to, string from, string subject, string method, string body)
        {
            // A fresh browser means the form's hidden state and cookies belong to this post alone.
            HttpClient browser = Web.Browser();
            string form = browser.GetStringAsync(Part + "CDO_Exam/SendMail.aspx").Result;
            Dictionary<string, string> fields = Web.Hidden(form);
            // Passing null for method leaves the radio list out, so the page's default
            // body-creation method applies.
            fields["txtTo"] = to; fields["txtFrom"] = from; fields["txtSubject"] = subject; fields["txtBody"] = body; fields["btnSend"] = "보내기";
            if (method != null) fields["rdobtnlstBodyCreationMethod"] = method;
            return browser.PostAsync(Part + "CDO_Exam/SendMail.aspx", new FormUrlEncodedContent(fields)).Result;
        }

        /// <summary>
        /// The bytes are decoded as UTF-8 explicitly, whatever charset the response declares.
        /// </summary>
        static string Text(HttpResponseMessage response) =>
            Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result);

        [Fact]
        public void SendMessage_SendsItsMailThroughTheSmtpServer()
        {
            // This snapshot holds the files present before the page sends, so WaitForDrop ignores
            // them.
            var before = new HashSet<string>(Directory.GetFiles(Mail.Drop));
            Assert.Contains("메일을 전송했습니다.", Web.Get(Part + "UseMailMessage/SendMessage.aspx"));
            string mail = Mail.WaitForDrop("MailMessage를 이용한 메일 전송", before);
            Assert.NotNull(mail);
            Assert.Contains("<webmaster@mail.example>", mail);
        }

        [Fact]
        public void SendMail_SendsAnHtmlMailAndAnMhtmlMailMadeFromAPage()
        {
            string html = "html " + Guid.NewGuid().ToString("N"), mhtml = "mhtml " + Guid.NewGuid().ToString("N");
            Assert.Contains("메일을 전송하였습니다.", Text(PostSendMail("kim@mail.example", "\"관리자\" <admin@mail.example>", html, "HTML 본문", "<b>굵은 본문</b>")));
            Assert.Contains("메일을 전송하였습니다.", Text(PostSendMail("kim@mail.example", "admin@mail.example", mhtml, "URL의 페이지로 MHTML 본문 만들기", Part + "WebForm1.aspx")));
            Assert.NotNull(Mail.WaitForDrop(html));
            // An MHTML body built from a page carries that page's URL as its Content-Location.
            Assert.Contains("Content-Location: " + Part + "WebForm1.aspx", Mail.WaitForDrop(mhtml));

            string list = Web.Get(Part + "CDO_Exam/GetDropDirectory.aspx");
            // The listing HTML-encodes From, To and Subject, but writes HTMLBody as raw markup.
            Assert.Contains("<b>From : </b>&quot;관리자&quot; &lt;admin@mail.example&gt;<br><b>To : </b>kim@mail.example<br><b>Subject : </b>" + html + "<br><b>HTMLBody : </b><b>굵은 본문</b>", list);
            // (.|\n)* is used because '.' alone stops at a line end, and the page's HTML spans
            // several lines.
            Assert.Matches("Subject : </b>" + mhtml + "<br><b>HTMLBody : </b><html>(.|\\n)*qqqqqqqq", list);
        }

        [Fact]
        public void GetDropDirectory_ListsEachMessageSavesItsAttachmentsAndKeepsIt()
        {
            string token = Guid.NewGuid().ToString("N");
            var message = new MailMessage("\"보내는이\" <from@mail.example>", token + "@mail.example", "첨부 메일", "<i>첨부 본문</i>") { IsBodyHtml = true };
            message.Attachments.Add(new Attachment(new MemoryStream(Encoding.ASCII.GetBytes("hello")), "note.txt"));
            Mail.Send(message);
            Assert.NotNull(Mail.WaitForDrop(token));

            // "(5)" is the byte length of the "hello" attachment.
            string expected = "<b>From : </b>&quot;보내는이&quot; &lt;from@mail.example&gt;<br><b>To : </b>" + token
                + "@mail.example<br><b>Subject : </b>첨부 메일<br><b>HTMLBody : </b><i>첨부 본문</i><br><br><b>첨부 파일 저장 : </b>note.txt (5)<br>";
            Assert.Contains(expected, Web.Get(Part + "CDO_Exam/GetDropDirectory.aspx"));
            // The listing saves each attachment into the sample's Attachs folder under its own
            // file name.
            Assert.Equal("hello", File.ReadAllText(Path.Combine(Mail.Root, "048_QuavoTo/src/CDO_Exam/Attachs/note.txt")));
            // Listing the folder a second time gives the same entry, so the message stays in the
            // drop folder after it has been listed.
            Assert.Contains(expected, Web.Get(Part + "CDO_Exam/GetDropDirectory.aspx"));
        }
    }
}
