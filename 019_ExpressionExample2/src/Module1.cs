/*
 * Builds a one-table DataSet of three rows with ID, Qty and Price, then turns a bool column into a
 * computed column and prints its value for each row.
 */
using System;
using System.Data;

namespace ExpressionExample2
{
    static class Module1
    {
        [STAThread()]
        static public void Main()
        {
            DataColumn colID = new DataColumn("ID", System.Type.GetType("System.Int32"));
            DataColumn colQty = new DataColumn("Qty", typeof(int));
            DataColumn colPrice = new DataColumn("Price", typeof(int));
            // Typed bool because it will hold the result of the comparison expression assigned
            // later.
            DataColumn colExpression = new DataColumn("Expression", typeof(bool));
            DataTable dt = new DataTable("Authors");
            DataSet ds = new DataSet("dsAuthors");
            DataRow dr;

            dt.Columns.Add(colID);
            dt.Columns.Add(colQty);
            dt.Columns.Add(colPrice);
            dt.Columns.Add(colExpression);
            ds.Tables.Add(dt);

            dr = dt.NewRow();
            dr["ID"] = 1;
            dr["Qty"] = 10;
            dr["Price"] = 120;
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["ID"] = 2;
            dr["Qty"] = 20;
            dr["Price"] = 240;
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["ID"] = 3;
            dr["Qty"] = 30;
            dr["Price"] = 360;
            dt.Rows.Add(dr);

            // Commits the three added rows so their state becomes Unchanged before the column
            // becomes computed.
            dt.AcceptChanges();

            // Makes the column computed and read-only, evaluated per row: Qty 10 and 20 give
            // False, 30 gives True.
            ds.Tables[0].Columns["Expression"].Expression = "Qty>=30";

            foreach (DataRow currentDr in ds.Tables[0].Rows)
            {
                // Prints lines such as "ID3: True".
                System.Console.WriteLine("ID" + currentDr["ID"] + ": " + currentDr["Expression"]);
            }
        }
    }
}
