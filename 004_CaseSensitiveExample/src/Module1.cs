/*
 * Loads author IDs and names from a SQL Server table into a DataTable, then runs one last-name
 * filter twice: first ignoring letter case, then matching it exactly. Each run prints the first
 * match or a notice. Any exception's message is printed, and the connection is closed if it is
 * open.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data.SqlClient;

namespace CaseSensitiveExample
{
    [StandardModuleAttribute()]
    sealed internal class Module1
    {
        [STAThread()]
        public static void Main()
        {
            SqlConnection conn = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs");

            try
            {
                SqlDataAdapter adapter;
                // Fill the data table
                System.Data.DataTable dt = new System.Data.DataTable("Authors");
                adapter = new SqlDataAdapter("SELECT au_id,au_fname,au_lname FROM authors", conn);
                // Fill opens the closed connection itself and closes it again after loading, so no
                // explicit Open is needed.
                adapter.Fill(dt);

                // Example 1, select using CaseSensitive = false
                dt.CaseSensitive = false;
                // With CaseSensitive false, 'karsen' also matches stored values that differ only
                // in letter case.
                var dr = dt.Select("au_lname = 'karsen'");

                if (dr.Length > 0)
                    Console.WriteLine("Found: " + dr[0]["au_lname"]);
                else
                {
                    Console.WriteLine("Nothing found");
                }

                // Example 2, select using CaseSensitive = true
                dt.CaseSensitive = true;
                // Now the comparison is exact, so a value that differs only in case no longer
                // matches.
                dr = dt.Select("au_lname = 'karsen'");

                if (dr.Length > 0)
                    Console.WriteLine("Found: " + dr[0]["au_lname"]);
                else
                {
                    Console.WriteLine("Nothing found");
                }

                // The finally block still runs after this return.
                return;
            }
            // This catches any generic errors
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            finally
            {
                // ensures that the database connection is closed even if an error occurs
                if (conn.State == System.Data.ConnectionState.Open)
                    conn.Close();
            }
        }
    }

}
