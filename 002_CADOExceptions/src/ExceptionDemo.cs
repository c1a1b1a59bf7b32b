/*
 * Loads three tables (orders, customers, orderdetails) into one DataSet and then runs a series of
 * methods, each meant to provoke one ADO.NET exception and print it through PrintError, with Pause
 * between them. Every method works on the same DataSet, so the order of calls matters:
 * constraints, columns, AllowDBNull settings, deleted rows and primary keys set by one method are
 * still there for the methods after it. The database is used three times: by the Fill calls, by
 * SqlError, and by the delete of customer PARIS followed by Concurrency.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;

namespace CADOExceptions
{
	partial class ExceptionDemo
	{
		[STAThread]
		static void Main(string[] args)
		{
			String sqlConnect = "server=localhost;initial catalog=northwind;uid=sa;pwd=;";

			// A single connection serves all three SELECT commands; Fill opens a closed connection
			// itself and closes it again afterwards.
			SqlConnection oCon = new SqlConnection(sqlConnect);
			SqlCommand cmdorders = new SqlCommand("select * from orders", oCon); 
			SqlCommand cmdcustomers = new SqlCommand("select * from customers", oCon);
			SqlCommand cmdorderdetails = new SqlCommand("select * from [order details]", oCon);		
					
			SqlDataAdapter oOrdersDA = new SqlDataAdapter(cmdorders); 
			DataSet oDS = new DataSet(); 

			// The one adapter is reused by swapping SelectCommand before each Fill, and the second
			// argument names each new table; after the last swap its SelectCommand is the order
			// details query, whose Connection Concurrency borrows.
			oOrdersDA.Fill(oDS, "orders");

			oOrdersDA.SelectCommand = cmdcustomers;
			oOrdersDA.Fill(oDS, "customers");

			oOrdersDA.SelectCommand = cmdorderdetails;
			oOrdersDA.Fill(oDS, "orderdetails");

			ExceptionDemo excp = new ExceptionDemo();

			excp.Constraint(oDS);
			excp.Pause();
			
			excp.Duplicate(oDS);
			excp.Pause();

			excp.Eval(oDS);	
			excp.Pause();

			excp.RowChange(oDS);
			excp.Pause();
			
			excp.InvalidConstr(oDS);
			excp.Pause();
			
			excp.InvalidExpress(oDS);
			excp.Pause();
			
			excp.MissingKey(oDS);
			excp.Pause();
			
			excp.NoNull(oDS);
			excp.Pause();
			
			excp.RowNotInTable(oDS);
			excp.Pause();
			
			excp.Syntax(oDS);
			excp.Pause();
			
			excp.VersionNotAvailable(oDS);
			excp.Pause();
			
			excp.DataExcept(oDS);
			excp.Pause();

			excp.SqlError(oCon);
			excp.Pause();

			excp.DelRow(oDS);
			excp.Pause();

			// ExecuteNonQuery needs an open connection, unlike Fill; deleting PARIS in the
			// database sets up Concurrency, whose UPDATE for PARIS then matches no row, while the
			// loaded DataSet still holds PARIS.
			oCon.Open();
			SqlCommand cmdcustomerdel = new SqlCommand("delete customers where customerid='PARIS'", oCon); 
			try
			{
				cmdcustomerdel.ExecuteNonQuery();
			}
			catch (SqlException e)
			{
				Console.WriteLine(e.ToString());
			}
			Console.ReadLine();
			oCon.Close();
			
			excp.Concurrency(oDS, oOrdersDA);
			excp.Pause();
		}

		/// <summary>
		/// Calls a stored procedure by a name that does not exist on the server; a SqlException can
		/// carry several SqlError entries, so each is printed with its server details, and Class is
		/// the severity.
		/// </summary>
		public void SqlError(SqlConnection cnn)
		{
			Console.WriteLine("\t\t\tSqlExeption:\n\n");
			
			SqlCommand sqlErrorComm = new SqlCommand("NonexistentProc", cnn); 
			
			sqlErrorComm.CommandType = CommandType.StoredProcedure; 

			sqlErrorComm.Parameters.Add(new SqlParameter("@inval", 
				SqlDbType.Int)); 

			sqlErrorComm.Parameters["@inval"].Value = 5; 

			try 
			{
				cnn.Open(); 
				sqlErrorComm.ExecuteNonQuery(); 
			} 
			catch (SqlException se) 
			{ 
				Console.WriteLine("Error processing stored procedure:\n"); 

				foreach (SqlError se_err in se.Errors)
				{
					Console.WriteLine(se_err.Message);
					Console.WriteLine("Server:\t" + se_err.Server.ToString());
					Console.WriteLine("Error number:\t" + se_err.Number.ToString());
					Console.WriteLine("Severity:\t" + se_err.Class.ToString());
					Console.WriteLine("Stored proc:\t" + se_err.Procedure.ToString());
					Console.WriteLine("T-SQL Line number:\t" + se_err.LineNumber.ToString());
					Console.WriteLine("Source:\t" + se_err.Source.ToString());
					Console.WriteLine("State:\t" + se_err.State.ToString());
				}
			}
			finally
			{
				// Runs whether or not Open succeeded, so the shared connection is closed again
				// before later callers use it.
				cnn.Close();
			}
		}

		/// <summary>
		/// DataAdapter.Update reports a command that affects zero rows as DBConcurrencyException;
		/// the fixed UPDATE matches no row once PARIS has been deleted in the database.
		/// </summary>
		public void Concurrency (DataSet ds, SqlDataAdapter sda)
		{
			Console.WriteLine("\t\t\tDbConcurrency:\n\n");
			try 
			{
				DataTable custTable = ds.Tables["customers"];
				//getting primary key columns for customers, orders and orderdetails tables
				DataColumn [] customersKey = new DataColumn[1];
				// Rows.Find needs a primary key, so keys are assigned before the lookup; they stay
				// on the tables afterwards.
				customersKey[0]= ds.Tables["customers"].Columns["customerid"];
				custTable.PrimaryKey = customersKey;
					
				DataTable orderTable = ds.Tables["orders"];
				DataColumn [] orderKey = new DataColumn[1];
				orderKey[0] = ds.Tables["orders"].Columns["orderid"];
				orderTable.PrimaryKey = orderKey;

				DataTable orderdetailTable = ds.Tables["orderdetails"];
				DataColumn [] orderdetailsKey = new DataColumn[1];
				orderdetailsKey[0] = ds.Tables["orderdetails"].Columns["orderdetailid"];
				orderdetailTable.PrimaryKey = orderdetailsKey;
					
				DataRow drCustomers;
				drCustomers = ds.Tables["customers"].Rows.Find("PARIS");

				drCustomers.BeginEdit();
				drCustomers["contactname"]="Dorbevel Press";
				drCustomers.EndEdit();
					
				sda.UpdateCommand = new SqlCommand("update customers set contactname = 'Dorbevel Press' where customerid = 'PARIS'", sda.SelectCommand.Connection);
				// Only the edited PARIS row is passed, so the row deleted in DelRow is not sent;
				// EndEdit marked it Modified, which selects UpdateCommand.
				sda.Update (new DataRow[] { drCustomers });
			}
			catch (DBConcurrencyException eDBCex)
			{
				PrintError(eDBCex);
			}

		}
		
		public void DataExcept (DataSet ds)
		{
			Console.WriteLine("\t\t\tDataException:\n\n");
			try
			{
				// The parent and child of this relation are the same column; DataException is the
				// base type of most ADO.NET data exceptions, so this catch is broad.
				DataRelation dr = new DataRelation("InvalidRelation", ds.Tables["customers"].Columns["customerid"],
									ds.Tables["customers"].Columns["customerid"]);
			}
			catch (DataException eDEx)
			{
				PrintError(eDEx);
			}
 
		}

		public void VersionNotAvailable (DataSet ds)
		{
			Console.WriteLine("\t\t\tVersion Not Available:\n\n");
			try
			{
				// A Proposed version exists only between BeginEdit and EndEdit, and row 0 of
				// orders is not being edited here.
				String str = ds.Tables["orders"].Rows[0]["orderid", DataRowVersion.Proposed].ToString();
			}
			catch (VersionNotFoundException eVEx)
			{
				PrintError(eVEx);
			}
		}

		public void Syntax (DataSet ds)
		{
			Console.WriteLine("\t\t\tSyntax Error:\n\n");
			try
			{
				ds.Tables["orderdetails"].Columns.Add(new DataColumn("TotalPrice", Type.GetType("System.Int32")));
				ds.Tables["orderdetails"].Columns["TotalPrice"].Expression = "unitprice */ quantity";
			}
			catch (SyntaxErrorException eSEx)
			{
				PrintError(eSEx);
			}
 
		}

		public void RowNotInTable(DataSet ds)
		{
			Console.WriteLine("\t\t\tRow not in table:\n\n");
			// NewRow builds a detached row that is never added to Rows, so AcceptChanges has no
			// table to accept it into.
			DataRow drCustomers = ds.Tables["customers"].NewRow();
			try
			{
				drCustomers.BeginEdit();
				drCustomers["customerid"] = "DORBEVEL";
				drCustomers.EndEdit();

				drCustomers.AcceptChanges();			
			}
			catch (RowNotInTableException eRNITEx)
			{
				PrintError(eRNITEx);
			}
		}

		public void ReadOnly(DataSet ds)
		{
			Console.WriteLine("\t\t\tRead only:\n\n");
			// The ReadOnly flag stays on the shared column, so any later assignment to customerid
			// would fail too.
			ds.Tables["customers"].Columns["customerid"].ReadOnly = true;
			try
			{
				ds.Tables["customers"].Rows[0].BeginEdit();
				ds.Tables["customers"].Rows[0]["customerid"] = "NewCust";
			}
			catch (ReadOnlyException eROEx)
			{
				PrintError(eROEx);
			}
		}

		public void NoNull(DataSet ds)
		{
			Console.WriteLine("\t\t\tNo null values:\n\n");
			try
			{
				ds.Tables["customers"].Columns["customerid"].AllowDBNull = false;
				// All eleven entries are null, so customerid gets no value while AllowDBNull is
				// false; the AllowDBNull setting remains on the table.
				ds.Tables["customers"].Rows.Add(new object[11]);
			}
			catch (NoNullAllowedException eNNAEx)
			{
				PrintError(eNNAEx);
			}
		}
		

		public void MissingKey(DataSet ds)
		{
			Console.WriteLine("\t\t\tMissing key:\n\n");
			try
			{
				// orderdetails has no primary key yet, since keys are only assigned later in
				// Concurrency, and Contains needs one.
				ds.Tables["orderdetails"].Rows.Contains(5);
			}
			catch(MissingPrimaryKeyException eMPKEx)
			{
				PrintError(eMPKEx);
			}
		}

		public void InvalidExpress(DataSet ds)
		{
			Console.WriteLine("\t\t\tInvalid Expression:\n\n");
			DataColumn drTest = new DataColumn("totalprice", Type.GetType("System.Int32"));
			// The expression is checked against columns only when the column joins a table, so Add
			// is the call inside the try.
			drTest.Expression = "UnitPrice * Quantity";
			try
			{
				ds.Tables["customers"].Columns.Add(drTest);
			}
			catch (InvalidExpressionException eIXEx)
			{
				PrintError(eIXEx);
			}
		}

		public void InvalidConstr(DataSet ds)
		{
			Console.WriteLine("\t\t\tInvalid Constraint:\n\n");
			try
			{
				// The constructor validates the column pair; the relation is never added to the
				// DataSet, so success changes nothing.
				DataRelation relCustOrders = new DataRelation("CustomerRelation", 
					ds.Tables["customers"].Columns["customerid"],
					ds.Tables["orders"].Columns["orderid"]);
			}
			catch (InvalidConstraintException eIXEx)
			{
				PrintError(eIXEx);
			}
		}


		private void RowChange_Handler(object sender, DataRowChangeEventArgs rcea)
		{
			try
			{
				Console.WriteLine("Row Changing . . . ");
				// Starting an edit from inside a RowChanging handler raises
				// InRowChangingEventException.
				rcea.Row.BeginEdit();
			}

			catch (InRowChangingEventException eIRGEx)
			{
				PrintError (eIRGEx);
			}

		}

		public void Eval (DataSet ds)
		{
			Console.WriteLine("\t\t\tEvaluation exception:\n\n");
			// The third argument is the Expression; its value is evaluated when row 0 is read, and
			// the column stays in orders if Add succeeds.
			DataColumn dc = new DataColumn ("TotalPrice", Type.GetType("System.Int32"),"UnitPrice * Quantity");
			try
			{
				ds.Tables["orders"].Columns.Add (dc);
				Console.WriteLine (ds.Tables["orders"].Rows[0]["TotalPrice"].ToString ());
			}
			catch (EvaluateException eEvalEx)
			{
				PrintError(eEvalEx);
			}
		}

		public void Duplicate (DataSet ds)
		{
			Console.WriteLine("\t\t\tDuplicate Name:\n\n");
			try
			{
				// Table names in a DataSet must be unique; if the rename is refused, the table
				// keeps the name "orders" that later methods look up.
				ds.Tables["orders"].TableName = "customers";
			}
			catch (DuplicateNameException eDNEx)
			{
				PrintError(eDNEx);
			}
		}

		public void DelRow (DataSet ds)
		{
			Console.WriteLine("\t\t\tDeleted row:\n\n");
			// Deleting an Unchanged row only marks it Deleted and leaves it in Rows, so Rows[0] is
			// still the deleted row when BeginEdit is called.
			ds.Tables["customers"].Rows[0].Delete();
			try
			{
				ds.Tables["customers"].Rows[0].BeginEdit();
			}

			catch (DeletedRowInaccessibleException eDRIA)
			{
				PrintError(eDRIA);
			}
		}

		public void Constraint(DataSet ds)
		{
			Console.WriteLine("\t\t\tConstraint Exception:\n\n");
			UniqueConstraint	unq = new UniqueConstraint(ds.Tables["orders"].Columns["orderid"]);
			
			// Adding the constraint checks the existing rows at once, outside the try.
			ds.Tables["orders"].Constraints.Add(unq);

			try
			{
				// Inside an edit the uniqueness check waits until EndEdit; if another row already
				// holds 10248, EndEdit throws and the loop never prints.
				ds.Tables["orders"].Rows[1].BeginEdit();
				ds.Tables["orders"].Rows[1]["orderid"] = 10248;
				ds.Tables["orders"].Rows[1].EndEdit();
				for (int i =0; i < 2; i ++)
					Console.WriteLine(ds.Tables["orders"].Rows[i]["orderid"].ToString());
			}

			catch (ConstraintException eUCEx)
			{
				PrintError (eUCEx);
			}
		}


		private void PrintError (Exception e)
		{
			// Source, TargetSite and StackTrace are filled in once an exception has been thrown,
			// which every caller's catch guarantees.
			Console.WriteLine("Error Source:\n\t" + e.Source.ToString() );
			Console.WriteLine("\nError Message:\n\t" + e.Message);
			Console.WriteLine("\nTarget Site:\n\t" + e.TargetSite);
			Console.WriteLine("\nStack Trace:\n" + e.StackTrace.ToString());
		}

		private void Pause()
		{
			Console.WriteLine("Hit Enter to continue.");
			// Blocks until Enter so each demo's output can be read before the next one runs.
			Console.ReadLine();
			Console.WriteLine("\n\n\n");
		}
	}
}
