using System.Collections.Generic;
using System.Data.SqlClient;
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

        static string Click(HttpClient browser, string page, string button) =>
            Web.PostBack(browser, Page, page, new Dictionary<string, string> { [button] = button });

        static int Rows(string page, string author) => Regex.Matches(page, "<td>" + author + "</td>").Count;

        [Fact]
        public void AddRow_Undo_Confirm_StoresTheNewAuthor()
        {
            // 017 and 029 both add AuthorID 6: the lock keeps their tests apart; AuthorID 6 is deleted at the end.
            using (var cn = new SqlConnection(DorbevelDB))
            {
                cn.Open();
                new SqlCommand("SELECT GET_LOCK('tabAuthors', 120)", cn).ExecuteScalar();
                try
                {
                    using (HttpClient browser = Web.Browser())
                    {
                        string page = Web.Open(browser, Page);
                        Assert.Equal(1, Rows(page, "5</td><td>Alice</td><td>Brown"));
                        Assert.Equal(0, Rows(page, "6"));
                        page = Click(browser, page, "btnConfirm");
                        Assert.StartsWith("No new records found!", page);

                        page = Click(browser, page, "btnAddRow");
                        Assert.Equal(1, Rows(page, "6</td><td>Sam</td><td>Rivers"));
                        page = Click(browser, page, "btnUndo");
                        Assert.Equal(0, Rows(page, "6"));
                        Assert.Equal(1, Rows(page, "5"));

                        // A second Add finds six rows and adds nothing.
                        page = Click(browser, Click(browser, page, "btnAddRow"), "btnAddRow");
                        Assert.Equal(1, Rows(page, "6"));
                        page = Click(browser, page, "btnConfirm");
                        Assert.StartsWith("Added a records to the database", page);
                        Assert.Equal(1, Rows(page, "6</td><td>Sam</td><td>Rivers"));
                        // Saved rows stay: Undo keeps them, and a second Confirm finds nothing new.
                        page = Click(browser, page, "btnUndo");
                        Assert.Equal(1, Rows(page, "6"));
                        Assert.StartsWith("No new records found!", Click(browser, page, "btnConfirm"));
                    }
                    Assert.Equal(1, Rows(Web.Get(Page), "6</td><td>Sam</td><td>Rivers"));
                }
                finally
                {
                    var delete = new SqlCommand("DELETE FROM tabAuthors WHERE AuthorID = @id", cn);
                    delete.Parameters.AddWithValue("@id", 6);
                    delete.ExecuteNonQuery();
                    // Released here: the stand-in keeps a closed connection's session, with its lock, for reuse.
                    new SqlCommand("SELECT RELEASE_LOCK('tabAuthors')", cn).ExecuteScalar();
                }
            }
        }
    }
}
