using System;
using System.Data;
using System.Data.SqlClient;

namespace CaseSensitiveExample
{
	class CaseSensitiveSearch
	{
		static void Main(string[] args)
		{
			try
			{
				// The adapter opens and closes this connection itself during Fill.
				SqlConnection conn = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs"); // connect to the local SQL Server

				DataTable dt = new DataTable("Authors");		// create DataTable
				SqlDataAdapter da = new SqlDataAdapter("SELECT au_id,au_fname,au_lname FROM authors",conn);		// create adapter
				da.Fill(dt);	// fill datatable

				// DataTable.Select compares strings using CaseSensitive, so with false the
				// lowercase 'karsen' can match a stored surname with different letter case.
				dt.CaseSensitive = false;		// make datatable NOT case sensitive

				DataRow[] rows = dt.Select("au_lname = 'karsen'"); // find all rows with given condition 
				if(rows.Length > 0) Console.WriteLine("Found: "+rows[0]["au_lname"]); // if found, write to console
				else Console.WriteLine("Nothing found"); // otherwise, write this to the console

				dt.CaseSensitive = true; // datatable is now case sensitive

				// The filter is unchanged; only the CaseSensitive flag differs, so this search
				// matches only a surname stored exactly as 'karsen'.
				rows = dt.Select("au_lname = 'karsen'"); // find all rows with given condition
				if(rows.Length > 0) Console.WriteLine("Found: "+rows[0]["au_lname"]); // if found, write to console
				else Console.WriteLine("Nothing found"); // otherwise, write this to the console
			}
			catch(Exception e)
			{
				Console.WriteLine(e.Message); // something went wrong so print the exception
			}
		}
	}
}
