/*
 * Loads the author table into a DataSet, adds one row in memory only, and prints whether the
 * DataSet reports pending changes.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace HasChangesExample
{
	sealed class Module1
	{
		[STAThread]
		public static void Main()
		{
			SqlConnection cn = new SqlConnection("server=localhost;uid=sa;pwd=;database=DorbevelDB"); 
			SqlDataAdapter da = new SqlDataAdapter("SELECT AuthorID, Author_FirstName, Author_LastName FROM tabAuthors", cn);
			DataSet ds = new DataSet("DS");
			// Fill opens and closes the closed connection itself, creating the single table
			// reached as index 0.
			da.Fill(ds); 
			
			DataRow dr = ds.Tables[0].NewRow();
			dr["AuthorID"] = 6;
			dr["Author_FirstName"] = "Alex";
			dr["Author_LastName"] = "Sample";
			// Adding the row marks it Added, so HasChanges prints True.
			ds.Tables[0].Rows.Add(dr);

			Console.WriteLine(ds.HasChanges().ToString());
		}
	}
}
