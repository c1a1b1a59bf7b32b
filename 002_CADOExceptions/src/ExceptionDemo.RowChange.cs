using System;
using System.Data;

namespace CADOExceptions
{
	// RowChange, called by Main: RowChange_Handler on a table's RowChanging while one of its rows changes.
	partial class ExceptionDemo
	{
		public void RowChange(DataSet ds)
		{
			Console.WriteLine("\t\t\tIn Row Changing Event:\n\n");
			DataTable custTable = ds.Tables["customers"];
			// The handler starts an edit inside RowChanging. It is removed again afterwards, so the
			// later demos change rows without it.
			custTable.RowChanging += new DataRowChangeEventHandler(RowChange_Handler);
			custTable.Rows[0]["contactname"] = "Dorbevel Press";
			custTable.RowChanging -= new DataRowChangeEventHandler(RowChange_Handler);
		}
	}
}
