using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace ItemExample
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public partial class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.DataGrid dgAuthors;
		/// <summary>
		/// Kept as a field so the click handler can map a grid row back to its au_id.
		/// </summary>
		private DataView dvAuthors;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

        public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			components = null;
			// This must run before the grid is bound below, because the constructor uses dgAuthors
			// there.
			InitializeComponent();

            // The connection is never opened explicitly; Fill opens a closed connection itself and
            // closes it again afterwards.
            SqlConnection   sqlCON;
            DataTable       dtAuthors;
            SqlDataAdapter  sqlDACommand;

            // 1. Create a database connection.
            //
            sqlCON = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs");

            // 2. Create a container to hold the data.
            //
            dtAuthors  = new DataTable("Authors");

            // 3. Create the DataAdapter and pass in the SQL statement
            //    and the database connection. Execute the statement, 
            //    and then use the DataAdapter to fill the DataTable.

            sqlDACommand = new SqlDataAdapter("SELECT au_id,au_fname,au_lname,contract FROM authors",sqlCON);
            ((System.Data.Common.DbDataAdapter)sqlDACommand).Fill(dtAuthors);

            // 4. Create a DataView using the DataTable.
            //
            dvAuthors = new DataView(dtAuthors);

            // 5. Set a DataGrid control's DataSource to the DataView.
            //
            dgAuthors.DataSource = dvAuthors;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

        private void OnDataGridClick(object sender, System.EventArgs e)
        {
            // This indexes the view rather than the table, so the row index follows the grid's
            // current order, including after sorting.
            MessageBox.Show(dvAuthors[((DataGrid)sender).CurrentRowIndex]["au_id"].ToString());
        }
	}
}
