/*
 * Tests the chapter 19 data-binding samples by reading the HTML that pages return after a GET or
 * after postbacks that carry form values. Sql runs one statement against the local database named
 * in AspDotNetBook. Chapter20Tests also uses it to seed rows. The Ex04 tests save selections that
 * later visits read back, so those tests change state shared with other visitors of the page.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>011_Chapter19: data binding to list controls, through HTTP with real postbacks.</summary>
    public class Chapter19Tests
    {
        const string Part = Web.Samples + "011_Chapter19/";
        /// <summary>
        /// Marked internal so other test classes in the assembly can use it together with Sql.
        /// </summary>
        internal const string AspDotNetBook = "Server=localhost;Database=AspDotNetBook;User ID=sa;Password=;";

        /// <summary>
        /// Opens a new connection for each call and disposes it when the block ends. The
        /// affected-row count is discarded, so this suits inserts and deletes. Any SQL error throws
        /// and fails the calling test.
        /// </summary>
        internal static void Sql(string sql)
        {
            using (var cn = new SqlConnection(AspDotNetBook))
            {
                cn.Open();
                new SqlCommand(sql, cn).ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Label1 is empty before any binding. Button1 binds the expressions, and Button2 posts
        /// back without rebinding. After Button2 the text box shows the typed value, and Label2
        /// still shows the text bound earlier.
        /// </summary>
        [Fact]
        public void Ex01_Button1EvaluatesTheBindingExpressions_Button2KeepsThem()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex01/Chap19_Ex01.aspx";
                string page = Web.Open(browser, url);
                Assert.Contains("<span id=\"Label1\"></span>", page);
                // TextBox1 is posted empty, so the value it shows afterwards must come from the
                // binding, not from the post.
                page = Web.PostBack(browser, url, page, new Dictionary<string, string> { { "TextBox1", "" }, { "Button1", "DataBind" } });
                Assert.Contains("value=\"Public 변수 값\"", page);
                Assert.Contains("<span id=\"Label1\">Public 속성 값</span>", page);
                Assert.Contains("<span id=\"Label2\">GetString()의 반환 값</span>", page);
                page = Web.PostBack(browser, url, page, new Dictionary<string, string> { { "TextBox1", "바꾼 값" }, { "Button2", "PostBack" } });
                Assert.Contains("value=\"바꾼 값\"", page);
                Assert.Contains("<span id=\"Label2\">GetString()의 반환 값</span>", page);
            }
        }

        [Fact]
        public void Ex02_BindsOneTableToEightControls()
        {
            string page = Web.Get(Part + "Ex02/Chap19_Ex02.aspx");
            // The item with value 3 must appear once in each of the three controls that render
            // option tags.
            Assert.Equal(3, Regex.Matches(page, "<option value=\"3\">지우개</option>").Count); // DropDownList, ListBox, HtmlSelect
            Assert.Contains("type=\"checkbox\" name=\"CheckBoxList1$2\" value=\"3\" /><label for=\"CheckBoxList1_2\">지우개</label>", page);
            Assert.Contains("type=\"radio\" name=\"RadioButtonList1\" value=\"3\" /><label for=\"RadioButtonList1_2\">지우개</label>", page);
            Assert.Matches(@"<td>3</td><td>지우개</td>", page);
            Assert.Contains("<td>3 : 지우개</td>", page);
            Assert.Contains("3 - 지우개<br>", page);
        }

        [Fact]
        public void Ex03_FiveSources_SelectionIsMarkedOnce()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex03/Chap19_Ex03.aspx";
                string page = Web.Open(browser, url);
                // The first list must start with an inserted item at value 0, ahead of the bound
                // data.
                Assert.Matches("<option value=\"0\">\\*+ 목록의 처음으로 삽입 \\*+</option>\\s*<option value=\"1\">노트", page);
                Assert.Matches("<option value=\"노트\">노트</option>", page);
                Assert.Matches("<option value=\"2\">연필</option>\\s*<option value=\"30\">", page);
                Assert.Matches("<option value=\"공책\">공책</option>\\s*<option value=\"100\">", page);
                // The same option appears once in each of the four lists bound from different
                // sources, as the trailing note lists.
                Assert.Equal(4, Regex.Matches(page, "<option value=\"5\">공책</option>").Count); // reader, DataView, DataSet + DataMember, DataTable

                // Setting __EVENTTARGET to the list simulates its change postback. The same
                // dictionary is reused, with a new value, for the second selection.
                var select = new Dictionary<string, string> { { "__EVENTTARGET", "DropDownList1" }, { "DropDownList1", "3" } };
                page = Web.PostBack(browser, url, page, select);
                // The page writes the selection before its markup, so StartsWith checks the very
                // start of the response.
                Assert.StartsWith("선택된 아이템 : 지우개<br>선택된 아이템의 값 : 3<br>", page);
                Assert.Contains("value=\"3\">[SELECTED] 지우개</option>", page);

                select["DropDownList1"] = "2";
                page = Web.PostBack(browser, url, page, select);
                Assert.StartsWith("선택된 아이템 : 연필<br>", page);
                // Only one [SELECTED] mark may remain after the second choice, so the mark from
                // the first selection is not carried over.
                Assert.Single(Regex.Matches(page, @"\[SELECTED\]"));
                Assert.Contains("<option value=\"30\">***** 목록의 새번째로 삽입 *****</option>", page);
            }
        }

        /// <summary>
        /// Saves one list item and two check boxes, then checks that a later, separate visit shows
        /// them selected.
        /// </summary>
        [Fact]
        public void Ex04_SavesTheSelections_AndTheNextVisitShowsThem()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "Ex04/Chap19_Ex04.aspx";
                string page = Web.Open(browser, url);
                // CheckBoxList1$1 and CheckBoxList1$4 are the boxes at indexes 1 and 4, whose
                // values are 2 and 5.
                page = Web.PostBack(browser, url, page, new Dictionary<string, string>
                    { { "ListBox1", "4" }, { "CheckBoxList1$1", "2" }, { "CheckBoxList1$4", "5" }, { "Button1", "저장" } });
                Assert.StartsWith("ListBox1의 선택된 아이템 :<br>Text=볼펜, Value=4<br><br>CheckBoxList1의 선택된 아이템 :<br>" +
                    "Text=연필, Value=2<br>Text=공책, Value=5<br>", page);
            }
            // Web.Get is used without the test's client, so the page must rebuild the selections
            // from what it saved. The page must contain one selected option and two checked
            // attributes.
            string again = Web.Get(Part + "Ex04/Chap19_Ex04.aspx");
            Assert.Single(Regex.Matches(again, "<option selected=\"selected\""));
            Assert.Contains("<option selected=\"selected\" value=\"4\">볼펜</option>", again);
            Assert.Equal(2, Regex.Matches(again, "checked=\"checked\"").Count);
            Assert.Contains("name=\"CheckBoxList1$4\" checked=\"checked\" value=\"5\"", again);
        }

        /// <summary>
        /// Seeds a saved selection with itemId 999, which matches no listed item, and expects the
        /// page to show its error message instead.
        /// </summary>
        [Fact]
        public void Ex04_ASavedItemNoLongerListed_StopsThePage()
        {
            Sql("insert into tbDataPresentation1_Selected (controlName, itemId) values ('ListBox', 999)");
            try
            {
                Assert.Contains("테이터베이스의 선택 정보에 오류가 있습니다.", Web.Get(Part + "Ex04/Chap19_Ex04.aspx"));
            }
            finally
            {
                // The cleanup runs in finally, so the bad row is removed even when the assert
                // fails, and later visits are not affected.
                Sql("delete from tbDataPresentation1_Selected where itemId = 999");
            }
        }

        [Fact]
        public void Ex05_RepeaterLinksEveryItem()
        {
            string page = Web.Get(Part + "Ex05/Chap19_Ex05.aspx");
            // The link's id carries the item index, and its href carries the row id.
            Assert.Contains("<a id=\"Repeater1_ctl00_hyplnkId_0\" href=\"?id=1\">노트</a><br>", page);
            Assert.Matches("hyplnkId_2\" href=\"\\?id=3\">지우개</a>", page);
        }

        [Fact]
        public void Ex06_BuildsTheTableWithShadingAndTotal()
        {
            string page = Web.Get(Part + "Ex06/Chap19_Ex06.aspx");
            // \D* accepts any non-digit prefix, such as a currency sign, before the amount. Row 1
            // is shaded, row 2 is plain, and the total row spans all three columns.
            Assert.Matches("<tr style=\"background-color:Cornsilk;\">\\s*<td[^>]*>1</td><td[^>]*><a href=\"LinkPage.aspx\\?id=1\">노트</a></td><td align=\"right\"[^>]*>\\D*1,500\\.00</td>", page);
            Assert.Matches("<tr>\\s*<td[^>]*>2</td>", page);
            Assert.Matches("<tr style=\"background-color:Azure;\">\\s*<td align=\"center\" colspan=\"3\">합계 : \\D*4,300\\.00</td>", page);
        }
    }
}
