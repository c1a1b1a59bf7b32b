using System;
using Microsoft.VisualBasic;
namespace HasSchemaChangedExample {
	[Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
	internal sealed class Module1 {
		[STAThread()]
		public static void Main()
{
	System.Data.SqlClient.SqlDataAdapter objDataAdapter;
	System.Data.SqlClient.SqlConnection objConnection = new System.Data.SqlClient.SqlConnection("server=localhost;uid=sa;pwd=;database=DorbevelDB");
	objDataAdapter = new System.Data.SqlClient.SqlDataAdapter("SELECT AuthorID, Author_FirstName, Author_LastName FROM tabAuthors", objConnection);
	AuthorsDataSet objDataSet = new AuthorsDataSet();

	// Fill opens the closed connection and closes it afterwards, and creates a table for the
	// query's columns because the data set starts with none.
	objDataAdapter.Fill(objDataSet);

	// Adding a table alters the schema after the fill, so the check below is expected to print
	// True.
	objDataSet.Tables.Add(new System.Data.DataTable());

	Console.WriteLine(objDataSet.SchemaChanged().ToString());
}

// The HasSchemaChanged function is Protected and can't
// be accessed from a DataSet object directly. This class
// extends the Dataset object and exposes the function as
// public.

public class AuthorsDataSet : SchemaDataSet {
	public AuthorsDataSet() {
		return;
	}

	public bool SchemaChanged() {
		return this.HasSchemaChanged();
	}
} // End class AuthorsDataSet

	} // End class Module1
} // End namespace HasSchemaChangedExample
