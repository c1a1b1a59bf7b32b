/*
 * Loads author rows from SQL Server into one DataTable and shows them in two grids, each bound to
 * its own DataView over that table, so that rows deleted in the first grid appear in the second.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
namespace RowStateFilterExample
{
public partial class Form1 : System.Windows.Forms.Form
{
public Form1()
{
components = null;
InitializeComponent();
SqlConnection conn = new SqlConnection("server=localhost;uid=sa;pwd=;database=pubs");
DataTable AuthorsTable = new DataTable("Authors");
SqlDataAdapter SqlDataAdapter = new SqlDataAdapter("SELECT au_id,au_fname,au_lname,contract FROM authors",conn);
// Fill opens the closed connection itself and closes it afterwards, leaving each loaded row
// Unchanged.
SqlDataAdapter.Fill(AuthorsTable);
dvAuthors = new DataView(AuthorsTable);
dvAuthorsRemoved = new DataView(AuthorsTable);
dgAuthors.DataSource = dvAuthors;
// Deleted rows stay in the table until changes are accepted, so this view shows them while the
// default view hides them; it starts empty.
dvAuthorsRemoved.RowStateFilter = DataViewRowState.Deleted;
dgAuthorsRemoved.DataSource = dvAuthorsRemoved;
}
protected override void  Dispose(bool disposing)
{
if(disposing && (components!=null))
components.Dispose();
base.Dispose(disposing);
}
private void InitializeComponent()
{
this.dgAuthors = new System.Windows.Forms.DataGrid();
this.dgAuthorsRemoved = new System.Windows.Forms.DataGrid();
((System.ComponentModel.ISupportInitialize)(this.dgAuthors)).BeginInit();
((System.ComponentModel.ISupportInitialize)(this.dgAuthorsRemoved)).BeginInit();
this.SuspendLayout();
this.dgAuthors.CaptionText = "Authors";
this.dgAuthors.DataMember = "";
this.dgAuthors.Location = new System.Drawing.Point(8, 8);
this.dgAuthors.Name = "dgAuthors";
this.dgAuthors.Size = new System.Drawing.Size(592, 112);
this.dgAuthors.TabIndex = 0;
this.dgAuthorsRemoved.CaptionText = "Authors Removed";
this.dgAuthorsRemoved.DataMember = "";
this.dgAuthorsRemoved.Location = new System.Drawing.Point(8, 128);
this.dgAuthorsRemoved.Name = "dgAuthorsRemoved";
this.dgAuthorsRemoved.Size = new System.Drawing.Size(592, 128);
this.dgAuthorsRemoved.TabIndex = 1;
this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
this.ClientSize = new System.Drawing.Size(608, 261);
this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                              this.dgAuthorsRemoved,
                                                              this.dgAuthors});
this.Name = "Form1";
this.Text = "Form1";
((System.ComponentModel.ISupportInitialize)(this.dgAuthors)).EndInit();
((System.ComponentModel.ISupportInitialize)(this.dgAuthorsRemoved)).EndInit();
this.ResumeLayout(false);

}
[STAThread]
static void Main() 
{
Application.Run(new Form1());
}
}
}
