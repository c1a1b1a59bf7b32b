namespace ExpressionExample {
    [Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute()]
    sealed class Module1 {
        [System.STAThread()]
        public static void Main() {
            System.Data.DataColumn id = new System.Data.DataColumn("ID", typeof(int));
            System.Data.DataColumn qty = new System.Data.DataColumn("Qty", typeof(int));
            System.Data.DataColumn price = new System.Data.DataColumn("Price", typeof(int));
            // TotalPrice gets no value in any row below; once its Expression is set, each row
            // computes it from Qty and Price.
            System.Data.DataColumn totalPrice = new System.Data.DataColumn("TotalPrice", typeof(int));
            System.Data.DataRow row;
            System.Data.DataSet set;
            System.Data.DataTable table1 = new System.Data.DataTable("Authors");
            table1.Columns.Add(id);
            table1.Columns.Add(qty);
            table1.Columns.Add(price);
            table1.Columns.Add(totalPrice);
            set = new System.Data.DataSet("dsAuthors");
            set.Tables.Add(table1);
            row = table1.NewRow();
            row["ID"] = 1;
            row["Qty"] = 10;
            row["Price"] = 120;
            table1.Rows.Add(row);
            row = table1.NewRow();
            row["ID"] = 2;
            row["Qty"] = 20;
            row["Price"] = 240;
            table1.Rows.Add(row);
            row = table1.NewRow();
            row["ID"] = 3;
            row["Qty"] = 30;
            row["Price"] = 360;
            table1.Rows.Add(row);
            // AcceptChanges commits the three added rows, so their row state becomes Unchanged
            // before the expression is attached.
            table1.AcceptChanges();
            // The expression is worked out per row, so row 2 gives 20 * 240 = 4800, and changing
            // Qty or Price later changes what the column returns.
            set.Tables[0].Columns["TotalPrice"].Expression = "Qty * Price";
            System.Data.DataRow r;
            // The increment step prints TotalPrice only after the body has set r, so rows print in
            // order: 1200, 4800, 10800.
            for (System.Collections.IEnumerator enumerator = (System.Collections.IEnumerator)(set.Tables[0].Rows.GetEnumerator()); enumerator.MoveNext();  System.Console.WriteLine(r["TotalPrice"])) {
                r = ((System.Data.DataRow)(enumerator.Current));
            }
        }
    }
}
