using System;
using System.Windows.Forms;
using System.Data;
using System.ComponentModel;

namespace DataViewDemo {
	public partial class Form1 : System.Windows.Forms.Form {

    private System.Windows.Forms.DataGrid dataGrid1;
    private System.Windows.Forms.DataGrid dataGrid2;
    private System.Windows.Forms.Button button1;

    private System.Data.DataTable m_userTable;
    private System.Data.DataView m_userView;
    private System.Data.DataView m_deletedUsersView;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
    private System.ComponentModel.Container components = null;

		public Form1() {
			InitializeComponent();

      // Create a new table, and a couple of data view objects from it.
      m_userTable = new DataTable("USERS");

      // Build the table and populate it with data.
      BuildTable();

      // Create two views.
      m_userView = new DataView(m_userTable);
      // Both views share one table, so deleting a row moves it from the first view (default
      // filter: current rows) to the second.
      m_deletedUsersView = new DataView(m_userTable);

      // Must run after the views are created, or the filter assignment meets null.
      CustomizeView();
		}

    /// <summary>
    /// A deleted row stays in the table as Deleted only if it was Unchanged or Modified beforehand,
    /// which is why BuildTable accepts its inserts. This view shows those rows' original values and
    /// stays empty until a row is deleted.
    /// </summary>
    private void CustomizeView() {
      // Set the second view to show only deleted rows.
			m_deletedUsersView.RowStateFilter = DataViewRowState.Deleted;
    }

		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() {
			// Blocks until the form closes.
			Application.Run(new Form1());
		}

    /// <summary>
    /// The empty data member binds each view directly. The grids stay blank until the first click,
    /// and later clicks rebind the same views.
    /// </summary>
    private void button1_Click(object sender, System.EventArgs e) {
      // Bind the two grids to the views.
      dataGrid1.SetDataBinding(m_userView,"");
      dataGrid2.SetDataBinding(m_deletedUsersView,"");
    }

    private void BuildTable() {
      // Build a table of application users.
      DataColumn idColumn = new DataColumn("USER_ID", typeof(System.Int64));
      DataColumn nameColumn = new DataColumn("USER_NAME", typeof(System.String));
      DataColumn fullnameColumn = new DataColumn("FULL_NAME", typeof(System.String));
      DataColumn typeColumn = new DataColumn("USER_TYPE", typeof(System.String));
      DataColumn passwordColumn = new DataColumn("PASSWORD", typeof(System.String));

      // Add the Columns to the UserTable.
      m_userTable.Columns.Add(idColumn);
      m_userTable.Columns.Add(nameColumn);
      m_userTable.Columns.Add(fullnameColumn);
      m_userTable.Columns.Add(typeColumn);
      m_userTable.Columns.Add(passwordColumn);

      // Add some users to the table.

      // Create rows.
      DataRow row1 = m_userTable.NewRow();
      DataRow row2 = m_userTable.NewRow();
      DataRow row3 = m_userTable.NewRow();
      DataRow row4 = m_userTable.NewRow();
      DataRow row5 = m_userTable.NewRow();
      DataRow row6 = m_userTable.NewRow();
      DataRow row7 = m_userTable.NewRow();
      DataRow row8 = m_userTable.NewRow();

      // Populate the rows.
      row1["USER_ID"]           = 1;
      row1["USER_NAME"]         = "DOEJ";
      row1["FULL_NAME"]         = "John Doe";
      row1["USER_TYPE"]         = "Administrator";
      row1["PASSWORD"]          = "Sausages";

      row2["USER_ID"]           = 2;
      row2["USER_NAME"]         = "ROEJ";
      row2["FULL_NAME"]         = "Jane Roe";
      row2["USER_TYPE"]         = "User";
      row2["PASSWORD"]          = "ROEJ";

      row3["USER_ID"]           = 3;
      row3["USER_NAME"]         = "SAMPLES";
      row3["FULL_NAME"]         = "Sam Sample";
      row3["USER_TYPE"]         = "Manager";
      row3["PASSWORD"]          = "Index Finger";

      row4["USER_ID"]           = 4;
      row4["USER_NAME"]         = "TESTERT";
      row4["FULL_NAME"]         = "Tina Tester";
      row4["USER_TYPE"]         = "User";
      row4["PASSWORD"]          = "Parsnip";

      row5["USER_ID"]           = 5;
      row5["USER_NAME"]         = "EXAMPLEE";
      row5["FULL_NAME"]         = "Eve Example";
      row5["USER_TYPE"]         = "User";
      row5["PASSWORD"]          = "Fred";

      row6["USER_ID"]           = 6;
      row6["USER_NAME"]         = "PLACEHOLDERP";
      row6["FULL_NAME"]         = "Pat Placeholder";
      row6["USER_TYPE"]         = "Manager";
      row6["PASSWORD"]          = "BingoHall";

      row7["USER_ID"]           = 7;
      row7["USER_NAME"]         = "DEMOD";
      row7["FULL_NAME"]         = "Dana Demo";
      row7["USER_TYPE"]         = "User";
      row7["PASSWORD"]          = "Tights";

      row8["USER_ID"]           = 8;
      row8["USER_NAME"]         = "MOCKM";
      row8["FULL_NAME"]         = "Max Mock";
      row8["USER_TYPE"]         = "User";
      row8["PASSWORD"]          = "Pesky Kids";

      // Add the rows to the users table.
			m_userTable.Rows.Add(row1);
      m_userTable.Rows.Add(row2);
      m_userTable.Rows.Add(row3);
      m_userTable.Rows.Add(row4);
      m_userTable.Rows.Add(row5);
      m_userTable.Rows.Add(row6);
      m_userTable.Rows.Add(row7);
      m_userTable.Rows.Add(row8);

      // Call AcceptChanges so the inserted rows count as unchanged rows.
			m_userTable.AcceptChanges();

		} // BuildTable()

	} // Form1

} // DataViewDemo
