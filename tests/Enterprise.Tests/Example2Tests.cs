using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

namespace Enterprise.Tests
{
    /// <summary>017_Example2: DorbevelDB's authors in a grid; Add Row, Undo and Confirm on the DataSet the page keeps in
    /// the session.</summary>
    public class Example2Tests
    {
        const string Page = Web.Samples + "017_Example2/Default.aspx";
        const string DorbevelDB = "server=localhost;uid=sa;pwd=;database=DorbevelDB;Pooling=false";

        /// <summary>Clicks the button: posts the page's hidden fields back with it, as a browser does.</summary>
        static string Click(HttpClient browser, string page, string button)
        {
            var form = new Dictionary<string, string> { [button] = button };
            foreach (Match m in Regex.Matches(page, "<input type=\"hidden\" name=\"([^\"]*)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
                form[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
            return browser.PostAsync(Page, new FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result;
        }

        static int Rows(string page, string author) => Regex.Matches(page, "<td>" + author + "</td>").Count;

        /// <summary>Holds the table for the test (017 and 029 both add AuthorID 6) and deletes AuthorID 6 at the end.</summary>
        static void WithTabAuthors(System.Action test)
        {
            using (var cn = new SqlConnection(DorbevelDB))
            {
                cn.Open();
                new SqlCommand("SELECT GET_LOCK('tabAuthors', 120)", cn).ExecuteScalar();
                try { test(); }
                finally
                {
                    var delete = new SqlCommand("DELETE FROM tabAuthors WHERE AuthorID = @id", cn);
                    delete.Parameters.AddWithValue("@id", 6);
                    delete.ExecuteNonQuery();
                }
            }
        }

        [Fact]
        public void AddRow_Undo_Confirm_StoresTheNewAuthor() => WithTabAuthors(() =>
        {
            using (HttpClient browser = Web.Browser())
            {
                string page = browser.GetStringAsync(Page).Result;
                Assert.Equal(1, Rows(page, "5</td><td>Alice</td><td>Brown"));
                Assert.Equal(0, Rows(page, "6"));

                page = Click(browser, page, "btnAddRow");
                Assert.Equal(1, Rows(page, "6</td><td>Sam</td><td>Rivers"));
                page = Click(browser, page, "btnUndo");
                Assert.Equal(0, Rows(page, "6"));
                Assert.Equal(1, Rows(page, "5"));

                page = Click(browser, Click(browser, page, "btnAddRow"), "btnConfirm");
                Assert.StartsWith("Added a records to the database", page);
                Assert.Equal(1, Rows(page, "6</td><td>Sam</td><td>Rivers"));
            }
            Assert.Equal(1, Rows(Web.Get(Page), "6</td><td>Sam</td><td>Rivers"));
        });

        [Fact]
        public void ConfirmWithoutChanges_SaysSo_AndAddStopsAtSixRows() => WithTabAuthors(() =>
        {
            using (HttpClient browser = Web.Browser())
            {
                string page = browser.GetStringAsync(Page).Result;
                Assert.StartsWith("No new records found!", Click(browser, page, "btnConfirm"));

                page = Click(browser, Click(browser, page, "btnAddRow"), "btnAddRow");
                Assert.Equal(1, Rows(page, "6"));
                page = Click(browser, page, "btnConfirm");
                Assert.StartsWith("Added a records to the database", page);
                // Saved rows stay: Undo keeps them, and a second Confirm finds nothing new.
                page = Click(browser, page, "btnUndo");
                Assert.Equal(1, Rows(page, "6"));
                Assert.StartsWith("No new records found!", Click(browser, page, "btnConfirm"));
            }
        });
    }
}
