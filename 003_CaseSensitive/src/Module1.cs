/*
 * Loads author first and last names into a DataSet, then runs the same "starts with s" filter
 * twice, before and after enabling case-sensitive comparison, so the two counts show the effect.
 */
using System;
using System.Data.SqlClient;

namespace CaseSensitive
{
	static class Module1
	{
		[STAThread]
		public static void Main()
		{
			SqlDataAdapter myAdapter;
			SqlConnection myConnection = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs");
			myAdapter = new SqlDataAdapter("SELECT au_fname,au_lname FROM authors", myConnection);
			System.Data.DataSet myDataSet = new System.Data.DataSet();
			// Fill opens and closes the connection itself and puts the rows in Tables[0].
			myAdapter.Fill(myDataSet);
			Console.WriteLine("Total number of records found: " + myDataSet.Tables[0].Rows.Count);
			Console.WriteLine("");

			Console.WriteLine("-=-= Apply a filter without case-sensitive constraint -=-=");
			System.Data.DataRow[] rows = myDataSet.Tables[0].Select("au_fname like 's%'");
			Console.WriteLine("Total number of records found: " + rows.Length);
			Console.WriteLine("");

			Console.WriteLine("-=-= Apply a filter with case-sensitive constraint -=-=");
			// With this false, the LIKE pattern 's%' also matches names beginning with an
			// uppercase 'S'. Setting it true applies to this DataSet's tables.
			myDataSet.CaseSensitive = true;
			rows = myDataSet.Tables[0].Select("au_fname like 's%'");
			Console.WriteLine("Total number of records found: " + rows.Length);
		}
	}
}
