using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using System.Data.OleDb;

namespace WindowsApplication22
{
/// <summary>
/// Summary description for Form1.
/// </summary>
public partial class Form1 : System.Windows.Forms.Form
{
	private void BuildTable()
	{
		SqlConnection nwindConn = new SqlConnection("server=localhost;uid=sa;pwd=;database=northwind");
		SqlCommand thisCommand = new SqlCommand("select customerid, companyname, contactname, city from customers", nwindConn);
		SqlDataAdapter nwindDA = new SqlDataAdapter(thisCommand);
		m_userTable = new DataTable("USERS"); 
		nwindConn.Open();
		nwindDA.Fill(m_userTable);
	}

	private void CustomizeView()
	{
		// Only the grid bound through this view refuses deletes; the grid bound to the raw table
		// still allows them.
		m_userView.AllowDelete = false;
	}

	public Form1()
	{
		//
		// Required for Windows Form Designer support
		//
		components = null;
		InitializeComponent();
		BuildTable();
		// The view must be built after BuildTable, because it wraps whatever m_userTable holds at
		// this moment.
		m_userView = new DataView(m_userTable);
		CustomizeView();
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
	static void Main() 
	{
		Application.Run(new Form1());
	}

	private void button1_Click(object sender, System.EventArgs e)
	{
		// Both grids stay empty until this click.
		dataGrid1.SetDataBinding(m_userView, "");
		dataGrid2.SetDataBinding(m_userTable, "");
	}
}
}
