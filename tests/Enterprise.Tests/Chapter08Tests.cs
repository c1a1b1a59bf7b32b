/*
 * Exercises the 007_Chapter08 sample pages: request paths, browser capabilities, the request's
 * collections, cookies, file uploads, image-button clicks, a response filter and URL encoding.
 * Plain pages are fetched with Web.Get, while pages that need a postback are opened and posted
 * within one Web.Browser client. Send and Text work on the raw HttpResponseMessage where headers
 * or exact bytes matter. Upload builds its multipart post by hand from the opened page's hidden
 * fields.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    public class Chapter08Tests
    {
        const string Part = Web.Samples + "007_Chapter08/";

        /// <summary>
        /// Posts the click as ImageButton1.x and ImageButton1.y, the pair of fields an image input
        /// named ImageButton1 submits, on top of the page that Web.Open returned.
        /// </summary>
        static string Click(string page, string x, string y)
        {
            using (var browser = Web.Browser())
            {
                string url = Part + page;
                return Web.PostBack(browser, url, Web.Open(browser, url),
                    new Dictionary<string, string> { { "ImageButton1.x", x }, { "ImageButton1.y", y } });
            }
        }

        /// <summary>
        /// A null form means GET, otherwise POST. .Result blocks until the reply arrives, and an
        /// error status still returns a message, since GetAsync and PostAsync do not throw on
        /// status codes.
        /// </summary>
        static HttpResponseMessage Send(HttpClient browser, string url, HttpContent form = null)
        {
            return form == null ? browser.GetAsync(url).Result : browser.PostAsync(url, form).Result;
        }

        static string Text(HttpResponseMessage response)
        {
            // Decodes the raw bytes as UTF-8 itself, whatever charset the response declares.
            return Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result);
        }

        static string Upload(params string[] names)
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex05/Chap08_Ex05.aspx";
                // The form is filled in order: the opened page's hidden fields first, then one
                // file part per name as File1, File2 and so on, then the Button1 field that
                // triggers the upload.
                var form = new MultipartFormDataContent();
                foreach (var field in Web.Hidden(Web.Open(browser, url)))
                    form.Add(new StringContent(field.Value), field.Key);
                for (int i = 0; i < names.Length; i++)
                {
                    // An empty name sends an empty body typed application/octet-stream, standing
                    // for a file field left blank. Otherwise the body is "내용 " plus the name, sent
                    // as text/plain. Worked: "내용" is 2 syllables of 3 UTF-8 bytes each (6), plus a
                    // space (1), plus the 19 characters of "Chapter08Tests1.txt", gives 26, the
                    // ContentLength asserted below.
                    var file = new ByteArrayContent(Encoding.UTF8.GetBytes(names[i] == "" ? "" : "내용 " + names[i]));
                    file.Headers.ContentType = new MediaTypeHeaderValue(names[i] == "" ? "application/octet-stream" : "text/plain");
                    // The filename is quoted by hand, so even an empty name is sent as a quoted
                    // filename.
                    form.Add(file, "File" + (i + 1), "\"" + names[i] + "\"");
                }
                form.Add(new StringContent("업로드"), "Button1");
                return Text(Send(browser, url, form));
            }
        }

        [Fact]
        public void Ex01_ShowsThePathProperties()
        {
            string page = Web.Get(Part + "Ex01/Chap08_Ex01.aspx/TestPath?TestQueryString=test");
            Assert.Contains("ApplicationPath : /007_Chapter08<br>", page);
            Assert.Contains("FilePath : /007_Chapter08/Ex01/Chap08_Ex01.aspx<br>", page);
            Assert.Contains("PathInfo : /TestPath<br>", page);
            Assert.Contains("RawUrl : /007_Chapter08/Ex01/Chap08_Ex01.aspx/TestPath?TestQueryString=test<br>", page);
            // PhysicalPath depends on where the site sits on disk, so only its ending is fixed.
            Assert.Matches("PhysicalPath : /.*/007_Chapter08/src/Ex01/Chap08_Ex01.aspx<br>", page);
        }

        [Fact]
        public void Ex02_ShowsTheBrowserCapabilities()
        {
            using (var browser = Web.Browser())
            {
                // Set as defaults on this client, so the page's capability detection sees an IE 6
                // user agent and a ko-KR language list.
                browser.DefaultRequestHeaders.Add("User-Agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)");
                browser.DefaultRequestHeaders.Add("Accept-Language", "ko-KR");
                string page = Web.Open(browser, Part + "Ex02/Chap08_Ex02.aspx");
                Assert.Contains("Name = IE<br>", page);
                Assert.Contains("Major Version = 6<br>", page);
                Assert.Contains("Supports Cookies = True<br>", page);
                Assert.Contains("UserAgent : Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)<br>", page);
                Assert.Contains("UserLanguages : <br>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;ko-KR<br>", page);
            }
        }

        [Fact]
        public void Ex03_ListsEveryCollectionOfTheRequest()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex03/Chap08_Ex03.aspx?q=1";
                string page = Web.PostBack(browser, url, Web.Open(browser, url),
                    new Dictionary<string, string> { { "TextBox1", "입력값" }, { "Button1", "Button" } });
                string indent = "&nbsp;&nbsp;&nbsp;&nbsp;";
                Assert.Contains("QueryString :<br>" + indent + "q : 1<br>", page);
                Assert.Contains(indent + "TextBox1 : 입력값<br>", page);
                Assert.Contains(indent + "TestCookie1 : TestCookie1Value<br>", page);
                Assert.Contains(indent + "REQUEST_METHOD : POST<br>", page);
                // Params joins the query, the form, the server variables and the cookies.
                string parameters = page.Substring(page.IndexOf("Params :<br>"));
                Assert.Contains(indent + "q : 1<br>", parameters);
                // In Params, TextBox1 shows once with its values comma-joined: the posted 입력값
                // followed by Cookie from another of the joined collections.
                Assert.Contains(indent + "TextBox1 : 입력값,Cookie<br>", parameters);
            }
        }

        [Fact]
        public void Ex03_SetsItsCookiesOnTheFirstVisitOnly()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex03/Chap08_Ex03.aspx";
                HttpResponseMessage first = Send(browser, url);
                // The first GET must set TestCookie1. The postback then sends back only the page's
                // hidden fields.
                Assert.Contains(first.Headers.GetValues("Set-Cookie"), c => c.StartsWith("TestCookie1=TestCookie1Value"));
                HttpResponseMessage postBack = Send(browser, url, new FormUrlEncodedContent(Web.Hidden(Text(first))));
                IEnumerable<string> cookies;
                // Passes when the postback has no Set-Cookie header at all, or when none of its
                // cookies mentions TestCookie1.
                Assert.False(postBack.Headers.TryGetValues("Set-Cookie", out cookies) && string.Join(";", cookies).Contains("TestCookie1"));
            }
        }

        [Fact]
        public void Ex04_ShowsTheRequestBodyAndHeaders()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex04/Chap08_Ex04.aspx";
                string page = Web.PostBack(browser, url, Web.Open(browser, url),
                    new Dictionary<string, string> { { "TextBox1", "본문" }, { "Button1", "Button" } });
                Assert.Contains("ContentType : application/x-www-form-urlencoded<br>", page);
                Assert.Contains("HttpMethod : POST<br>", page);
                // Only a nonzero leading digit is required, since the body size depends on the
                // hidden fields posted with it.
                Assert.Matches("TotalBytes : [1-9]", page);
                Assert.Contains("Host : 127.0.0.1:8080<br>", page);
                // The raw body is printed HTML-encoded, so each & shows as &amp;, and the TextBox1
                // value appears percent-encoded as the form post sent it.
                Assert.Contains("&amp;TextBox1=%EB%B3%B8%EB%AC%B8&amp;Button1=Button", page);
            }
        }

        [Fact]
        public void Ex05_SavesAndListsBothUploads_ButNotAnEmptyFileField()
        {
            string page = Upload("Chapter08Tests1.txt", "Chapter08Tests2.txt");
            Assert.Contains("FileName : Chapter08Tests1.txt<br>ContentType : text/plain<br>ContentLength : 26<br>", page);
            Assert.Contains("Chapter08Tests1.txt 파일을 저장 하였습니다.", page);
            Assert.Contains("Chapter08Tests2.txt 파일을 저장 하였습니다.", page);

            // With the second field empty, the first file is still saved, and the empty field is
            // reported as not saved with no name before the message.
            page = Upload("Chapter08Tests1.txt", "");
            Assert.Contains("Chapter08Tests1.txt 파일을 저장 하였습니다.", page);
            Assert.Contains("<br> 파일을 저장하지 못했습니다.", page);
        }

        [Fact]
        public void Ex06_ShowsTheClickAndSavesTheRequest()
        {
            string page = Click("Ex06/Chap08_Ex06.aspx", "17", "23");
            Assert.Contains("MapImageCoordinates - X : 17, Y : 23", page);
            Assert.Contains("HTTP 요청을 디스크에 저장하였습니다.", page);
        }

        [Fact]
        public void Ex07_TheFilterChangesTheFirstLineOnly()
        {
            string page = Web.Get(Part + "Ex07/Chap08_Ex07.aspx");
            Assert.StartsWith("<font color=\"red\">[HttpFilter] 이 문자열은 변경됩니다.</font><br><br>이 문자열은 변경되지 않습니다.<br>", page);
            // HttpFilter must occur exactly once, so only the first line was rewritten.
            Assert.Single(Regex.Matches(page, "HttpFilter"));
        }

        [Fact]
        public void Ex08_TheEncodedLinkOpensThePage()
        {
            string page = Web.Get(Part + "Ex08/Chap08_Ex08.aspx");
            // The expected link carries its query value percent-encoded in lower-case hex. The
            // test then requests that exact link to confirm the page answers it.
            string link = "/007_Chapter08/Ex08/Chap08_Ex08.aspx?encodeTest=%ec%9d%b8%ec%bd%94%eb%93%9c%ed%85%8c%ec%8a%a4%ed%8a%b8";
            Assert.Contains("<A HREF = " + link + ">", page);
            using (var browser = Web.Browser())
                Assert.True(Send(browser, "http://127.0.0.1:8080" + link).IsSuccessStatusCode);
        }

        [Fact]
        public void Ex98_ListsTheServerVariables()
        {
            string page = Web.Get(Part + "Ex98.aspx?x=1");
            Assert.Contains("Key: REQUEST_METHOD<br>Value 0: GET<br>", page);
            Assert.Contains("Key: QUERY_STRING<br>Value 0: x=1<br>", page);
        }

        [Fact]
        public void Ex99_ShowsThePathsAndTheClick()
        {
            string page = Click("Ex99.aspx", "5", "9");
            Assert.Contains("FilePath : /007_Chapter08/Ex99.aspx<br>", page);
            Assert.Contains("ContentEncoding.EncodingName : Unicode (UTF-8)<br>", page);
            Assert.Contains("이미지를 선택한 마우스 좌표 - X : 5, Y : 9", page);
        }

        [Fact]
        public void Ex99Cookie_SetsTheCookiesAndASession_AndDeletesCookieA_OnEveryVisit()
        {
            using (var browser = Web.Browser())
            {
                // Two visits on one client. Every visit must delete cookie_a again and set
                // cookie_b and multi_cookie_b, but ASP.NET_SessionId is checked on the first visit
                // only.
                for (int visit = 0; visit < 2; visit++)
                {
                    HttpResponseMessage response = Send(browser, Part + "Ex99Cookie.aspx");
                    Assert.True(response.IsSuccessStatusCode);
                    string cookies = string.Join("\n", response.Headers.GetValues("Set-Cookie"));
                    Assert.Contains("cookie_a=; path=/", cookies);
                    // cookie_a is deleted again: it expires in the past.
                    Assert.True(DateTime.Parse(Regex.Match(cookies, "cookie_a=; path=/; expires=([^\n]*)").Groups[1].Value) < DateTime.Now);
                    Assert.Contains("cookie_b=cookie_b Value", cookies);
                    // multi_cookie_b carries two subkeys, mc_ba and mc_bb, joined with & in one
                    // cookie value.
                    Assert.Contains("multi_cookie_b=mc_ba=multi_cookie_b Sub a&mc_bb=multi_cookie_b Sub b", cookies);
                    if (visit == 0)
                        Assert.Contains("ASP.NET_SessionId=", cookies);
                }
            }
        }
    }
}
