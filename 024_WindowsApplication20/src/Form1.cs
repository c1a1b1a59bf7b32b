using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

namespace WindowsApplication20
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public partial class Form1 : System.Windows.Forms.Form
	{
		private const string SQL_CONNECTION = "Data Source=localhost;Initial Catalog=Northwind;User ID=sa;" ;
		private const string SQL_COMMAND = "SELECT * FROM Customers";
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.DataGrid dataGrid1;
		private System.Windows.Forms.Button button1;
		private System.Windows.Forms.Button btnCheckErrors;
		private static void WXShowPerTableErrors(DataTable table) {
			// The DataTable whose members are being checked
			// for errors is named "Table."  Display its name
			// and indicate whether it has errors.
			if (table.HasErrors) {
				int nRowErrorCount = 1;
				Console.WriteLine("Table with Error(s): {0}",
					   table.TableName);
				// Table.HasErrors = true, so display the
				// errors for each of its rows, using the
				// syntax:  table.GetErrors().
				foreach(DataRow row in table.GetErrors()) {
					Console.WriteLine("Row in error {0}",nRowErrorCount);
					nRowErrorCount++;
					// Within Table.GetErrors, display the error
					// text of each column in that row by using
					// the syntax DataRow.GetColumnError().
					foreach(DataColumn col in table.Columns)
						Console.WriteLine("Column in Error: {0}, Error: {1}",col.ColumnName, row.GetColumnError(col));
					// Clearing after printing means a later click reports only errors set since
					// then.
					row.ClearErrors();
				}
			}
			else
				Console.WriteLine("Table without Error(s): {0}",table.TableName);
		}

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
			}
			}
			base.Dispose( disposing );
		}
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void Form1_Load(object sender, System.EventArgs e)
		{
			SqlConnection con = new SqlConnection(SQL_CONNECTION );
			SqlCommand cmd = new SqlCommand(SQL_COMMAND,con);
			con.Open();
			SqlDataAdapter dad = new SqlDataAdapter(cmd);
			DataSet dset = new DataSet("Customers");
			// btnCheckErrors_Click finds the table by this name.
			dad.Fill(dset,"Customers");
			dataGrid1.DataSource  = dset;
			con.Close();
		}
				

		private void button1_Click(object sender, System.EventArgs e)
		{
			// This assumes DataSource still holds the DataSet set in Form1_Load.
			DataSet dset1 = (DataSet ) dataGrid1.DataSource;
			DataSet dset2 = new DataSet();
			MessageBox.Show(Application.StartupPath);
			dset2.ReadXml(Application.StartupPath+"\\xmldata.xml",XmlReadMode.Auto);
			// Merge matches tables by name, so only XML tables named "Customers" join the grid's
			// table. Fill added no primary key, so incoming rows are appended rather than matched.
			dset1.Merge(dset2);
			dataGrid1.DataSource = dset1;
		}

		private void btnCheckErrors_Click(object sender, EventArgs e)
		{
			DataSet dset = (DataSet)dataGrid1.DataSource;
			// The name must match the one given to Fill. A missing table yields null, and
			// WXShowPerTableErrors then throws.
			DataTable dt = dset.Tables["Customers"];
			WXShowPerTableErrors(dt);


		}



	}
}
