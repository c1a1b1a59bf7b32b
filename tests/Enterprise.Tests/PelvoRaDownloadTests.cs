/*
 * Tests the download board end to end, driving its pages through a Client that fetches pages and
 * posts their forms. Upload fills in the write page's form with a file, then reads the new
 * upload's ID back from the list markup. Delete, Ids and Item only read the page the client last
 * loaded (client.Body), so each must follow a Get or Post that shows the list. Each test puts the
 * value of Tag() into its subjects so that a search by that word finds only its own rows, and
 * deletes what it uploaded before it ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static Enterprise.Tests.PelvoRa;

namespace Enterprise.Tests
{
    /// <summary>PelvoRa download board: NewStudy/DownloadBoard on the 자료실* pages (20 list, 21 write, 22 edit, 23 reviews/votes).</summary>
    public class PelvoRaDownloadTests
    {
        /// <summary>
        /// The list page; Upload and the edit and review pages redirect back to this address, and
        /// the tests compare Location against it.
        /// </summary>
        const string List = "/DesktopDefault.aspx?pageid=20";

        /// <summary>Uploads a file from the write page (category = its place in the list) and returns the upload's ID.</summary>
        static int Upload(Client writer, string subject, string description = "설명", string category = "0", string file = "a.txt", byte[] content = null)
        {
            // Loaded first so that the Post that follows has this page's form to submit.
            writer.Get("/DesktopDefault.aspx?pageid=21");
            writer.Post(new Dictionary<string, string> { ["txtSubject"] = subject, ["txtDescription"] = description, ["ddlistCategory"] = category,
                ["rdobtnLanguage"] = "VB.NET", ["selTarget"] = "고급자", ["btnOk"] = "올리기" },
                new Dictionary<string, (string, byte[])> { ["filUpload"] = (file, content ?? new byte[] { 1, 2, 3 }) });
            // A successful upload redirects to the list; if a field is refused, Location is not
            // the list and the test stops here.
            Assert.Equal(List, writer.Location);
            // Finds the "N</span>. <b>subject</b>" markup of the new row on the list's first page;
            // the subject is escaped because it goes into a pattern; if the row is not on that
            // page the group is empty and int.Parse throws.
            return int.Parse(Regex.Match(writer.Get(List), ">(\\d+)</span>. <b>" + Regex.Escape(subject) + "</b>").Groups[1].Value);
        }

        /// <summary>Presses 지우기 on upload <paramref name="id"/> of the list page shown (a postback of its lnkbtnDelete).</summary>
        static void Delete(Client client, int id) => client.PostBack(Regex.Match(client.Body.Substring(client.Body.IndexOf(">" + id + "</span>. <b>")), "__doPostBack\\(&#39;([^&]*lnkbtnDelete)&#39;").Groups[1].Value);

        /// <summary>The IDs of the uploads the list page shows, in order.</summary>
        static int[] Ids(Client client) => Regex.Matches(client.Body, ">(\\d+)</span>. <b>").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToArray();

        /// <summary>The markup of upload <paramref name="id"/> on the list page shown (null when it is not there).</summary>
        static string Item(Client client, int id)
        {
            // Upload rows start with ">id</span>. <b>", so looking for the ID together with that
            // markup keeps upload 1 from matching upload 12.
            int start = client.Body.IndexOf(">" + id + "</span>. <b>");
            // The item's markup runs from that point to the next "</table>", so a caller's
            // Contains checks see only this upload's row.
            return start < 0 ? null : client.Body.Substring(start, client.Body.IndexOf("</table>", start) - start);
        }

        /// <summary>
        /// Covers searching by category and word, paging, changing the page size, and coming back
        /// to a saved search from its address.
        /// </summary>
        [Fact]
        public void List_FiltersByCategoryAndWordWithPaging()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            // Six uploads in category 3 whose subjects differ only in the last digit, so sorting
            // by subject puts them in upload order.
            int[] ids = Enumerable.Range(1, 6).Select(i => Upload(member, "w" + tag + " " + i, category: "3")).ToArray();

            var guest = new Client();
            guest.Get(List);
            // Posts the list's search form; Name turns a control's short ID into the field name
            // the page posts.
            Func<string, string, string> search = (category, word) => guest.Post(new Dictionary<string, string> { [guest.Name("drpdnlstCategory")] = category,
                [guest.Name("txtSearchWord")] = word, [guest.Name("drpdnlstSort")] = "dnSubject", [guest.Name("btnSearch")] = "찾기" });
            search("3", "w" + tag);
            // The first page shows five rows while the count label reports all six; the sixth row
            // is on page 2.
            Assert.Equal(ids.Take(5), Ids(guest));
            Assert.Contains(">6</span>개", guest.Body);
            // Takes the postback target of the pager link whose text is "2" and posts it as
            // __EVENTTARGET, which is what clicking that link does.
            guest.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = Regex.Match(guest.Body, "__doPostBack\\(&#39;([^&]*)&#39;,&#39;&#39;\\)\">2<").Groups[1].Value });
            Assert.Equal(ids.Skip(5), Ids(guest));
            // The page-size dropdown posts back when it changes, so its own name is sent as the
            // event target along with the new value.
            guest.Post(new Dictionary<string, string> { ["__EVENTTARGET"] = guest.Name("drpdnlstPagePerCount"), [guest.Name("drpdnlstPagePerCount")] = "10" });
            Assert.Equal(ids, Ids(guest));
            // None of the six uploads is in category 2, so that search shows no rows and reports a
            // count of 0.
            search("2", "w" + tag);
            Assert.Empty(Ids(guest));
            Assert.Contains(">0</span>개", guest.Body);
            // The seeded ADO.NET uploads (category 2), and every category again (전체 = -1).
            search("2", "");
            Assert.Contains(3, Ids(guest));
            Assert.DoesNotContain(ids[0], Ids(guest));
            // The page size chosen (10) stays.
            search("-1", "w" + tag);
            Assert.Equal(ids, Ids(guest));
            // Coming back to the list with the search in its address (as an upload's links do) shows that search.
            guest.Get(List + "&ppr=1&category=4&sort=3&word=w" + tag);
            Assert.Equal(ids, Ids(guest));

            member.Get(List);
            // Each Delete looks for its link in the body left by the previous postback, so the
            // remaining uploads must still be shown on that page.
            foreach (int id in ids.Reverse()) Delete(member, id);
            Assert.Empty(Ids(member).Intersect(ids));
        }

        /// <summary>
        /// Checks how an upload is shown (encoded description, writer, language, level, rating,
        /// download count) and that downloading the file serves it and increases the count.
        /// </summary>
        [Fact]
        public void Upload_ShowsTheFileWithItsDescriptionAndDownloadCounts()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            // The description holds a line break and markup, and the file name holds a space, so
            // both encoding and the download link's query string are tested.
            int id = Upload(member, "u" + tag, "첫 줄\n<b>둘째</b>", "2", "src " + tag + ".cs", Encoding.UTF8.GetBytes("class A {}"));
            var guest = new Client();
            guest.Get(List);
            string item = Item(guest, id);
            Assert.Contains("<b>u" + tag + "</b>", item);
            // The line break is rendered as <br> and the markup as encoded text.
            Assert.Contains("첫 줄<br>&lt;b&gt;둘째&lt;/b&gt;", item);
            Assert.Contains("회원 |", item);
            // With no votes yet the rating image is Rate0.
            Assert.Contains("VB.NET | 고급자 | <img src='/NewStudy/images/Rate0.gif'", item);
            Assert.Contains("내려받기 0", item);

            // The href is HTML-decoded because its query separators are written as &amp; in the
            // markup.
            string link = WebUtility.HtmlDecode(Regex.Match(item, "href=\"(NewStudy/DownloadBoard/GetDownloadFile.ashx[^\"]*)\"").Groups[1].Value);
            // Two downloads, so the count on the list goes from 0 to 2.
            for (int i = 0; i < 2; i++) guest.Get(link);
            Assert.Equal("class A {}", Encoding.UTF8.GetString(guest.Bytes));
            Assert.Equal("attachment", guest.Response.Content.Headers.ContentDisposition.DispositionType);
            guest.Get(List);
            Assert.Contains("내려받기 2", Item(guest, id));
            member.Get(List);
            Delete(member, id);

            // The write page checks its fields (no subject).
            member.Get("/DesktopDefault.aspx?pageid=21");
            // Posts without a subject, so the page's field check should refuse it with an alert.
            member.Post(new Dictionary<string, string> { [member.Name("txtDescription")] = "x", [member.Name("btnOk")] = "올리기" },
                new Dictionary<string, (string, byte[])> { ["filUpload"] = ("b.txt", new byte[] { 1 }) });
            Assert.Equal("페이지 정보를 정확히 기록하셔야 합니다.", member.Alert);
        }

        /// <summary>
        /// Only the writer may edit or delete an upload, even an admin may not, and an upload with
        /// reviews cannot be deleted.
        /// </summary>
        [Fact]
        public void EditAndDelete_OnlyByTheWriter()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            int id = Upload(member, "e" + tag, "고치기 전", "1", "old.txt");
            // The edit link keeps its ID after a postback of the list too.
            member.Post(new Dictionary<string, string> { [member.Name("btnSearch")] = "찾기" });
            string edit = WebUtility.HtmlDecode(Regex.Match(Item(member, id), "href=\"([^\"]*pageid=22[^\"]*)\"").Groups[1].Value);
            Assert.Equal("/DesktopDefault.aspx?pageid=22&id=" + id, edit);

            member.Get(edit);
            // The edit page preselects category 1, the category the upload was made with.
            Assert.Contains("<option selected=\"selected\" value=\"1\">Windows Forms</option>", member.Body);
            Assert.Contains("value=\"e" + tag + "\"", member.Body);
            // Changes the subject, the category and the file together; the list then shows the new
            // subject and file name, and the edit page shows category 3.
            member.Post(new Dictionary<string, string> { [member.Name("txtSubject")] = "f" + tag, [member.Name("ddlistCategory")] = "3", [member.Name("btnOk")] = "고치기" },
                new Dictionary<string, (string, byte[])> { ["filUpload"] = ("new.txt", Encoding.UTF8.GetBytes("new")) });
            Assert.Equal(List, member.Location);
            member.Get(List);
            Assert.Contains("<b>f" + tag + "</b>", Item(member, id));
            Assert.Contains("file=new.txt", Item(member, id));
            member.Get(edit);
            Assert.Contains("<option selected=\"selected\" value=\"3\">", member.Body);

            // The admin is not the writer, so both the edit and the delete below are refused.
            var admin = new Client().SignIn("admin");
            admin.Get(edit);
            admin.Post(new Dictionary<string, string> { [admin.Name("btnOk")] = "고치기" });
            Assert.Equal("수정 권한이 없습니다.", admin.Alert);
            admin.Get(List);
            // The delete-confirm script is left out for someone who is not the writer, and the
            // postback sent anyway is refused on the server.
            Assert.DoesNotContain("_BelvoTro_DownloadDeleteConfirm", Item(admin, id));
            Delete(admin, id);
            Assert.Equal("삭제 권한이 없습니다.", admin.Alert);

            member.Get(List);
            Delete(member, id);
            Assert.Null(Item(member, id));
            // An upload with reviews stays (seeded upload 1 has one).
            admin.Get(List);
            // Searches for the seeded upload's subject so that its row, with the delete link, is
            // on the page shown.
            admin.Post(new Dictionary<string, string> { [admin.Name("txtSearchWord")] = "DataGrid 페이지 나누기", [admin.Name("btnSearch")] = "찾기" });
            Delete(admin, 1);
            Assert.Equal("딸린 데이터가있어서 지울수 없습니다.", admin.Alert);
        }

        /// <summary>
        /// One review and two votes on a new upload change its rating image and its vote and review
        /// counts on the list.
        /// </summary>
        [Fact]
        public void ReviewAndVote_ChangeTheCounts()
        {
            string tag = Tag();
            var member = new Client().SignIn("member");
            int id = Upload(member, "r" + tag);
            string page = "/DesktopDefault.aspx?pageid=23&id=" + id + "&page=0";
            member.Get(page);
            Assert.Contains("<b>r" + tag + "</b>에 의견 쓰기", member.Body);
            // The review holds markup, which is later shown encoded on the review page.
            member.Post(new Dictionary<string, string> { [member.Name("txtComment")] = "<좋아요> " + tag, [member.Name("btnWrite")] = "의견 쓰기" });
            Assert.Equal(List + "&page=0", member.Location);
            foreach (string rating in new[] { "5", "2" })
            {
                // Reloaded before each vote because the previous Post left the client on the list.
                member.Get(page);
                member.Post(new Dictionary<string, string> { [member.Name("RadioButtonList1")] = rating, [member.Name("btnVote")] = "평가" });
                Assert.Equal(List + "&page=0", member.Location);
            }
            Assert.Contains("&lt;좋아요&gt; " + tag, member.Get(page));
            member.Get(List);
            string item = Item(member, id);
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
            // The list's filter still offers 전체 (-1).
            Assert.Contains("<option selected=\"selected\" value=\"-1\">전체</option>", member.Body);

            // The fragment beside the list shows the seven newest uploads. Its copy is output-cached for 60 s (module 203's
            // CacheTime), so the page is read again until a copy made after the last upload or deletion shows.
            string body;
            string[] newest, shown;
            int count;
            // Keeps reading for at most 65 seconds, waiting 2 seconds between reads, so that the
            // 60-second cache can expire.
            for (DateTime until = DateTime.Now.AddSeconds(65); ; Thread.Sleep(2000))
            {
                body = new Client().Get(List);
                // "subject|text before ' |' in the right-aligned cell" for at most seven rows of
                // the list's first page; the code takes that page's order to be newest first.
                newest = Regex.Matches(body, ">\\d+</span>. <b>([^<]*)</b>(?:.|\\n)*?<td align=\"right\">(.*?) \\|").Cast<Match>()
                    .Select(m => m.Groups[1].Value + "|" + m.Groups[2].Value).Take(7).ToArray();
                // The fragment's entries, written as "subject - text", in the same "a|b" form so
                // that they compare with the list rows.
                shown = Regex.Matches(Pane(body, "RightPane"), "<td>(.*?) - (.*?)</td>").Cast<Match>()
                    .Select(m => m.Groups[1].Value + "|" + m.Groups[2].Value).ToArray();
                count = int.Parse(Regex.Match(body, "lblSearchedCount\">(\\d+)").Groups[1].Value);
                // The list shows five rows per page by default, so newest can be shorter than
                // shown; for example, with 12 uploads shown has 7 entries and only its first 5 are
                // compared.
                if (shown.Length == Math.Min(7, count) && shown.Take(newest.Length).SequenceEqual(newest) || DateTime.Now > until) break;
            }
            Assert.Contains("src=\"/NewStudy/images/DownloadTitle.gif\"", Pane(body, "RightPane"));
            // The asserts are repeated after the loop because the loop also ends on timeout, and a
            // stale copy must fail here.
            Assert.Equal(Math.Min(7, count), shown.Length);
            Assert.Equal(newest, shown.Take(newest.Length));
        }
    }
}
