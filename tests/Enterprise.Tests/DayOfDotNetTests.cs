/*
 * Checks the data-grid pages of the 001_DayOfDotNet sample: plain listing, in-place editing, grids
 * nested per customer, order or book, and paging and sorting. Grid contents are mostly compared as
 * the ISBN suffixes that Isbns returns in row order. Stateful steps go through Web.Open and
 * Web.Click in one client, and Link finds a link's __doPostBack target by its visible text.
 * Editing tests change stored data, so the edit test follows its first Update with a second one
 * that sets book 04-8 to other values.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    public class DayOfDotNetTests
    {
        const string Part = Web.Samples + "001_DayOfDotNet/";

        /// <summary>The ISBNs of the book rows, in the order the grid shows them.</summary>
        static string Isbns(string page)
        {
            // Matches only cells whose whole text is "1-930001-" plus four characters, so
            // "<td>1-930001-03-X</td>" yields "03-X" while ISBNs inside links do not count; with
            // no such rows the result is "".
            var isbns = new List<string>();
            foreach (Match m in Regex.Matches(page, "<td>1-930001-(.{4})</td>"))
                isbns.Add(m.Groups[1].Value);
            return string.Join(" ", isbns);
        }

        /// <summary>The postback target of the link with the given text.</summary>
        static string Link(string page, string text)
        {
            // The link text is escaped and the captured target lies between the encoded quotes; a
            // link that is not found yields "", as with Link(page, "2") when no pager link "2"
            // exists.
            return Regex.Match(page, "__doPostBack\\(&#39;([^&]+)&#39;,&#39;&#39;\\)\">" + Regex.Escape(text) + "</a>").Groups[1].Value;
        }

        /// <summary>Edits book 1-930001-04-8: picks a day of its calendar, then posts the fields with Update.</summary>
        static string Update(string title, string publisher, DateTime day, string price, string description, string link)
        {
            // Each call uses its own client, so nothing carries over between calls.
            using (var browser = Web.Browser())
            {
                string url = Part + "EditableDataGrid.aspx";
                string page = Web.Open(browser, url);
                // The row's control prefix is taken from the Edit link in the same row as the 04-8
                // cell; that prefix plus "$ctl00" is the Edit link itself.
                string row = Regex.Match(page, "(BookDataGrid\\$ctl\\d+)\\$ctl00&#39;,&#39;&#39;\\)\">Edit</a></td><td>1-930001-04-8<").Groups[1].Value;
                page = Web.Click(browser, url, page, row + "$ctl00");
                // The calendar's postback argument is the number of days since 1 January 2000; for
                // 12 September 2002 that is 366 + 365 + 243 + 11 = 985.
                page = Web.Click(browser, url, page, row + "$ReleaseDate", argument: (day - new DateTime(2000, 1, 1)).Days.ToString());
                // Update is found on the edit page; ctl02 carries the title, and Publishers
                // carries the publisher's option value, not its name.
                return Web.Click(browser, url, page, Link(page, "Update"), new Dictionary<string, string> {
                    { row + "$ctl02", title }, { row + "$Publishers", publisher }, { row + "$Price", price },
                    { row + "$Description", description }, { row + "$AmazonLink", link } });
            }
        }

        [Theory]
        [InlineData("UltraBasicDataGrid.aspx")]
        [InlineData("BasicDataGrid.aspx")]
        public void BookGrids_ListAllBooks(string page)
        {
            string grid = Web.Get(Part + page);
            Assert.Equal("01-3 02-1 03-X 04-8 05-6", Isbns(grid));
            Assert.Contains("<td>Stored Procedures for Busy People</td><td>Tollgate Technical</td>", grid);
        }

        [Fact]
        public void EditableDataGrid_StoresTheEditedBook()
        {
            // Publisher "2" has to show as Quartz Ridge Books and the date as 9/12/2002 in the
            // stored row.
            string page = Update("Paging, Second Edition", "2", new DateTime(2002, 9, 12), "36.50", "Now with sorting.", "http://www.amazon.com/exec/obidos/ASIN/1930001099");
            Assert.DoesNotContain(">Update</a>", page);
            string stored = Web.Get(Part + "EditableDataGrid.aspx");
            Assert.Matches("1-930001-04-8</td><td>Paging, Second Edition</td><td>\\s*Quartz Ridge Books,\\s*9/12/2002,\\s*36.50<br>\\s*Now with sorting.<br>\\s*"
                + "<a href='http://www.amazon.com/exec/obidos/ASIN/1930001099'>", stored);

            // A second edit sets the book's other values, and the title then shows that it was
            // stored.
            Update("Paging Through Large Results", "1", new DateTime(2002, 9, 10), "34.00", "Paging and sorting long lists on the server.", "http://www.amazon.com/exec/obidos/ASIN/1930001048");
            Assert.Contains("<td>1-930001-04-8</td><td>Paging Through Large Results</td>", Web.Get(Part + "EditableDataGrid.aspx"));
        }

        [Fact]
        public void EditableDataGrid_EditShowsTheBookAndCancelOrABadPriceStoresNothing()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "EditableDataGrid.aspx";
                string page = Web.Open(browser, url);
                string row = Regex.Match(page, "(BookDataGrid\\$ctl\\d+)\\$ctl00&#39;,&#39;&#39;\\)\">Edit</a></td><td>1-930001-03-X<").Groups[1].Value;
                string edit = Web.Click(browser, url, page, row + "$ctl00");
                Assert.Contains("value=\"Stored Procedures for Busy People\"", edit);
                Assert.Contains("<option selected=\"selected\" value=\"3\">Tollgate Technical</option>", edit);
                // The calendar opens on the month of the book's release date.
                Assert.Contains(">November 2001<", edit);
                Assert.Contains("value=\"29.95\"", edit);

                // Cancel is posted with a changed title, but the row keeps its stored title.
                string cancelled = Web.Click(browser, url, edit, Link(edit, "Cancel"), new Dictionary<string, string> { { row + "$ctl02", "Not stored" } });
                Assert.DoesNotContain(">Update</a>", cancelled);
                Assert.Contains("<td>Stored Procedures for Busy People</td>", cancelled);

                edit = Web.Click(browser, url, cancelled, row + "$ctl00");
                // A non-numeric price makes the page report a FormatException, and the title
                // change is not stored either.
                string failed = Web.Click(browser, url, edit, Link(edit, "Update"), new Dictionary<string, string> { { row + "$ctl02", "Not stored" }, { row + "$Price", "abc" } });
                Assert.Contains("System.FormatException", failed);
                Assert.DoesNotContain("Not stored", Web.Get(url));
            }
        }

        [Fact]
        public void CustomerOrderDataGrid_NestsEachCustomersOrders()
        {
            string page = Web.Get(Part + "CustomerOrderDataGrid.aspx");
            // CR and LF are removed so the .*? patterns can span rows; the AMBER row must contain
            // its nested order table holding orders 10248 and 10251.
            Assert.Matches("<td>AMBER</td><td><a href=\"OrderDetailDataGrid.aspx\\?customerid=AMBER\">Amber Lantern Foods</a></td><td>Nadia Horvath</td><td>"
                + "<table[^>]*>\\s*<tr[^>]*>\\s*<td[^>]*>Order ID</td>.*?<td[^>]*>10248</td><td[^>]*>3/4/1997</td><td[^>]*>4/1/1997</td><td[^>]*>3/11/1997</td>"
                + ".*?<td[^>]*>10251</td>.*?</table></td>", page.Replace("\r", "").Replace("\n", ""));
            // PARIS has no orders: its grid holds the header alone.
            Assert.Matches("<td>PARIS</td>.*?Shipped Date</td>\\s*</tr>\\s*</table></td>", page.Replace("\r", "").Replace("\n", ""));
        }

        [Fact]
        public void OrderDetailDataGrid_NestsTheOrderLinesWithSubtotals()
        {
            string page = Web.Get(Part + "OrderDetailDataGrid.aspx?customerid=AMBER").Replace("\r", "").Replace("\n", "");
            // Line totals are price times quantity less the discount: $16.50 × 12 at 0.00 % is
            // $198.00.
            Assert.Matches("<td>10248</td><td><table.*?<td[^>]*>1</td><td[^>]*>Cloudberry Spritz</td><td[^>]*>Drinks</td><td[^>]*>\\$16.50</td><td[^>]*>12</td><td[^>]*>0.00 %</td><td[^>]*>\\$198.00</td>"
                + ".*?<td[^>]*>Serra Smoked Cheese</td>.*?<td[^>]*>10.00 %</td><td[^>]*>\\$102.60</td>", page);
            Assert.Matches("<td>10251</td><td><table.*?\\$112.20</td>.*?\\$147.50</td>", page);
            // Order 10249 must not appear among AMBER's orders.
            Assert.DoesNotContain("10249", page);

            // An unknown customer gets no cell starting with "1", so no order rows.
            Assert.DoesNotContain("<td>1", Web.Get(Part + "OrderDetailDataGrid.aspx?customerid=NOONE"));
        }

        [Fact]
        public void PagingDataGrid1_PagesAndTogglesTheSort()
        {
            using (var browser = Web.Browser())
            {
                string url = Part + "PagingDataGrid1.aspx";
                string page = Web.Open(browser, url);
                // Two books per page: page 1 shows 01-3 and 02-1, and the "2" pager link shows
                // 03-X and 04-8.
                Assert.Equal("01-3 02-1", Isbns(page));
                Assert.Equal("03-X 04-8", Isbns(Web.Click(browser, url, page, Link(page, "2"))));

                // The pager click above did not replace page, so sorting starts from page 1: the
                // first Price click sorts ascending and the second sorts descending.
                page = Web.Click(browser, url, page, Link(page, "Price"));
                Assert.Equal("03-X 04-8", Isbns(page));
                page = Web.Click(browser, url, page, Link(page, "Price"));
                Assert.Equal("05-6 02-1", Isbns(page));
                // Page 3 holds the fifth book alone; in descending price order that is 03-X.
                page = Web.Click(browser, url, page, Link(page, "3"));
                Assert.Equal("03-X", Isbns(page));
                // Another column starts ascending again, on the page shown.
                Assert.Equal("05-6", Isbns(Web.Click(browser, url, page, Link(page, "ReleaseDate"))));
            }
        }

        [Theory]
        [InlineData("SortingDataGrid1.aspx", "03-X 04-8 01-3 02-1 05-6")]
        [InlineData("SortingDataGrid2.aspx", "05-6 02-1 01-3 04-8 03-X")]
        public void SortingDataGrids_SortAscendingThenOnlyTheSecondToggles(string grid, string secondClick)
        {
            // The first Price click sorts ascending on both grids; on the second click,
            // SortingDataGrid1 keeps the ascending order and only SortingDataGrid2 reverses it.
            using (var browser = Web.Browser())
            {
                string url = Part + grid;
                string page = Web.Open(browser, url);
                page = Web.Click(browser, url, page, Link(page, "Price"));
                Assert.Equal("03-X 04-8 01-3 02-1 05-6", Isbns(page));
                Assert.Equal(secondClick, Isbns(Web.Click(browser, url, page, Link(page, "Price"))));
            }
        }

        [Fact]
        public void DynamicEmbeddedDataGrid_NestsTheAuthorsOfAllBooksOrOne()
        {
            // Without a query, all five books are listed, each with a nested table of mailto links
            // to its authors.
            string all = Web.Get(Part + "DynamicEmbeddedDataGrid.aspx").Replace("\r", "").Replace("\n", "");
            Assert.Equal("01-3 02-1 03-X 04-8 05-6", Isbns(all));
            Assert.Matches("<td>1-930001-01-3</td><td><a href=\"DynamicEmbeddedDataGrid.aspx\\?isbn=1-930001-01-3\">Grids and Lists in Web Forms</a></td><td>Harbor Lane Press</td><td><table.*?"
                + "<a href=\"mailto:mara.ellison@example.com\">Mara Ellison</a>.*?<a href=\"mailto:tobias.wren@example.com\">Tobias Wren</a>.*?</table></td>", all);

            // The isbn query narrows the grid to that one book, which has three authors.
            string one = Web.Get(Part + "DynamicEmbeddedDataGrid.aspx?isbn=1-930001-05-6");
            Assert.Equal("05-6", Isbns(one));
            Assert.Equal(3, Regex.Matches(one, "href=\"mailto:").Count);

            // An ISBN that matches no book leaves the grid with no rows.
            Assert.Equal("", Isbns(Web.Get(Part + "DynamicEmbeddedDataGrid.aspx?isbn=0-000000-00-0")));
        }
    }
}
