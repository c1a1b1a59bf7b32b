using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace WindowsApplication22
{
	public partial class Form1 : Form
	{
		//Builds table.
		private void BuildTable()
		{
			SqlConnection objConnection = new SqlConnection("server=localhost;uid=sa;pwd=;database=northwind");
			SqlCommand objCommand = new SqlCommand("select customerid, companyname, contactname, city from customers", objConnection);
			SqlDataAdapter objAdapter = new SqlDataAdapter(objCommand);

			m_userTable = new DataTable("USERS");
		
			objConnection.Open();
			objAdapter.Fill(m_userTable);

			// Set the primary key column.
			DataColumn[] col = new DataColumn[1];
			col[0] = m_userTable.Columns["contactname"];
			// Throws if any contactname is null or repeated, since key values must be unique and
			// non-null.
			m_userTable.PrimaryKey = col;
		}
	
		//Sets properties on view.
		private void CustomizeView()
		{
			// Only this view blocks deletion; the second grid binds the table itself and can still
			// delete rows.
			m_userView.AllowDelete = false;
			// Default sort follows the primary key, so the view is ordered by contactname.
			m_userView.ApplyDefaultSort = true;
		}
	
		public Form1()
		{
			components = null;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			BuildTable();
			m_userView = new DataView(m_userTable);

			CustomizeView();
		}

		//Clean up any resources being used.
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		static void Main()
		{
			Application.Run(new Form1());
		}

		// Binds the first grid to the view and the second grid to the table.
		private void button1_Click(object sender, EventArgs e)
		{
			dataGrid1.SetDataBinding(m_userView, "");
			dataGrid2.SetDataBinding(m_userTable, "");
		}
	}
}
