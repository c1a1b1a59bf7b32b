/*
 * Checks which application, session, request and page events one request to the 016_Ex02 page
 * raises, and in what order, by reading the lines the web host appends to a shared log file. Each
 * test notes the log's length before its request. EventsSince then reads only the bytes written
 * after that offset, polling until the request's final event appears. The constructor requests the
 * page first, so application start-up lines fall before any offset a test takes. PageRequest is
 * the order shared by both requests of the first test; a browser's first visit expects
 * Session_Start inserted into it.
 */
using System;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>016_Ex02: every application, session, request and page event of WebForm1.aspx appends a line to
    /// C:\Global_asax_Test.txt, which the web host (in .run/web, MONO_IOMAP=all) writes to .run/web/C:/.</summary>
    public class Ex02Tests
    {
        const string Part = Web.Samples + "016_Ex02/";

        /// <summary>
        /// The file sits in the same directory that HandlersModulesTests finds by walking up to the
        /// solution folder.
        /// </summary>
        static readonly string Log = Path.Combine(HandlersModulesTests.LogDir, "Global_asax_Test.txt");

        /// <summary>The application is started (Application_Start logged) before a test counts the lines.</summary>
        public Ex02Tests() => Web.Get(Part + "WebForm1.aspx");

        /// <summary>
        /// Returns 0 while the host has not yet created the file, so the read then starts at its
        /// beginning.
        /// </summary>
        static long Length() => File.Exists(Log) ? new FileInfo(Log).Length : 0;

        /// <summary>The event names logged since the given length, once the request's last one is there.</summary>
        static string[] EventsSince(long from, string last)
        {
            string[] events = null;
            // Polls 50 times with a 100 ms pause, giving the host about five seconds to append the
            // last event; if it never appears, whatever was read on the final pass is returned.
            for (int i = 0; i < 50; i++)
            {
                // FileShare.ReadWrite lets the test open the file while the host still holds it
                // open for writing.
                using (var file = new FileStream(Log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    file.Position = from;
                    // Each line is tab-separated with the event text in the second field; the
                    // trailing '\r' is removed so CRLF lines split the same way.
                    events = new StreamReader(file, Encoding.UTF8).ReadToEnd()
                        .Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries)
                        .Select(line => line.TrimEnd('\r').Split('\t')[1]).ToArray();
                }
                if (events.Contains("global.aspx test : " + last)) break;
                Thread.Sleep(100);
            }
            // Strips the shared prefix, so "global.aspx test : WebForm1_Init" becomes
            // "WebForm1_Init".
            return events.Select(e => e.Substring("global.aspx test : ".Length)).ToArray();
        }

        static readonly string[] PageRequest = {
            "Application_BeginRequest", "Application_AuthenticateRequest", "Global_AuthorizeRequest",
            "Global_ResolveRequestCache", "Global_AcquireRequestState", "Global_PreRequestHandlerExecute",
            "WebForm1_Init", "WebForm1_PreRender", "WebForm1_Unload", "Global_PostRequestHandlerExecute",
            "Global_ReleaseRequestState", "Global_UpdateRequestCache", "Application_EndRequest",
            "Global_PreSendRequestHeaders", "Global_PreSendRequestContent" };

        [Fact]
        public void WebForm1_ShowsItsText_AndLogsEveryEvent_SessionStartOnlyOnce()
        {
            // One browser keeps its cookies, so its second request runs in the session its first
            // request started.
            using (HttpClient browser = Web.Browser())
            {
                long from = Length();
                Assert.Equal("Global.asax Test", browser.GetStringAsync(Part + "WebForm1.aspx").Result);
                var firstVisit = PageRequest.ToList();
                // Inserting at index 5 places Session_Start after Global_AcquireRequestState
                // (index 4) and before Global_PreRequestHandlerExecute.
                firstVisit.Insert(5, "Session_Start");
                Assert.Equal(firstVisit, EventsSince(from, "Global_PreSendRequestContent"));

                // The offset is taken again, so the second check sees only the second request's
                // lines.
                from = Length();
                Assert.Equal("Global.asax Test", browser.GetStringAsync(Part + "WebForm1.aspx").Result);
                Assert.Equal(PageRequest, EventsSince(from, "Global_PreSendRequestContent"));
            }
        }

        [Fact]
        public void AMissingPage_LogsApplicationError()
        {
            long from = Length();
            using (HttpClient browser = Web.Browser())
                Assert.Equal(404, (int)browser.GetAsync(Part + "NoSuchPage.aspx").Result.StatusCode);
            // A missing page runs no handler or page events; Application_Error comes between
            // ResolveRequestCache and EndRequest.
            Assert.Equal(new[] { "Application_BeginRequest", "Application_AuthenticateRequest", "Global_AuthorizeRequest",
                "Global_ResolveRequestCache", "Application_Error", "Application_EndRequest",
                "Global_PreSendRequestHeaders", "Global_PreSendRequestContent" },
                EventsSince(from, "Global_PreSendRequestContent"));
        }
    }
}
