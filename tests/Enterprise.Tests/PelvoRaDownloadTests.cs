using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa download board (issue 16): NewStudy/DownloadBoard on the 자료실* pages (20 list, 21 write, 22 edit, 23 reviews/votes).</summary>
    public class PelvoRaDownloadTests
    {
        const string List = "/DesktopDefault.aspx?pageid=20";

        /// <summary>A browser that keeps cookies, shows redirects, and posts the form of the last page it got.</summary>
        sealed class Client
        {
            readonly HttpClient http = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer(), AllowAutoRedirect = false });
            public HttpResponseMessage Response;
            public string Location, Body;
            public byte[] Bytes;

            public string Get(string path)
            {
                Response = http.GetAsync(Web.PelvoRa + path.TrimStart('/')).Result;
                return Read();
            }

            string Read()
            {
                Location = Response.Headers.Location?.OriginalString;
                Bytes = Response.Content.ReadAsByteArrayAsync().Result;
                return Body = Encoding.UTF8.GetString(Bytes);
            }

            /// <summary>The name of the form field whose name ends with <paramref name="id"/>.</summary>
            public string Name(string id) => Regex.Match(Body, "name=\"([^\"]*\\$" + id + ")\"").Groups[1].Value;

            /// <summary>Posts the page's form with its fields as a browser fills them, changed by <paramref name="set"/>.</summary>
            public string Post(Dictionary<string, string> set, string file = null, byte[] content = null)
            {
                var form = new Dictionary<string, string>();
                foreach (Match input in Regex.Matches(Body, "<input[^>]*>"))
                {
                    string tag = input.Value, name = Regex.Match(tag, "name=\"([^\"]*)\"").Groups[1].Value;
                    string type = Regex.Match(tag, "type=\"([^\"]*)\"").Groups[1].Value;
                    if (name == "" || type == "submit" || type == "file" || (type == "radio" && !tag.Contains("checked"))) continue;
                    form[name] = WebUtility.HtmlDecode(Regex.Match(tag, "value=\"([^\"]*)\"").Groups[1].Value);
                }
                foreach (Match area in Regex.Matches(Body, "<textarea[^>]*name=\"([^\"]*)\"[^>]*>\r?\n?(.*?)</textarea>", RegexOptions.Singleline))
                    form[area.Groups[1].Value] = WebUtility.HtmlDecode(area.Groups[2].Value);
                foreach (Match select in Regex.Matches(Body, "<select name=\"([^\"]*)\".*?</select>", RegexOptions.Singleline))
                    form[select.Groups[1].Value] = WebUtility.HtmlDecode(Regex.Match(select.Value, "<option selected=\"selected\" value=\"([^\"]*)\"|<option value=\"([^\"]*)\"")
                        .Groups.Cast<Group>().Skip(1).First(g => g.Success).Value);
                foreach (var pair in set) form[pair.Key] = pair.Value;
                var multipart = new MultipartFormDataContent();
                foreach (var pair in form) multipart.Add(new StringContent(pair.Value), pair.Key);
                if (file != null) multipart.Add(new ByteArrayContent(content), Name("filUpload"), file);
                string action = WebUtility.HtmlDecode(Regex.Match(Body, "<form[^>]*action=\"([^\"]*)\"").Groups[1].Value);
                Response = http.PostAsync(Web.PelvoRa + action.TrimStart('/'), multipart).Result;
                return Read();
            }

            public Client SignIn(string id)
            {
                Get("/DesktopDefault.aspx?pageid=2");
                Post(new Dictionary<string, string> { [Name("txtLoginID")] = id, [Name("txtLoginPassword")] = id, [Name("btnLogin")] = "로그인" });
                Assert.Equal(HttpStatusCode.Found, Response.StatusCode);
                return this;
            }

            /// <summary>Uploads a file from the write page (category = its place in the list) and returns the upload's ID.</summary>
            public int Upload(string subject, string description = "설명", string category = "0", string file = "a.txt", byte[] content = null)
            {
                Get("/DesktopDefault.aspx?pageid=21");
                Post(new Dictionary<string, string> { [Name("txtSubject")] = subject, [Name("txtDescription")] = description, [Name("ddlistCategory")] = category,
                    [Name("rdobtnLanguage")] = "VB.NET", [Name("selTarget")] = "고급자", [Name("btnOk")] = "올리기" }, file, content ?? new byte[] { 1, 2, 3 });
                Assert.Equal(List, Location);
                return int.Parse(Regex.Match(Get(List), ">(\\d+)</span>. <b>" + Regex.Escape(subject) + "</b>").Groups[1].Value);
            }

            /// <summary>Presses 지우기 on upload <paramref name="id"/> of the list page shown (a postback of its lnkbtnDelete).</summary>
            public void Delete(int id) => Post(new Dictionary<string, string> { ["__EVENTTARGET"] =
                Regex.Match(Body.Substring(Body.IndexOf(">" + id + "</span>. <b>")), "__doPostBack\\(&#39;([^&]*lnkbtnDelete)&#39;").Groups[1].Value });

            /// <summary>The IDs of the uploads the list page shows, in order.</summary>
            public int[] Ids() => Regex.Matches(Body, ">(\\d+)</span>. <b>").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToArray();

            public string Item(int id)
            {
                int start = Body.IndexOf(">" + id + "</span>. <b>");
                return start < 0 ? null : Body.Substring(start, Body.IndexOf("</table>", start) - start);
            }
        }

        static string Tag() => Guid.NewGuid().ToString("N").Substring(0, 8);

        static string Alert(string body) => Regex.Match(body, "alert\\('([^']*)'\\)").Groups[1].Value;

        [Fact]
        public void List_FiltersByCategoryAndWordWithPaging()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            int[] ids = Enumerable.Range(1, 6).Select(i => member.Upload("w" + tag + " " + i, category: "3")).ToArray();

            var guest = new Client();
            guest.Get(List);
            Func<string, string, string> search = (category, word) => guest.Post(new Dictionary<string, string> { [guest.Name("drpdnlstCategory")] = category,
                [guest.Name("txtSearchWord")] = word, [guest.Name("drpdnlstSort")] = "dnSubject", [guest.Name("btnSearch")] = "찾기" });
            search("3", "w" + tag);
            Assert.Equal(ids.Take(5), guest.Ids());
            Assert.Contains(">6</span>개", guest.Body);
            guest.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = Regex.Match(guest.Body, "__doPostBack\\(&#39;([^&]*)&#39;,&#39;&#39;\\)\">2<").Groups[1].Value });
            Assert.Equal(ids.Skip(5), guest.Ids());
            guest.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = guest.Name("drpdnlstPagePerCount"), [guest.Name("drpdnlstPagePerCount")] = "10" });
            Assert.Equal(ids, guest.Ids());
            search("2", "w" + tag);
            Assert.Empty(guest.Ids());
            Assert.Contains(">0</span>개", guest.Body);
            // The seeded ADO.NET uploads (category 2), and every category again (전체 = -1).
            search("2", "");
            Assert.Contains(3, guest.Ids());
            Assert.DoesNotContain(ids[0], guest.Ids());
            search("-1", "w" + tag);
            Assert.Equal(ids.Take(5), guest.Ids());

            member.Get(List);
            foreach (int id in ids.Reverse()) member.Delete(id);
            Assert.Empty(member.Ids().Intersect(ids));
        }

        [Fact]
        public void Upload_ShowsTheFileWithItsDescriptionAndDownloadCounts()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            int id = member.Upload("u" + tag, "첫 줄\n<b>둘째</b>", "2", "src " + tag + ".cs", Encoding.UTF8.GetBytes("class A {}"));
            var guest = new Client();
            guest.Get(List);
            string item = guest.Item(id);
            Assert.Contains("<b>u" + tag + "</b>", item);
            Assert.Contains("첫 줄<br><b>둘째</b>", item);
            Assert.Contains("회원 |", item);
            Assert.Contains("VB.NET | 고급자 | <img src='/NewStudy/images/Rate0.gif'", item);
            Assert.Contains("내려받기 0", item);

            string link = WebUtility.HtmlDecode(Regex.Match(item, "href=\"(NewStudy/DownloadBoard/GetDownloadFile.ashx[^\"]*)\"").Groups[1].Value);
            for (int i = 0; i < 2; i++) guest.Get(link);
            Assert.Equal("class A {}", Encoding.UTF8.GetString(guest.Bytes));
            Assert.Equal("attachment", guest.Response.Content.Headers.ContentDisposition.DispositionType);
            guest.Get(List);
            Assert.Contains("내려받기 2", guest.Item(id));
            member.Get(List);
            member.Delete(id);

            // The write page checks its fields (no subject).
            member.Get("/DesktopDefault.aspx?pageid=21");
            member.Post(new Dictionary<string, string> { [member.Name("txtDescription")] = "x", [member.Name("btnOk")] = "올리기" }, "b.txt", new byte[] { 1 });
            Assert.Equal("페이지 정보를 정확히 기록하셔야 합니다.", Alert(member.Body));
        }

        [Fact]
        public void EditAndDelete_OnlyByTheWriter()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            int id = member.Upload("e" + tag, "고치기 전", "1", "old.txt");
            // The edit link keeps its ID after a postback of the list too.
            member.Post(new Dictionary<string, string> { [member.Name("btnSearch")] = "찾기" });
            string edit = WebUtility.HtmlDecode(Regex.Match(member.Item(id), "href=\"([^\"]*pageid=22[^\"]*)\"").Groups[1].Value);
            Assert.Equal("/DesktopDefault.aspx?pageid=22&id=" + id, edit);

            member.Get(edit);
            Assert.Contains("<option selected=\"selected\" value=\"1\">Windows Forms</option>", member.Body);
            Assert.Contains("value=\"e" + tag + "\"", member.Body);
            member.Post(new Dictionary<string, string> { [member.Name("txtSubject")] = "f" + tag, [member.Name("ddlistCategory")] = "3", [member.Name("btnOk")] = "고치기" },
                "new.txt", Encoding.UTF8.GetBytes("new"));
            Assert.Equal(List, member.Location);
            member.Get(List);
            Assert.Contains("<b>f" + tag + "</b>", member.Item(id));
            Assert.Contains("file=new.txt", member.Item(id));
            member.Get(edit);
            Assert.Contains("<option selected=\"selected\" value=\"3\">", member.Body);

            var admin = new Client().SignIn("admin");
            admin.Get(edit);
            admin.Post(new Dictionary<string, string> { [admin.Name("btnOk")] = "고치기" });
            Assert.Equal("수정 권한이 없습니다.", Alert(admin.Body));
            admin.Get(List);
            Assert.DoesNotContain("_BelvoTro_DownloadDeleteConfirm", admin.Item(id));
            admin.Delete(id);
            Assert.Equal("삭제 권한이 없습니다.", Alert(admin.Body));

            member.Get(List);
            member.Delete(id);
            Assert.Null(member.Item(id));
            // An upload with reviews stays (seeded upload 1 has one).
            admin.Get(List);
            admin.Post(new Dictionary<string, string> { [admin.Name("txtSearchWord")] = "DataGrid 페이지 나누기", [admin.Name("btnSearch")] = "찾기" });
            admin.Delete(1);
            Assert.Equal("딸린 데이터가있어서 지울수 없습니다.", Alert(admin.Body));
        }

        [Fact]
        public void ReviewAndVote_ChangeTheCounts()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            int id = member.Upload("r" + tag);
            string page = "/DesktopDefault.aspx?pageid=23&id=" + id + "&page=0";
            member.Get(page);
            Assert.Contains("<b>r" + tag + "</b>에 의견 쓰기", member.Body);
            member.Post(new Dictionary<string, string> { [member.Name("txtComment")] = "<좋아요> " + tag, [member.Name("btnWrite")] = "의견 쓰기" });
            Assert.Equal(List + "&page=0", member.Location);
            foreach (string rating in new[] { "5", "2" })
            {
                member.Get(page);
                member.Post(new Dictionary<string, string> { [member.Name("RadioButtonList1")] = rating, [member.Name("btnVote")] = "평가" });
                Assert.Equal(List + "&page=0", member.Location);
            }
            Assert.Contains("&lt;좋아요&gt; " + tag, member.Get(page));
            member.Get(List);
            string item = member.Item(id);
            Assert.Contains("Rate4.gif", item);         // (5 + 2) / 2 rounded
            Assert.Contains("투표 2 | 의견 1", item);
        }

        [Fact]
        public void Fragment_ListsTheNewestSubjects_AndCategoriesStayCached()
        {
            var member = new Client().SignIn("member");
            // The write and edit pages leave out the root category without removing it from the cached list.
            for (int i = 0; i < 3; i++) member.Get("/DesktopDefault.aspx?pageid=22&id=2");
            member.Get("/DesktopDefault.aspx?pageid=21");
            string categories = Regex.Match(member.Body, "ddlistCategory\" id.*?</select>", RegexOptions.Singleline).Value;
            Assert.Equal(new[] { "ASP.NET", "Windows Forms", "ADO.NET", "웹 서비스" }, Regex.Matches(categories, ">([^<]+)</option>").Cast<Match>().Select(m => m.Groups[1].Value));
            member.Get(List);
            Assert.Contains("<option selected=\"selected\" value=\"-1\">전체</option>", member.Body);

            // The fragment is cached for 60 seconds: it shows the newest uploads once that has passed.
            for (int attempt = 0; ; attempt++)
            {
                string body = new Client().Get(List), pane = body.Substring(body.IndexOf("_RightPane"));
                string[] shown = Regex.Matches(pane, "<td>(.*?) - (.*?)</td>").Cast<Match>().Select(m => m.Groups[1].Value + "|" + m.Groups[2].Value).ToArray();
                string[] newest = Regex.Matches(body, ">\\d+</span>. <b>([^<]*)</b>(?:.|\\n)*?<td align=\"right\">(.*?) \\|").Cast<Match>()
                    .Select(m => m.Groups[1].Value + "|" + m.Groups[2].Value).Take(7).ToArray();
                if (attempt == 1 || newest.SequenceEqual(shown.Take(newest.Length)))
                {
                    Assert.Equal(Math.Min(7, int.Parse(Regex.Match(body, "lblSearchedCount\">(\\d+)").Groups[1].Value)), shown.Length);
                    Assert.Equal(newest, shown.Take(newest.Length));
                    break;
                }
                Thread.Sleep(61000);
            }
        }
    }
}
