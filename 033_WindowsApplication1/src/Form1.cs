/*
 * Loads author rows from a SQL Server database into a table, shows them in a grid through a data
 * view, lets three check boxes switch the view's edit, add and delete permissions, and shows the
 * clicked row's au_id. The constructor fills the view after InitializeComponent has run.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

namespace WindowsApplication1
{
	public partial class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.DataGrid dgAuthors;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.CheckBox chkAllowEdit;
		private System.Windows.Forms.CheckBox chkAllowDelete;
		private System.Windows.Forms.CheckBox chkAllowNew;
		private System.Data.DataView dvAuthors;
		private SqlConnection dbConn;
		private DataTable dtAuthors;
		private SqlDataAdapter daAuthors;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			SqlConnection dbConn = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs");
			dbConn.Open();
			DataTable dtAuthors = new DataTable("Authors");
			SqlDataAdapter daAuthors = new SqlDataAdapter("SELECT au_id,au_fname,au_lname,contract " +
			    "FROM authors",dbConn);
			daAuthors.Fill(dtAuthors);
			// Binding the grid to the view rather than the table makes the view's Allow flags
			// govern grid edits.
			dvAuthors.Table = dtAuthors;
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

		/// <summary>
		/// Matches the sender by Name, so renaming a box in the designer stops its flag from
		/// updating.
		/// </summary>
		private void OnCheckedChanged(object sender, System.EventArgs  e )
		{
			if( ((CheckBox)sender).Name == "chkAllowEdit" )
				dvAuthors.AllowEdit = ((CheckBox)sender).Checked;
			if( ((CheckBox)sender).Name == "chkAllowNew" )
				dvAuthors.AllowNew = ((CheckBox)sender).Checked;
			if( ((CheckBox)sender).Name == "chkAllowDelete" )
				dvAuthors.AllowDelete = ((CheckBox)sender).Checked;

		}

		private void OnCllick( object sender, System.EventArgs e )
		{
			// CurrentRowIndex counts rows in the view's order, not the table's.
			MessageBox.Show( dvAuthors[((DataGrid)sender).CurrentRowIndex]["au_id"].ToString() );
		}
	}
}
