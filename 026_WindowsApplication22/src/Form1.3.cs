/*
 * Loads customer rows from a SQL Server database into a table while the form is being built, wraps
 * that table in a view, and on a button click shows the view in one grid and the table in the
 * other. The click relies on both fields having been set by the constructor.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;


namespace WindowsApplication22
{
 public partial class Form1 : System.Windows.Forms.Form
 {
  private void BuildTable()
  {
   SqlConnection myConnection = new SqlConnection("server=localhost;uid=sa;pwd=;database=northwind");

   SqlCommand myCommand = new SqlCommand("select customerid, companyname, contactname, city from customers", myConnection);
   SqlDataAdapter myAdapter = new SqlDataAdapter(myCommand);

   m_userTable = new DataTable("USERS");
   myConnection.Open();
   // The new table has no columns, so Fill builds them from the query's result and then adds the
   // rows.
   myAdapter.Fill(m_userTable);
  }

  public Form1()
  {
   components = null;
   InitializeComponent();

   // This must run before the view is created below, or the view would wrap an unset table.
   BuildTable();


   m_userView = new DataView(m_userTable);
  }
  #region Windows Form Designer generated code
  /// <summary> 
  /// Clean up any resources being used.
  /// </summary>
  protected override void Dispose( bool disposing )
  {
   if (disposing)
   {
    if (components != null) 
    {
     components.Dispose();
    }
   }
   base.Dispose( disposing );
  }



  // The main entry point for the application.
  static void Main() 
  {
   Application.Run(new Form1());
  }

  #endregion

  private void button1_Click(object sender, System.EventArgs e)
  {

   // An empty data member binds the grid to the source itself rather than to a named child list.
   dataGrid1.SetDataBinding(m_userView, "");
   dataGrid2.SetDataBinding(m_userTable, "");

  }
 }
}
