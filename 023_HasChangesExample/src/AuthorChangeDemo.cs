/*
 * Loads author rows into a DataSet, adds one new row in memory only, and prints whether the
 * DataSet now reports pending changes.
 */
using System;
using System.Data;
using System.Data.SqlClient;

class AuthorChangeDemo{
    static void Main(string[] args){
        SqlConnection conn = new SqlConnection(
  "server=localhost;uid=sa;pwd=;database=DorbevelDB");
        SqlDataAdapter da = new SqlDataAdapter(
  "SELECT AuthorID, RTRIM(Author_FirstName) As Author_FirstName, RTRIM(Author_LastName) As Author_LastName FROM tabAuthors",
  conn);
        DataSet ds = new DataSet("DS");
        da.Fill(ds);
        DataRow newrow = ds.Tables[0].NewRow();
        newrow["AuthorID"] = 6;
        newrow["Author_FirstName"] = "Jane";
        newrow["Author_LastName"] = "Doe";
        ds.Tables[0].Rows.Add(newrow);
        // Prints True, because filled rows start unchanged while the added row stays in the Added
        // state until AcceptChanges runs.
        Console.WriteLine(ds.HasChanges().ToString());
    }
}
