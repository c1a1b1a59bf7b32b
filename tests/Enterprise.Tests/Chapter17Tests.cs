/*
 * Tests the 009_Chapter17 sample. One page prints the commands and parameters a command builder
 * derives for tbADO_TUT_3_PARENT. A BLOB upload page stores an image, and GetImage streams it back
 * by id. The upload test builds its multipart form from the opened page's hidden fields, reads the
 * new row's id from the reply page, and then fetches the image with it.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    public class Chapter17Tests
    {
        const string Part = Web.Samples + "009_Chapter17/";

        [Fact]
        public void WebForm1_ShowsTheCommandsTheBuilderDerives()
        {
            string page = Web.Get(Part + "Chapter17/WebForm1.aspx");
            // The identity column id is left out of INSERT and SET and is the key of UPDATE and DELETE.
            Assert.Matches(@"(?i)CommandText : INSERT INTO \[tbADO_TUT_3_PARENT\] \(\[stringValue\], \[dateTimeValue\]\) VALUES \(@p1, @p2\)<br>", page);
            // (?i) lets keywords and names match in any case. The UPDATE and DELETE patterns stop
            // after the key test, so the rest of each WHERE clause is not fixed.
            Assert.Matches(@"(?i)CommandText : UPDATE \[tbADO_TUT_3_PARENT\] SET \[stringValue\] = @p1, \[dateTimeValue\] = @p2 WHERE \(\(\[id\] = @p3\)", page);
            Assert.Matches(@"(?i)CommandText : DELETE FROM \[tbADO_TUT_3_PARENT\] WHERE \(\(\[id\] = @p1\)", page);
            // Some command must bind @p1 to id as Int32, as DELETE's WHERE uses @p1 for id.
            Assert.Contains("ParameterName : @p1<br>&nbsp;&nbsp;&nbsp;&nbsp;SourceColumn : id<br>&nbsp;&nbsp;&nbsp;&nbsp;DbType : Int32<br>", page);
            Assert.Contains("SourceColumn : dateTimeValue<br>&nbsp;&nbsp;&nbsp;&nbsp;DbType : DateTime<br>", page);
        }

        [Fact]
        public void ImageUpload_StoresTheFileAndGetImageStreamsItBack_OrNothingForAnUnknownId()
        {
            // 5000 bytes come back in the handler's chunks of 2048, 2048 and 904.
            var image = new byte[5000];
            // Random content and a name carrying 8 hex digits of a new Guid make each run's upload
            // distinct, so a row stored by an earlier run cannot satisfy the match.
            new Random().NextBytes(image);
            string name = "Chapter17Tests-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".png";
            using (var browser = Web.Browser())
            {
                string url = Part + "Chapter17/BLOB/ImageUpload.aspx";
                var form = new MultipartFormDataContent();
                foreach (var field in Web.Hidden(Web.Open(browser, url)))
                    form.Add(new StringContent(field.Value), field.Key);
                var file = new ByteArrayContent(image);
                file.Headers.ContentType = new MediaTypeHeaderValue("image/png");
                form.Add(file, "fileImage", name);
                form.Add(new StringContent("업로드"), "btnUpload");
                string page = browser.PostAsync(url, form).Result.Content.ReadAsStringAsync().Result;
                Assert.Contains("blank.gif<br>", page);
                // The id comes from the img link printed right after this file's name. An empty id
                // means the upload was not listed, and the test stops here.
                string id = Regex.Match(page, Regex.Escape(name) + @"<br>\s*<img src='../../GetImage\?id=(\d+)'>").Groups[1].Value;
                Assert.NotEqual("", id);

                HttpResponseMessage response = browser.GetAsync(Part + "GetImage?id=" + id).Result;
                Assert.Equal("image/png", response.Content.Headers.ContentType.MediaType);
                // The stored bytes must come back unchanged and labelled image/png.
                Assert.Equal(image, response.Content.ReadAsByteArrayAsync().Result);

                // An unknown id gets an empty answer.
                response = browser.GetAsync(Part + "GetImage?id=999999").Result;
                Assert.True(response.IsSuccessStatusCode);
                Assert.Empty(response.Content.ReadAsByteArrayAsync().Result);
            }
        }
    }
}
