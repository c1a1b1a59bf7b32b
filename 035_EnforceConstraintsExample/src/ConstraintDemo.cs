using System.Data;

namespace EnforceConstraintsExample
{
	class ConstraintDemo
	{
		static void Main(string[] args)
		{
			DataSet ds = new DataSet("XMLDataSet");
			//Read the schema
			ds.ReadXmlSchema("C:\\AuthorsSchema.XML");	
			//Add a constraint
			ds.Tables[0].Constraints.Add ("ConstraintID", 
				ds.Tables[0].Columns["au_id"], true);
			//Now I can insert a new row
			DataRow drowAuthor;
			// Constraints.Add with true makes ConstraintID a primary key, so au_id must be unique
			// and non-null.
			drowAuthor = ds.Tables[0].NewRow();
			drowAuthor["au_id"] = "222-22-2222";
			drowAuthor["au_fname"] = "Marta Elena";
			drowAuthor["au_lname"] ="Rinaldi";
			drowAuthor["contract"] = 1;
			ds.Tables[0].Rows.Add(drowAuthor);
			//Accept changes
			ds.Tables[0].AcceptChanges();
			//Disable the constraint
			ds.EnforceConstraints = false;
			//Now I can insert a new row
			drowAuthor = ds.Tables[0].NewRow();
			// With EnforceConstraints false the unique constraint on au_id is not checked, so this
			// duplicate ID is accepted; setting it back to true would throw ConstraintException.
			drowAuthor["au_id"] = "222-22-2222";
			drowAuthor["au_fname"] = "Marta Elena";
			drowAuthor["au_lname"] ="Rinaldi";
			drowAuthor["contract"] = 1;
			ds.Tables[0].Rows.Add(drowAuthor);
			//Accept changes
			ds.Tables[0].AcceptChanges();
		}
	}
}
