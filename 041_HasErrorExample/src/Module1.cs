using VB = Microsoft.VisualBasic;
using System;
using System.Data;
using System.Linq;

namespace HasErrorExample
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class Module1
    {
        /// <summary>
        /// Marks rows of dest whose au_id already exists in source's first table; both sets must
        /// share that column.
        /// </summary>
        private static void FindDuplicate(DataSet source, DataSet dest)
        {
            DataRow[] row = null;
            int i = 0;
            {
                var withBlock = dest.Tables[0];
                var loopTo = withBlock.Rows.Count - 1;
                for (i = 0; i <= loopTo; i++)
                {
                    // Each incoming au_id is quoted into a Select filter; doubling single quotes
                    // keeps a key such as O'Brien from ending the string literal early.
                    row = source.Tables[0].Select("au_id='" + Convert.ToString(dest.Tables[0].Rows[i]["au_id"]).Replace("'", "''") + "'");
                    // Only the incoming row is flagged, and a later match does not clear the flag,
                    // so any clash blocks the merge in Main.
                    if (row.Length > 0)
                        withBlock.Rows[i].RowError = "Error, duplicate primary key value";
                }
            }
        }

        public static void PrintErrors(DataSet d)
        {
            int i = 0;
            {
                var withBlock = d.Tables[0];
                var loopTo = withBlock.Rows.Count - 1;
                for (i = 0; i <= loopTo; i++)
                {
                    // Rows without an error are skipped, so only clashing records are printed.
                    if (d.Tables[0].Rows[i].HasErrors == true)
                        Console.WriteLine(d.Tables[0].Rows[i].RowError.ToString());
                }
            }
        }
        [STAThread()]
        public static void Main()
        {
            DataSet d = new DataSet("DS");
            DataRow r;
            // uppercase 'C' is correct for this example!
            d.ReadXmlSchema(@"C:\AuthorsSchema.XML");
            // The unique constraint on au_id makes adding a second row with the same key throw.
            d.Tables[0].Constraints.Add("ConstraintID", d.Tables[0].Columns["au_id"], true);
            r = d.Tables[0].NewRow();
            r["au_id"] = "222-22-2222";
            r["au_fname"] = "Paolo Enrico";
            r["au_lname"] = "Rinaldi";
            r["contract"] = true;
            d.Tables[0].Rows.Add(r);

            // Accepts *external* changes
            d.Tables[0].AcceptChanges();

            DataSet XMLDataSource = new DataSet("XMLDataSet");

            // Reads the schema of the DataSet (XML file)
            // Uppercase 'C' is correct for this example!
            XMLDataSource.ReadXmlSchema(@"C:\AuthorsSchema.XML");
            // Reads the data on the DataSet
            // Uppercase 'C' is correct for this example!
            XMLDataSource.ReadXml(@"C:\Authors.XML");

            // Find the duplicated primary keys
            FindDuplicate(d, XMLDataSource);

            // Verifies that errors are present because of 
            // duplicate primary key values
            if (XMLDataSource.HasErrors == false)
            {
                // Reached only when no incoming row carries an error, so the merge sees no
                // duplicate keys.
                d.Merge(XMLDataSource);
                Console.WriteLine("Merge done!");
            }
            else
            {
                // There are errors, print them to console
                PrintErrors(XMLDataSource);
            }
        }

    }
}
