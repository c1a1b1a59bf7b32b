/*
 * Posts hand-built SOAP 1.1 envelopes to the 052_WebServices endpoints and reads back each
 * method's result text or fault string. The tests cover returned types, answers that stay the same
 * between calls, a call counter kept per session cookie, two methods sharing parameters but told
 * apart by message name, an insert whose transaction leaves the row count unchanged, and a method
 * that reads a SOAP header.
 */
using System;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>052_WebServices, called as a SOAP client does.</summary>
    public class WebServicesTests
    {
        const string Part = Web.Samples + "052_WebServices/";

        /// <summary>Calls a web method through SOAP and returns its result element's text (or the fault string).</summary>
        static string Soap(string asmx, string method, string args = "", string header = "", HttpClient client = null)
        {
            // The optional header goes before the body. The args are raw XML inserted without
            // escaping, so callers pass ready-made elements such as "<a>2</a>".
            string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                header + "<soap:Body><" + method + " xmlns=\"http://tempuri.org/\">" + args + "</" + method + "></soap:Body></soap:Envelope>";
            var request = new HttpRequestMessage(HttpMethod.Post, Part + asmx) { Content = new StringContent(envelope, Encoding.UTF8, "text/xml") };
            // The SOAPAction value is the quoted namespace plus the method name.
            request.Headers.Add("SOAPAction", "\"http://tempuri.org/" + method + "\"");
            // Without a given client each call gets a new one with an empty cookie jar, so it
            // starts a new session.
            HttpClient http = client ?? Web.Browser();
            string body = Encoding.UTF8.GetString(http.SendAsync(request).Result.Content.ReadAsByteArrayAsync().Result);
            // Singleline lets the result span lines, as a DataSet reply does. The greedy .* runs
            // to the last closing result tag. Group 1 holds a result and group 2 a fault string.
            Match m = Regex.Match(body, "<" + method + "Result>(.*)</" + method + "Result>|<faultstring>([^<]*)", RegexOptions.Singleline);
            Assert.True(m.Success, body);
            return m.Groups[1].Success ? m.Groups[1].Value : "fault: " + m.Groups[2].Value;
        }

        /// <summary>
        /// Counts the DataPresentation2 elements in the GetDataSet reply, used as the table's row
        /// count.
        /// </summary>
        static int Rows() => Regex.Matches(Soap("Ex02/Chap16_Ex02.asmx", "GetDataSet"), "<DataPresentation2 ").Count;

        [Fact]
        public void Service1_GetData()
        {
            Assert.Equal(" GetData의 반환 값", Soap("Service1.asmx", "GetData"));
        }

        [Fact]
        public void Ex02_ReturnsEachType()
        {
            const string Ex02 = "Ex02/Chap16_Ex02.asmx";
            string data = Soap(Ex02, "GetDataSet");
            Assert.Contains("<DataPresentation2 ", data);
            Assert.Contains("<item>노트</item>", data);
            Assert.Equal("5", Soap(Ex02, "GetIntegerType", "<Int1>2</Int1><Int2>3</Int2>"));
            Assert.Equal("\"abc\"는 문자열 형", Soap(Ex02, "GetStringType", "<str>abc</str>"));
            Assert.Equal("<StringType>문자열</StringType><IntegerType>100</IntegerType>", Soap(Ex02, "GetMyDataType"));
            byte[] gif = Convert.FromBase64String(Soap(Ex02, "GetImage", "<text>가나다</text>"));
            Assert.Equal("GIF8", Encoding.ASCII.GetString(gif, 0, 4));
            // A GIF stores its width at offset 6 and its height at offset 8 as little-endian
            // 16-bit values, so the image must be 120 by 100.
            Assert.Equal(120, BitConverter.ToUInt16(gif, 6));
            Assert.Equal(100, BitConverter.ToUInt16(gif, 8));
        }

        [Fact]
        public void Ex03_GetTime1IsCachedAndGetTime2KeepsItsTime()
        {
            foreach (string method in new[] { "GetTime1", "GetTime2" })
            {
                string first = Soap("Ex03/Chap16_Ex03.asmx", method);
                // The wait is over a second, so an answer computed anew would show a different
                // time and make the two replies differ.
                System.Threading.Thread.Sleep(1100);
                string second = Soap("Ex03/Chap16_Ex03.asmx", method);
                if (second != first)
                {
                    // The 10 seconds of the first answer ran out in between: the new one must stay.
                    System.Threading.Thread.Sleep(1100);
                    // The newer answer becomes the reference; the third call must match it within
                    // its own cache window.
                    first = second;
                    second = Soap("Ex03/Chap16_Ex03.asmx", method);
                }
                Assert.Equal(first, second);
            }
        }

        [Fact]
        public void Ex04_CountsCallsOfASessionKeptByItsCookie()
        {
            HttpClient browser = Web.Browser();
            // The same client sends back its session cookie, so the counter goes from 1 to 2.
            Assert.Equal("1", Soap("Ex04/Chap16_Ex04.asmx", "GetCallCount", client: browser));
            Assert.Equal("2", Soap("Ex04/Chap16_Ex04.asmx", "GetCallCount", client: browser));
            string id = Soap("Ex04/Chap16_Ex04.asmx", "GetSessionID", client: browser);
            Assert.Equal(id, Soap("Ex04/Chap16_Ex04.asmx", "GetSessionID", client: browser));
            // A call without the client carries no cookie, so it opens a new session: the count
            // restarts at 1 and the id differs.
            Assert.Equal("1", Soap("Ex04/Chap16_Ex04.asmx", "GetCallCount"));
            Assert.NotEqual(id, Soap("Ex04/Chap16_Ex04.asmx", "GetSessionID"));
        }

        [Fact]
        public void Ex05_AddsByMessageName()
        {
            Assert.Equal("5", Soap("Ex05/Chap16_Ex05.asmx", "AddInteger", "<a>2</a><b>3</b>"));
            // Given the same arguments, AddString joins them as text, "2" + "3" giving "23", while
            // AddInteger gives 5.
            Assert.Equal("23", Soap("Ex05/Chap16_Ex05.asmx", "AddString", "<a>2</a><b>3</b>"));
        }

        [Fact]
        public void Ex06_InsertRecordAbortsItsTransaction()
        {
            int before = Rows();
            // The method reports -1, and an unchanged row count shows that its insert was undone.
            Assert.Equal("-1", Soap("Ex06/Chap16_Ex06.asmx", "InsertRecord"));
            Assert.Equal(before, Rows());
        }

        [Fact]
        public void Ex07_ReadsTheSoapHeader()
        {
            const string Header = "<soap:Header><UserInfo xmlns=\"http://tempuri.org/\"><UserName>kim</UserName><Password>pw</Password></UserInfo></soap:Header>";
            Assert.Equal("이름=kim, 암호=pw", Soap("Ex07/Chap16_Ex07.asmx", "GetUserInfo", header: Header));
            // Without the UserInfo header the call must end in a SOAP fault.
            Assert.StartsWith("fault: ", Soap("Ex07/Chap16_Ex07.asmx", "GetUserInfo"));
        }
    }
}
