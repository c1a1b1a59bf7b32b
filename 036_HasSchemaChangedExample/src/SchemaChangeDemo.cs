/*
 * Fills a dataset of author rows from the database, adds an empty table, and prints the result of
 * the dataset's schema-change check.
 */
using System.Data.SqlClient;

namespace HasSchemaChangedExample
{
	class SchemaChangeDemo
	{
		static void Main(string[] args)
		{
			SqlConnection objCN = 
				new SqlConnection("server=localhost;uid=sa;pwd=;database=DorbevelDB");

			SqlDataAdapter objDA = new SqlDataAdapter(
				"SELECT AuthorID, Author_FirstName, Author_LastName FROM tabAuthors", 
				objCN);
	
			AuthorsDataSet objDS = new AuthorsDataSet();
			objDA.Fill(objDS);
			// Adding this table after Fill changes the table collection before the check runs.
			objDS.Tables.Add(new System.Data.DataTable());
			
			System.Console.WriteLine(objDS.SchemaChanged().ToString());
		}
		
		public class AuthorsDataSet:SchemaDataSet
		{
			public bool SchemaChanged()
			{
				return HasSchemaChanged();
			}
		}
	}
}
