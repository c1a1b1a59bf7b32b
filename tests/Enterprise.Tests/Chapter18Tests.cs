/*
 * Drives the chapter 18 sample pages over HTTP through the Web helper and checks the HTML they
 * return with regular expressions. Each test opens a page in a new client, then posts it back with
 * form fields or with a simulated click on a __doPostBack link. Click pulls such a link's target
 * out of the page, and Select builds the pattern for a grid row's select link. Grid cuts one table
 * out of the markup so the checks see only that grid. The insert, edit and delete tests change
 * stored rows and read them back through a second client in ChildrenOfParent2.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    public class Chapter18Tests
    {
        /// <summary>
        /// Every page URL in this class is built by appending a sample path to Part.
        /// </summary>
        const string Part = Web.Samples + "010_Chapter18/";

        /// <summary>Posts the page back as a click on the link whose postback target matches the pattern.</summary>
        static string Click(HttpClient browser, string url, string page, string targetPattern, IDictionary<string, string> fields = null)
        {
            // The pattern goes inside the capture group of the HTML-encoded __doPostBack('...')
            // call, with the quotes written as &#39;, so callers can add lookaheads that check the
            // text after the target. When nothing matches, Groups[1].Value is "", and the next
            // assert fails the test instead of posting back with no target.
            string target = Regex.Match(page, "__doPostBack\\(&#39;(" + targetPattern + ")&#39;").Groups[1].Value;
            Assert.NotEqual("", target);
            return Web.Click(browser, url, page, target, fields);
        }

        /// <summary>Clicks the Select link of the row of the given grid whose first data cell is id.</summary>
        static string Select(HttpClient browser, string url, string page, string grid, int id)
        {
            // A row's select target has the form grid$ctlNN$ctl00. The lookahead requires that the
            // link closes, shows the select text and is followed by the cell <td>id</td>. For id 2
            // this accepts a target such as DataGrid1$ctl03$ctl00 only in the row whose first data
            // cell is exactly 2, not 21.
            return Click(browser, url, page, grid + @"\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">선택</a></td><td>" + id + "</td>)");
        }

        static string Grid(string page, string id)
        {
            // Singleline lets . cross newlines, and the lazy .*? stops at the first </table> after
            // the opening tag. If no table has that id, the result is "", and the later Contains
            // checks then fail.
            return Regex.Match(page, "<table[^>]*id=\"" + id + "\".*?</table>", RegexOptions.Singleline).Value;
        }

        /// <summary>
        /// Each button posts the same form with its own value, and both must render the same parent
        /// rows in DataGrid1.
        /// </summary>
        [Theory]
        [InlineData("btnEx01", "SqlClient")]
        [InlineData("btnEx02", "OLE DB")]
        public void Ex01_BothProvidersShowTheParentTable(string button, string text)
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex01/Chap18_Ex01.aspx";
                string grid = Grid(Web.PostBack(browser, url, Web.Open(browser, url),
                    new Dictionary<string, string> { { button, text } }), "DataGrid1");
                Assert.Contains("<td>id</td><td>stringValue</td><td>dateTimeValue</td>", grid);
                // Newlines are removed because . without Singleline cannot cross them. The .*
                // between rows then also checks that parents 1, 2 and 3 appear in that order.
                Assert.Matches("<td>1</td><td>부모 1</td>.*<td>2</td><td>부모 2</td>.*<td>3</td><td>부모 3</td>", grid.Replace("\n", ""));
            }
        }

        /// <summary>
        /// The schema button must return the primary key and id's AutoIncrement, AllowDBNull and
        /// Unique flags. The other button must lack them before its &lt;hr&gt; and show the key
        /// only after it.
        /// </summary>
        [Fact]
        public void Ex02_ReadsTheSchemaOnlyWithAddWithKey()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex02/Chap18_Ex02.aspx";
                string form = Web.Open(browser, url);
                // Both buttons post the same initial form, so the second postback carries no state
                // from the first.
                string with = Web.PostBack(browser, url, form, new Dictionary<string, string> { { "btnWithSchema", "x" } });
                Assert.Contains("PrimaryKey = id<br>", with);
                Assert.Contains("ColumnName = id<br>DataType = System.Int32<br>MaxLength = -1<br>AutoIncrement = True<br>AutoIncrementStep = 1<br>AllowDBNull = False<br>Unique = True<br>", with);
                Assert.Contains("ColumnName = stringValue<br>DataType = System.String<br>MaxLength = 50<br>", with);

                string non = Web.PostBack(browser, url, form, new Dictionary<string, string> { { "btnNonSchema", "x" } });
                // The page is split at its first <hr>. If none is present, IndexOf returns -1,
                // Substring throws, and the test fails.
                string before = non.Substring(0, non.IndexOf("<hr>")), after = non.Substring(non.IndexOf("<hr>"));
                Assert.DoesNotContain("PrimaryKey", before);
                Assert.Contains("ColumnName = id<br>DataType = System.Int32<br>MaxLength = -1<br>AutoIncrement = False<br>AutoIncrementStep = 1<br>AllowDBNull = True<br>Unique = False<br>", before);
                Assert.Contains("PrimaryKey = id<br>", after);
                Assert.Contains("ColumnName = stringValue<br>DataType = System.String<br>MaxLength = 50<br>", after);
            }
        }

        /// <summary>
        /// Each data row gives the page, the parent id to select, two expected child texts, the
        /// child id to select in DataGrid2, and the parent text that child should show.
        /// </summary>
        [Theory]
        [InlineData("Ex03", 3, "자식 3-1", "자식 3-2", 3, "부모 2")]
        [InlineData("Ex04", 1, "Child 테스트 값 1", "Child 테스트 값 2", 5, "Parent 테스트 값 3")]
        public void Ex03Ex04_NavigateFromParentToChildrenAndBack(string ex, int parent, string child1, string child2, int child, string parentOfChild)
        {
            using (var browser = Web.Browser())
            {
                string url = Part + ex + "/Chap18_" + ex + ".aspx";
                // Selecting a parent row fills DataGrid3 with that parent's children.
                string page = Select(browser, url, Web.Open(browser, url), "DataGrid1", parent);
                string children = Grid(page, "DataGrid3");
                Assert.Contains(child1, children);
                Assert.Contains(child2, children);
                // The "<tr>" regex counts only row tags without attributes. Three such tags mean a
                // header plus the two children.
                Assert.Equal(3, Regex.Matches(children, "<tr>").Count);

                // Selecting a child in DataGrid2 puts its single parent in DataGrid3: one header
                // and one row, so the count is 2.
                string parentRow = Grid(Select(browser, url, page, "DataGrid2", child), "DataGrid3");
                Assert.Contains(parentOfChild, parentRow);
                Assert.Equal(2, Regex.Matches(parentRow, "<tr>").Count);
            }
        }

        /// <summary>The children of parent 2 as a new visitor of the page sees them (read from the database).</summary>
        static string ChildrenOfParent2(string url)
        {
            // The page is opened in a separate, new client, so the grid shows what a first visit
            // reads, not this test's postback state.
            using (var browser = Web.Browser())
                return Grid(Select(browser, url, Web.Open(browser, url), "DataGrid1", 2), "DataGrid2");
        }

        /// <summary>
        /// Each page runs the same sequence on a child of parent 2: insert, edit, update and
        /// delete, then insert and delete a value that contains "&lt;".
        /// </summary>
        [Theory]
        [InlineData("Ex05")]
        [InlineData("Ex07")]
        [InlineData("Ex08")]
        public void Ex05Ex07Ex08_InsertEditUpdateAndDeleteAChildRow(string ex)
        {
            string url = Part + ex + "/Chap18_" + ex + ".aspx";
            // The first 8 hex digits of a new Guid make the text unique per run, so rows left by
            // other runs cannot satisfy the checks. changed starts with text and adds a suffix.
            string text = ex + " " + Guid.NewGuid().ToString("N").Substring(0, 8), changed = text + " 고침";
            using (var browser = Web.Browser())
            {
                string page = Select(browser, url, Web.Open(browser, url), "DataGrid1", 2);
                page = Web.PostBack(browser, url, page,
                    new Dictionary<string, string> { { "txtNewValue", text }, { "btnInsert", "추가" } });
                // In the new row the parentId cell holds 2 and the next cell holds the inserted
                // text.
                Assert.Matches("<td>2</td><td>" + text + "</td>", Grid(page, "DataGrid2"));
                // A fresh visitor must see the row as well, which shows it was stored and not only
                // kept in this page.
                Assert.Contains("<td>2</td><td>" + text + "</td>", ChildrenOfParent2(url));

                // Edit the new row: its id stays text, parentId and stringValue become text boxes.
                string row = @"DataGrid2\$ctl\d+(?=\$ctl00&#39;,&#39;&#39;\)"">편집</a></td><td><a[^>]*>삭제</a></td><td>\d+</td><td>2</td><td>" + text + "<)";
                // row captures only the DataGrid2$ctlNN prefix. Its lookahead ties the prefix to
                // the row that has edit and delete links, an id, parent 2 and text. Appending
                // $ctl00 targets that row's edit link.
                page = Click(browser, url, page, row + @"\$ctl00");
                // The edit box gets a generated name, so it is found by its current value and
                // captured. The update then sends the new value under that name. The regex expects
                // value to come before name in the tag.
                string box = Regex.Match(page, "<input[^>]*value=\"" + text + "\"[^>]*name=\"([^\"]+)\"").Groups[1].Value;
                Assert.NotEqual("", box);
                // In edit mode the id cell stays plain text, and the following cell becomes an
                // input.
                Assert.Matches(@"<td>\d+</td><td><input", Grid(page, "DataGrid2"));

                // Only the row being edited shows the save link, so the first match is that row.
                // fields overrides the box with changed.
                page = Click(browser, url, page, @"DataGrid2\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">저장)",
                    new Dictionary<string, string> { { box, changed } });
                Assert.Contains("<td>2</td><td>" + changed + "</td>", Grid(page, "DataGrid2"));
                Assert.Contains("<td>2</td><td>" + changed + "</td>", ChildrenOfParent2(url));
                // The check uses text followed by "</td>" because changed begins with text. The
                // old value must be gone, while the changed value must remain.
                Assert.DoesNotContain(text + "</td>", ChildrenOfParent2(url));

                // ctl01 is the row's second link, delete. The lookahead picks the row that holds
                // changed.
                page = Click(browser, url, page, @"DataGrid2\$ctl\d+\$ctl01(?=&#39;,&#39;&#39;\)"">삭제</a></td><td>\d+</td><td>2</td><td>" + changed + "<)");
                Assert.DoesNotContain(changed, Grid(page, "DataGrid2"));
                Assert.DoesNotContain(changed, ChildrenOfParent2(url));

                // Inserted after the deleted row, the new row gets an id past the grid's highest; it is deleted by that id.
                // A "<" in the value is shown as text.
                page = Web.PostBack(browser, url, page,
                    new Dictionary<string, string> { { "txtNewValue", text + " 1 < 2" }, { "btnInsert", "추가" } });
                // The posted "<" comes back HTML-encoded, so the row is found and then deleted by
                // its &lt; form.
                Assert.Contains("<td>2</td><td>" + text + " 1 &lt; 2</td>", Grid(page, "DataGrid2"));
                page = Click(browser, url, page, @"DataGrid2\$ctl\d+\$ctl01(?=&#39;,&#39;&#39;\)"">삭제</a></td><td>\d+</td><td>2</td><td>" + text + " 1 &lt; 2<)");
                // After the second delete, no row starting with this run's unique text remains
                // under parent 2.
                Assert.DoesNotContain(text, ChildrenOfParent2(url));
            }
        }

        /// <summary>
        /// Posts an insert without selecting a parent first, and expects that nothing is stored.
        /// </summary>
        [Theory]
        [InlineData("Ex05")]
        [InlineData("Ex07")]
        [InlineData("Ex08")]
        public void InsertWithoutASelectedParent_StoresNothing(string ex)
        {
            string text = ex + " " + Guid.NewGuid().ToString("N").Substring(0, 8);
            using (var browser = Web.Browser())
            {
                string url = Part + ex + "/Chap18_" + ex + ".aspx";
                // The form starts from what Web.Hidden reads off the opened page, with the text
                // box and the insert button added.
                var form = Web.Hidden(Web.Open(browser, url));
                form["txtNewValue"] = text;
                form["btnInsert"] = "추가";
                // The post only has to succeed; the returned page is not examined.
                HttpResponseMessage response = browser.PostAsync(url, new FormUrlEncodedContent(form)).Result;
                Assert.True(response.IsSuccessStatusCode);
            }
            // The Ex03 page lists the stored children, so it is used to confirm the text was never
            // saved.
            Assert.DoesNotContain(text, Web.Get(Part + "Ex03/Chap18_Ex03.aspx"));
        }
    }
}
