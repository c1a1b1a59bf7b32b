/*
 * Tests the chapter 20 samples over HTTP: a styled label, an image composer with its over-image
 * manager, and DataGrid pages for commands, paging, sorting, check boxes, item events, nested
 * grids and templates. Link finds a postback target from a row's text and a link's text, and
 * Web.Click posts it, sometimes with extra fields or an event argument. The image tests download
 * the composed GIFs and check pixel colours at fixed points derived from the click position and
 * overlay size. Ex02 seeds and edits its own book row through Chapter19Tests.Sql.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>012_Chapter20: styled label, image overlays and DataGrid commands, paging, sorting and templates,
    /// through HTTP with real postbacks.</summary>
    public class Chapter20Tests
    {
        const string Part = Web.Samples + "012_Chapter20/";

        /// <summary>The __doPostBack target of the link with that text in the row holding rowText.</summary>
        static string Link(string page, string rowText, string linkText)
        {
            // The tempered (?:(?!</tr>).)* keeps the match inside one row, so a link from a
            // neighbouring row cannot be taken. rowText is escaped, so markup such as
            // <span>1</span> matches literally. The first row containing it wins.
            string row = Regex.Match(page, "<tr[^>]*>(?:(?!</tr>).)*" + Regex.Escape(rowText) + "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value;
            // linkText is not escaped, so callers pass encoded text such as &lt;. The result is ""
            // when no such link exists.
            return Regex.Match(row, "__doPostBack\\(&#39;([^&]+)&#39;,&#39;&#39;\\)\">" + linkText + "<").Groups[1].Value;
        }

        /// <summary>The pager mode chosen in RadioButtonList1: "1" page numbers, "2" previous/next.</summary>
        static Dictionary<string, string> Mode(string mode) => new Dictionary<string, string> { { "RadioButtonList1", mode } };

        /// <summary>
        /// Takes the first cell of every row whose &lt;tr&gt; has no attributes and whose first two
        /// cells are numbers. The ids come back in page order.
        /// </summary>
        static List<string> Ids(string page) =>
            new List<string>(Regex.Matches(page, @"<tr>\s*<td>(\d+)</td><td>\d+</td>").Cast<Match>().Select(m => m.Groups[1].Value));

        [Fact]
        public void WebForm1_CentersTheLabel()
        {
            Assert.Contains("vertical-align:middle;text-align:center;\">가운데 정렬</span>", Web.Get(Part + "WebForm1.aspx"));
        }

        // --- WebForm2 / OverImageManager ---

        static readonly Dictionary<string, string> Overlay = new Dictionary<string, string>
        {
            { "rdobtnlstStringPlace", "2" }, { "txtAppendString", "% 할인" }, { "drpdnlstStringFonts", "NanumGothic" },
            { "drpdnlstStringFontSize", "20" }, { "txtSelectedColor", "Blue" }, { "drpdnlstOverAlpha", "50" },
            { "txtOverRotate", "0" }, { "txtOverPercent", "100" }, { "hiddenOverImage", "Over1.gif" },
        };

        /// <summary>
        /// Copies Overlay so the shared defaults are never changed, then applies the name/value
        /// pairs in fields, overriding defaults. For example, "txtOverRotate", "15" sends every
        /// default with rotation 15. An odd number of arguments makes fields[i + 1] throw.
        /// </summary>
        static string Post(HttpClient browser, string page, params string[] fields)
        {
            var form = new Dictionary<string, string>(Overlay);
            for (int i = 0; i < fields.Length; i += 2)
                form[fields[i]] = fields[i + 1];
            return Web.PostBack(browser, Part + "WebForm2.aspx", page, form);
        }

        /// <summary>The composed image n (0: base, 1, 2: the smaller samples) the page shows.</summary>
        static Bitmap Composed(HttpClient browser, string page, int n)
        {
            // The file name holds a number and ends in _n.gif. The first such src is taken, and ""
            // fails the next assert.
            string name = Regex.Match(page, "src=\"(CompositionImage\\d+_" + n + "\\.gif)\"").Groups[1].Value;
            Assert.NotEqual("", name);
            // The image is downloaded with the same client, so it is the file this session's page
            // produced.
            return new Bitmap(new MemoryStream(browser.GetByteArrayAsync(Part + name).Result));
        }

        /// <summary>
        /// Pixels with red and green above 200 and blue below 180 count as the over image's yellow.
        /// The checks rely only on these thresholds.
        /// </summary>
        static bool Yellow(Color c) => c.R > 200 && c.G > 200 && c.B < 180;

        [Fact]
        public void WebForm2_DrawsTheTextOverTheBaseImages_WithColourAlphaRotationAndScale()
        {
            using (HttpClient browser = Web.Browser())
            {
                string page = Web.Open(browser, Part + "WebForm2.aspx");
                Assert.Contains("<option value=\"NanumGothic\">NanumGothic</option>", page);
                // The submit button stays disabled until a position on the base image has been
                // chosen.
                Assert.Matches("name=\"btnSubmit\"[^>]*disabled", page);

                // A click on the base image places the over image there: 80x40, half transparent, blue text on it.
                page = Post(browser, page, "ImageButton1.x", "50", "ImageButton1.y", "60");
                // After the click the submit button is enabled.
                Assert.DoesNotMatch("name=\"btnSubmit\"[^>]*disabled", page);
                using (Bitmap image = Composed(browser, page, 0))
                {
                    Assert.Equal(240, image.Width);
                    // The click puts the 80x40 over image at (50,60), so it spans x 50 to 129 and
                    // y 60 to 99. (127,97) lies inside near its far corner, and (132,97) lies just
                    // past its right edge. Blue above 90 there fits the half-transparent blend
                    // with the base.
                    Color over = image.GetPixel(127, 97);
                    Assert.True(Yellow(over) && over.B > 90, over.ToString());
                    Assert.False(Yellow(image.GetPixel(132, 97)));
                    // Scans that same 80x40 rectangle for a strongly blue pixel, the text colour,
                    // and stops at the first one found.
                    bool blue = false;
                    for (int x = 50; x < 130 && !blue; x++)
                        for (int y = 60; y < 100 && !blue; y++)
                        {
                            Color c = image.GetPixel(x, y);
                            blue = c.B > 180 && c.R < 100;
                        }
                    Assert.True(blue);
                }
                // Sample 2 is the 60-pixel-wide version of the composition.
                using (Bitmap small = Composed(browser, page, 2))
                    Assert.Equal(60, small.Width);

                // Rotated by 15 degrees about the corner, at half size.
                page = Post(browser, page, "txtOverRotate", "15", "txtOverPercent", "50", "btnSubmit", "적용");
                using (Bitmap image = Composed(browser, page, 0))
                {
                    // At 50% the overlay is 40x20 and spans x 50 to 89, so (127,97) is outside it.
                    Assert.False(Yellow(image.GetPixel(127, 97)));
                    // Turning (50,60) by 15 degrees about (0,0) lands near (32.8,70.9), so (34,73)
                    // falls just inside the turned overlay.
                    Assert.True(Yellow(image.GetPixel(34, 73)));
                }
            }
        }

        [Fact]
        public void WebForm2_ARotationThatIsNoNumber_IsFlaggedAndDrawnUnrotated()
        {
            using (HttpClient browser = Web.Browser())
            {
                string page = Web.Open(browser, Part + "WebForm2.aspx");
                page = Post(browser, page, "ImageButton1.x", "50", "ImageButton1.y", "60");
                page = Post(browser, page, "txtOverRotate", "abc", "btnSubmit", "적용");
                // The range message is shown, and the image is still drawn, so the unrotated over
                // image still covers (127,97).
                Assert.Contains("회전 각도는 -360에서 360 사이입니다.</span>", page);
                using (Bitmap image = Composed(browser, page, 0))
                    Assert.True(Yellow(image.GetPixel(127, 97)));
            }
        }

        /// <summary>
        /// Builds a multipart post from the hidden fields of a freshly opened manager page, the
        /// file under fileOverImage with the given name, and the upload button's value. The server
        /// therefore sees an upload button postback. The reply is read as UTF-8 text.
        /// </summary>
        static string Upload(HttpClient browser, string name, byte[] content)
        {
            string url = Part + "OverImageManager.aspx";
            var form = new MultipartFormDataContent();
            foreach (var field in Web.Hidden(Web.Open(browser, url)))
                form.Add(new StringContent(field.Value), field.Key);
            var file = new ByteArrayContent(content);
            file.Headers.ContentType = new MediaTypeHeaderValue("application/octet-stream");
            form.Add(file, "fileOverImage", name);
            form.Add(new StringContent("업로드"), "btnImageUpload");
            return Encoding.UTF8.GetString(browser.PostAsync(url, form).Result.Content.ReadAsByteArrayAsync().Result);
        }

        [Fact]
        public void OverImageManager_UploadsAndLists_AndWebForm2TakesTheChosenImage()
        {
            // The stream outlives the bitmap, and ToArray yields the same GIF bytes for both
            // uploads.
            var green = new MemoryStream();
            using (var bitmap = new Bitmap(60, 30))
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                    g.Clear(Color.LimeGreen);
                bitmap.Save(green, System.Drawing.Imaging.ImageFormat.Gif);
            }
            using (HttpClient browser = Web.Browser())
            {
                // The file name is kept in lower case; names other than .jpg/.gif are not saved.
                string list = Upload(browser, "Chapter20Tests.GIF", green.ToArray());
                // The listing uses single-quoted value attributes. It shows the stored lower-case
                // name and still lists the stock Over1.gif.
                Assert.Contains("value='chapter20tests.gif'", list);
                Assert.Contains("<img src=\"Image/Sale/chapter20tests.gif\"", list);
                Assert.Contains("value='Over1.gif'", list);
                // The .txt upload is posted but must not appear in the listing.
                Assert.DoesNotContain("chapter20tests.txt", Upload(browser, "Chapter20Tests.txt", green.ToArray()));

                string page = Web.Open(browser, Part + "WebForm2.aspx");
                page = Post(browser, page, "ImageButton1.x", "50", "ImageButton1.y", "60");
                // Simulates the change-image link, with hiddenOverImage naming the uploaded file.
                // The page must then reference that file.
                page = Post(browser, page, "__EVENTTARGET", "lnkbtnChangeOverImage", "__EVENTARGUMENT", "", "hiddenOverImage", "chapter20tests.gif");
                Assert.Contains("src=\"./Image/Sale/chapter20tests.gif\"", page);
                using (Bitmap image = Composed(browser, page, 0))
                {
                    // The 60x30 green image placed at (50,60) ends at x 110 and y 90. So (52,62)
                    // is green, and (127,97), which was yellow before, is now outside the overlay.
                    Color c = image.GetPixel(52, 62);
                    Assert.True(c.G > 150 && c.R < 200 && c.B < 200, c.ToString());
                    Assert.False(Yellow(image.GetPixel(127, 97)));
                }
            }
        }

        // --- DataGrid pages ---

        [Fact]
        public void Ex02_EditUpdateCancelSelectUserDefineAndDelete()
        {
            // The row with id 90 is deleted first, so the insert always starts from a known state.
            Chapter19Tests.Sql("delete from tbDataPresentation2 where id = 90");
            Chapter19Tests.Sql("insert into tbDataPresentation2 (id, title, author, price, page, publishDate, description) " +
                "values (90, '시험용 책', '시험', 1000, 10, '2002-05-20', '설명')");
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex02/Chap20_Ex02.aspx";
                string page = Web.Open(browser, url);
                string edit = Link(page, "시험용 책", "편집");
                // An edit target has the form DataGrid1$ctlNN$ctl00. item keeps the
                // DataGrid1$ctlNN$ prefix that every control in that row shares, and field names
                // and sub-targets are built from it.
                string item = Regex.Match(edit, @"^DataGrid1\$ctl\d+\$").Value;
                page = Web.Click(browser, url, page, edit);
                // Each command writes a message with the item index and the button label before
                // the page markup.
                Assert.Matches("^\\d+번째 항목의 '편집' 버튼 선택!<br>", page);
                Assert.Contains("value=\"시험\" name=\"" + item + "txtAuthor\"", page);

                // Another day in the calendar, then Update with new values.
                var fields = new Dictionary<string, string>
                {
                    { item + "ctl04", "고친 책" }, { item + "txtAuthor", "고친이" }, { item + "txtPrice", "2500" },
                    { item + "txtPage", "20" }, { item + "txtDescription", "새 설명" },
                };
                // The typed fields are posted with the calendar click as well, so they survive
                // that postback. The update later expects the date to change from 2002-05-20 to
                // 2002-05-21.
                page = Web.Click(browser, url, page, item + "calPublishDate", fields, "871");
                // In the edit row ctl00 is the update link, and at the cancel step ctl01 is the
                // cancel link.
                page = Web.Click(browser, url, page, item + "ctl00", fields);
                Assert.Matches("^\\d+번째 항목의 '저장' 버튼 선택!<br>", page);
                // After the update, the row is back in read mode, with author, price, pages, date
                // and description combined in one cell.
                Assert.Contains("<td>고친 책</td><td>고친이, 2500원, 20쪽, 2002-05-21<br>새 설명</td>", page);
                Assert.DoesNotContain("txtAuthor", page);

                page = Web.Click(browser, url, page, Link(page, "고친 책", "선택"));
                Assert.Matches("^\\d+번째 항목의 '선택' 버튼 선택!<br>", page);
                // Newlines become spaces because the tempered . cannot cross them. The selected
                // row must carry the CadetBlue style.
                Assert.Matches("<tr style=\"background-color:CadetBlue;\">(?:(?!</tr>).)*고친 책", page.Replace("\n", " "));

                // A custom command link still reports its name through the same message.
                page = Web.Click(browser, url, page, Link(page, "고친 책", "Any"));
                Assert.Matches("^\\d+번째 항목의 'Any' 버튼 선택!<br>", page);

                page = Web.Click(browser, url, page, Link(page, "고친 책", "편집"));
                page = Web.Click(browser, url, page, item + "ctl01");
                Assert.Matches("^\\d+번째 항목의 '취소' 버튼 선택!<br>", page);
                Assert.DoesNotContain("txtAuthor", page);

                // Deleting removes only the test row, and the seeded books stay.
                page = Web.Click(browser, url, page, Link(page, "고친 책", "삭제"));
                Assert.Matches("^\\d+번째 항목의 '삭제' 버튼 선택!<br>", page);
                Assert.DoesNotContain("고친 책", page);
                Assert.Contains("<td>ASP.NET 입문</td>", page);
            }
        }

        /// <summary>
        /// The grid pages 10 rows at a time. The test expects three rows, 21 to 23, on page 3.
        /// </summary>
        [Fact]
        public void Ex03_PagesTenRows_NumericThenNextPrev()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex03/Chap20_Ex03.aspx";
                string page = Web.Open(browser, url);
                Assert.Equal(10, Ids(page).Count);
                // The current page number shows as <span>1</span>, so Link finds the pager row and
                // its link 3. Mode("1") keeps the numeric pager selected in the post.
                page = Web.Click(browser, url, page, Link(page, "<span>1</span>", "3"), Mode("1"));
                Assert.StartsWith("CommandName : Page<br>CommandArgument : 3", page);
                Assert.Equal(new[] { "21", "22", "23" }, Ids(page));

                // Clicking the second radio item with mode 2 switches to previous/next links. On
                // the last page the next marker is a plain span.
                page = Web.Click(browser, url, page, "RadioButtonList1_1", Mode("2"));
                Assert.Contains("<span>&gt;</span>", page);
                // Previous from page 3 leads to page 2, whose rows start at 11.
                page = Web.Click(browser, url, page, Link(page, "<span>&gt;</span>", "&lt;"), Mode("2"));
                Assert.StartsWith("CommandName : Page<br>CommandArgument : Prev", page);
                Assert.Equal("11", Ids(page)[0]);
                Assert.Equal(10, Ids(page).Count);
            }
        }

        [Fact]
        public void Ex04_PagesFiveRowsThroughTheProcedure()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex04/Chap20_Ex04.aspx";
                string page = Web.Open(browser, url);
                Assert.Equal(new[] { "1", "2", "3", "4", "5" }, Ids(page));
                // 23 rows at 5 per page need ceil(23/5) = 5 pages, so the numeric pager links up
                // to 5.
                Assert.Contains(">5</a></td>", page); // 23 rows: 5 pages
                page = Web.Click(browser, url, page, Link(page, "<span>1</span>", "5"), Mode("1"));
                Assert.Equal(new[] { "21", "22", "23" }, Ids(page));

                // Switching the pager mode keeps the current page, so rows 21 to 23 stay.
                page = Web.Click(browser, url, page, "RadioButtonList1_1", Mode("2"));
                Assert.Equal(new[] { "21", "22", "23" }, Ids(page));
                // Previous from page 5 gives rows 16 to 20.
                page = Web.Click(browser, url, page, Link(page, "<span>&gt;</span>", "&lt;"), Mode("2"));
                Assert.Equal(new[] { "16", "17", "18", "19", "20" }, Ids(page));
            }
        }

        [Fact]
        public void Ex05_SortTogglesOnTheSameColumn_AndStartsAscendingOnAnother()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex05/Chap20_Ex05.aspx";
                string page = Web.Open(browser, url);
                // The header row is the one that contains the id heading, and its price and title
                // links are the sort targets.
                string price = Link(page, ">id<", "price"), title = Link(page, ">id<", "title");
                // Lists the first cell of each row in order, as a comma-separated string.
                string Order(string p) => string.Join(",", Regex.Matches(p, @"<tr>\s*<td>(\d+)</td>").Cast<Match>().Select(m => m.Groups[1].Value));

                page = Web.Click(browser, url, page, price);
                Assert.Contains("SortField=\"price\" priceDirection=\"asc\"", page);
                Assert.Equal("5,3,1,2,4", Order(page));
                // A second click on price reverses the order: 5,3,1,2,4 becomes 4,2,1,3,5.
                page = Web.Click(browser, url, page, price);
                Assert.Equal("4,2,1,3,5", Order(page));
                // A different column starts ascending again, with its own direction attribute.
                page = Web.Click(browser, url, page, title);
                Assert.Contains("titleDirection=\"asc\"", page);
                Assert.Equal("2,1,3,4,5", Order(page));
            }
        }

        [Fact]
        public void Ex06_WritesTheCheckedRows_OrOnlyTheHeading()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex06/Chap20_Ex06.aspx";
                string page = Web.Open(browser, url);
                // The button's name holds a generated ctl number, so it is read from the page.
                string button = Regex.Match(page, "name=\"(DataGrid1\\$ctl\\d+\\$btnCheckSelected)\"").Groups[1].Value;
                // The check boxes named $ctl01 and $ctl03 belong to the rows with IDs 1 and 3, as
                // the expected output shows.
                string result = Web.PostBack(browser, url, page, new Dictionary<string, string>
                    { { "DataGrid1$ctl01$chkboxSelect", "on" }, { "DataGrid1$ctl03$chkboxSelect", "on" }, { button, "선택 행 보기" } });
                Assert.StartsWith("<h3>선택된 행 정보</h3><b>ID:</b>1<br><b>제목:</b>ASP.NET 입문<br>김철수<br>" +
                    "<b>ID:</b>3<br><b>제목:</b>C# 프로그래밍<br>박민수<br><html>", result);
                // With no box checked, only the heading is written before the page.
                result = Web.PostBack(browser, url, page, new Dictionary<string, string> { { button, "선택 행 보기" } });
                Assert.StartsWith("<h3>선택된 행 정보</h3><html>", result);
            }
        }

        [Fact]
        public void Ex10_ItemEventsOnBind_PostBackAndRebind()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex10/Chap20_Ex10.aspx";
                string page = Web.Open(browser, url);
                // The first load binds five rows. In ItemCreated the record is already set but the
                // cell is still empty, and in ItemDataBound the cell holds the title.
                Assert.StartsWith("1번째 ItemCreated - ((DbDataRecord)DataItem)[\"id\"] : 1<br>1번째 ItemCreated - Cells[1] : (Empty)<br>" +
                    "1번째 ItemDataBound - ((DbDataRecord)DataItem)[\"id\"] : 1<br>1번째 ItemDataBound - Cells[1] : ASP.NET 입문<br>", page);
                Assert.Contains("<br>ItemDataBound 5번 발생!<br>ItemCreated 5번 발생!<br><html>", page);

                // Rebuilt from view state: created again, without data.
                page = Web.PostBack(browser, url, page, new Dictionary<string, string> { { "Button1", "PostBack" } });
                // A postback without binding recreates the items without data. DataItem is null,
                // and no ItemDataBound count is written.
                Assert.StartsWith("1번째 ItemCreated - ((DbDataRecord)DataItem) : null<br>", page);
                Assert.Contains("<br><br>ItemCreated 5번 발생!<br><html>", page);

                // Binding again creates five more items after the five rebuilt ones. Numbering
                // continues at 6, and ItemCreated reaches 10.
                page = Web.PostBack(browser, url, page, new Dictionary<string, string> { { "Button2", "DataBind" } });
                Assert.Contains("6번째 ItemCreated - ((DbDataRecord)DataItem)[\"id\"] : 1<br>", page);
                Assert.Contains("<br>ItemDataBound 5번 발생!<br>ItemCreated 10번 발생!<br><html>", page);
            }
        }

        [Fact]
        public void Ex11_NestedGrids_SelectingAChildRowNamesBothKeys()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex11/Chap19_Ex11.aspx";
                string page = Web.Open(browser, url);
                Assert.Contains("<td>8</td><td>3</td><td>2002년04월08일</td>", page);
                // The link is looked for in the row whose child id is 8 and whose parent id is 3.
                string select = Link(page, "<td>8</td><td>3</td>", "선택");
                // The child grid's target is nested under the parent row's prefix, and the message
                // then names both keys and the child's index.
                Assert.StartsWith("datgrdParent$ctl03$datgrdChild$", select);
                page = Web.Click(browser, url, page, select);
                Assert.StartsWith("선택정보 : datgrdParent의 ID=3, datgrdChild의 인덱스=1, datgrdChild의 ID=8<br>", page);
            }
        }

        [Fact]
        public void Ex12_SwapsTheColumnTemplates()
        {
            using (HttpClient browser = Web.Browser())
            {
                string url = Part + "Ex12/Chap19_Ex12.aspx";
                string page = Web.Open(browser, url);
                // The default layout shows one 80-wide cell per column.
                Assert.Matches("<td width=\"80\">김철수</td>\\s*<td width=\"80\">25000</td>\\s*<td width=\"80\">520</td>\\s*<td width=\"80\">2002-03-15</td>", page);

                page = Web.PostBack(browser, url, page, new Dictionary<string, string>
                    { { "RadioButtonList1", "2" }, { "DropDownList1", "4" }, { "Button1", "적용" } });
                // Choice 2 stacks the headings and the values vertically.
                Assert.Contains("<table><tr><td>저자</td></tr><tr><td>가격</td></tr>", page);
                Assert.Matches("<tr><td>김철수</td></tr>\\s*<tr><td>25000</td></tr>", page);

                page = Web.PostBack(browser, url, page, new Dictionary<string, string>
                    { { "RadioButtonList1", "3" }, { "DropDownList1", "2" }, { "Button1", "적용" } });
                // Choice 3 joins author and price with " | ", and the price appears with four
                // decimals.
                Assert.Contains("<td>제목</td><td>저자 | 가격</td>", page);
                Assert.Contains("<td>ASP.NET 입문</td><td>김철수 | 25000.0000</td>", page);
            }
        }
    }
}
