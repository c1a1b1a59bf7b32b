/*
 * Loads a table layout from an XML schema file, makes au_id of the first table a unique primary
 * key, and adds one committed row. It then turns off constraint checking and adds a second row
 * with the same au_id.
 */
using System;
using System.Data;

namespace EnforceConstraintsExample
{
	sealed class Module1
	{
		[STAThread]
		public static void Main()
		{
			DataSet myDataSet=new DataSet("XMLDataSet");

			// Read XML schema in C:\AuthorsSchema.XML file
			myDataSet.ReadXmlSchema(@"C:\AuthorsSchema.XML");

			// Add a new constraint
			myDataSet.Tables[0].Constraints.Add("ConstraintID",
				myDataSet.Tables[0].Columns["au_id"],true);

			// Add a new record
			DataRow CustRow;

			CustRow=myDataSet.Tables[0].NewRow();

			CustRow["au_id"]="222-22-2222";
			CustRow["au_fname"]="Jane Ellen";
			CustRow["au_lname"]="Sample";
			CustRow["contract"]=1;
			myDataSet.Tables[0].Rows.Add(CustRow);
			myDataSet.Tables[0].AcceptChanges();

			// Enforce Constraints = false
			myDataSet.EnforceConstraints=false;

			// With EnforceConstraints off, this duplicate au_id is accepted without a constraint
			// exception, and AcceptChanges commits both rows.
			CustRow=myDataSet.Tables[0].NewRow();
			CustRow["au_id"]="222-22-2222";
			CustRow["au_fname"]="Jane Ellen";
			CustRow["au_lname"]="Sample";
			CustRow["contract"]=1;
			myDataSet.Tables[0].Rows.Add(CustRow);
			myDataSet.Tables[0].AcceptChanges();
		}
	}
}
