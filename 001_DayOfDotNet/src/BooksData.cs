/*
 * Data-access helpers that run stored procedures against the database named by the
 * DotNetBooksConString app setting. They return ADO.NET results for the grid pages. Each method
 * builds its own connection and adapter or command. Adapters open and close a closed connection
 * themselves during Fill, while UpdateBook opens and closes it explicitly. Read methods return
 * either a table's DefaultView or a whole DataSet whose tables are named Books, Authors or
 * Publishers, and the pages look up those names.
 */
namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Configuration;
	
	/// <summary>
	/// Summary description for BooksData.
	/// </summary>
	public class BooksData
	{
		/// <summary>
		/// Returns the default view of the Books table, so callers can set Sort or RowFilter on it
		/// without querying again.
		/// </summary>
		public DataView GetAllBooks()
		{
			// create connection
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["DotNetBooksConString"]);

			// create command
			SqlDataAdapter command = new SqlDataAdapter("GetAllBooks", conn);
			command.SelectCommand.CommandType = CommandType.StoredProcedure;

			// create and fill Dataset
            DataSet dataSet = new DataSet();
			command.Fill(dataSet, "Books");

			// retrieve DataView
            return dataSet.Tables["Books"].DefaultView;
		}

		// used in the drilldown datagrid example
		public DataSet GetBookInfo(string isbn)
		{
			// create connection
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["DotNetBooksConString"]);

			// create command
			SqlDataAdapter command = new SqlDataAdapter("GetBookInfo", conn);
			command.SelectCommand.CommandType = CommandType.StoredProcedure;
			// The ISBN goes in as a typed VarChar parameter rather than being concatenated into
			// the command text.
			command.SelectCommand.Parameters.Add(new SqlParameter("@isbn", SqlDbType.VarChar, 14)).Value = isbn;

            // create and hydrate Dataset
            DataSet ds = new DataSet();
            // With no table name, Fill creates one table per result set, named Table, Table1 and
            // so on. The procedure must return at least two result sets for the renames below.
            command.Fill(ds);

            
            /* returns:
		---------------
		| Title | ... |
		---------------
		+------------+
		| Author     |
		|  :         |
		|  :         |
		|            |
		+------------+
	       */

			ds.Tables[0].TableName = "Books";
			// If only one result set came back, Tables[1] throws IndexOutOfRangeException here.
			ds.Tables[1].TableName = "Authors";

			return ds;
		}

		// another drilldown example
		public DataSet GetAllBookInfoDataSet()
		{
			// create connection
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["DotNetBooksConString"]);

			// create command
			SqlDataAdapter command = new SqlDataAdapter("GetAllBooks", conn);
			command.SelectCommand.CommandType = CommandType.StoredProcedure;

			// create and hydrate Dataset
            DataSet ds = new DataSet();
            command.Fill(ds, "Books");

			// Reusing the adapter with a new procedure name fills a second table, Authors, in the
			// same DataSet. Both tables hold all their rows, and the embedded grid page filters
			// Authors per book.
			command.SelectCommand.CommandText = "GetAllAuthorsByBooks";			
			command.Fill(ds, "Authors");

			return ds;			
		}

		// used in the EditableDataGrid exmaple
		public DataView GetPublishers()
		{
			// create connection
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["DotNetBooksConString"]);

			// create command
			SqlDataAdapter command = new SqlDataAdapter("GetAllPublishers", conn);
			command.SelectCommand.CommandType = CommandType.StoredProcedure;

			// create and fill Dataset
            DataSet dataSet = new DataSet();
			command.Fill(dataSet, "Publishers");

			// retrieve DataView
            return dataSet.Tables["Publishers"].DefaultView;
		}

		// used in the EditableDataGrid exmaple
		public void UpdateBook(string isbn, string title, string publisher, DateTime releaseDate, string price, string description, string amazonLink)
		{
			// create connection
			SqlConnection conn = new SqlConnection(ConfigurationSettings.AppSettings["DotNetBooksConString"]);
			
			// create command
			SqlCommand command = new SqlCommand("UpdateBook", conn);
			command.CommandType = CommandType.StoredProcedure;
			
			// create parameters
			command.Parameters.Add(new SqlParameter("@isbn", SqlDbType.VarChar, 14)).Value = isbn;
			command.Parameters.Add(new SqlParameter("@title", SqlDbType.VarChar, 200)).Value = title;
			// The publisher arrives as a string and is assigned to an Int parameter. The provider
			// converts it when the command executes.
			command.Parameters.Add(new SqlParameter("@publisher", SqlDbType.Int)).Value = publisher;
			command.Parameters.Add(new SqlParameter("@releaseDate", SqlDbType.DateTime)).Value = releaseDate;
			// Decimal.Parse uses the current culture and throws FormatException on non-numeric
			// price text, before any connection is opened.
			command.Parameters.Add(new SqlParameter("@price", SqlDbType.Money)).Value = Decimal.Parse(price);
			command.Parameters.Add(new SqlParameter("@description", SqlDbType.NText)).Value = description;
			command.Parameters.Add(new SqlParameter("@amazonLink", SqlDbType.VarChar, 255)).Value = amazonLink;

			// Opened explicitly because SqlCommand, unlike the adapters above, does not open the
			// connection itself.
			conn.Open();
			command.ExecuteNonQuery();
			conn.Close();						
		}	
	}
}
