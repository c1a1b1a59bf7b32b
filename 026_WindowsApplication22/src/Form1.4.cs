/*
 * Loads customer rows from a local SQL Server database into an in-memory table while the form is
 * being constructed. When the button is clicked, both grids are bound to that same table.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

namespace WindowsApplication22
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public partial class Form1 : System.Windows.Forms.Form
	{
		private void BuildTable()
		{
			SqlConnection sqlConnection1=new SqlConnection("server=localhost;uid=sa;pwd=;database=northwind");
			SqlCommand sqlCommand1=new SqlCommand("select customerid, companyname, contactname, city from customers", sqlConnection1);
			SqlDataAdapter sqlDataAdapter1 = new SqlDataAdapter(sqlCommand1);
			// The new table has no columns, so Fill creates them from the query's result columns.
			m_userTable = new DataTable("USERS");
			sqlConnection1.Open();
			sqlDataAdapter1.Fill(m_userTable);
		}
		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			components = null;
			InitializeComponent();
			// Runs after InitializeComponent, so the table is filled before any button click can
			// bind it.
			BuildTable();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		private static void Main() 
		{
			Application.Run(new Form1());
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
			dataGrid1.SetDataBinding(m_userTable,"");
			// Both grids show the same table object, so row changes made through either grid
			// appear in both.
			dataGrid2.SetDataBinding(m_userTable,"");
		}
	}
}
