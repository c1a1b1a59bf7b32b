using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace Example2
{
    public partial class WebForm1 : System.Web.UI.Page
    {
        protected System.Web.UI.WebControls.Button btnAddRow;
        protected System.Web.UI.WebControls.DataGrid dgAuthors;
        protected System.Web.UI.WebControls.Button btnUndo;
        protected System.Web.UI.WebControls.Button btnConfirm;

        //Must declare these at the class level so event procedures can use them
        protected SqlDataAdapter da;
        protected DataSet ds;

        private void Page_Load(object sender, System.EventArgs e)
        {
            // Only the first request loads from the database; postbacks reuse the session copy so
            // that pending edits survive between requests.
            if (!Page.IsPostBack)
            {

                //Build our SQL objects
                SqlConnection con = new SqlConnection("server=localhost;uid=sa;pwd=;database=DorbevelDB");
                da = new SqlDataAdapter("SELECT AuthorID, Author_FirstName, Author_LastName " +
                    "FROM tabAuthors", con);

                // Create the SqlCommandBuilder for the SqlDataAdapter.
                SqlCommandBuilder cb = new SqlCommandBuilder(da);

                // Fill the DataSet.
                da.Fill(ds);
                //Save DataSet and dataadapter in a session variables for later retrieval
                Session["ds"] = ds;
                // The adapter is kept with its command builder so that Confirm can generate the
                // insert commands for rows added later.
                Session["da"] = da;

                // Use the DataSet as the grid's data source.
                dgAuthors.DataSource = ds;
            }
            else
                dgAuthors.DataSource = (DataSet)Session["ds"];

            // Bind the DataTable to the DataGrid on the WebForm.
            dgAuthors.DataBind();
        }

        private void Page_Init(object sender, System.EventArgs e)
        {
            InitializeComponent();
        }
        #region Programmer Generated Code
        /// <summary>
        /// The limit of six counts every row in the table, including those loaded from the
        /// database, so Add does nothing once the table holds six.
        /// </summary>
        private void btnAddRow_Click(object sender, System.EventArgs e)
        {
            //Get our DataSet from the session vars
            DataSet ds;
            ds = (DataSet)Session["ds"];
            //See if our max of 6 records has been exceeded
            if (ds.Tables[0].Rows.Count < 6)
            {
                // Create new DataRow objects and add to DataTable.
                DataRow newRow = ds.Tables[0].NewRow();
                // Every click adds the same fixed values, including AuthorID 6.
                newRow["AuthorID"] = 6;
                newRow["Author_FirstName"] = "Sam";
                newRow["Author_LastName"] = "Rivers";
                ds.Tables[0].Rows.Add(newRow);

                // Bind the DataTable to the DataGrid on the WebForm.
                dgAuthors.DataBind();
            }
        }

        /// <summary>
        /// RejectChanges discards every row added since the last load or save, so rows already
        /// saved stay in the grid.
        /// </summary>
        private void btnUndo_Click(object sender, System.EventArgs e)
        {

            DataSet ds;
            //Get our dataset back from the session variables
            ds = (DataSet)Session["ds"];

            //Reset our components
            ds.RejectChanges();

            //Rebind the DataSet
            dgAuthors.DataBind();

        }

        private void btnConfirm_Click(object sender, System.EventArgs e)
        {

            DataSet ds;
            SqlDataAdapter da;

            ds = (DataSet)Session["ds"];
            da = (SqlDataAdapter)Session["da"];

            DataSet chges;
            chges = ds.GetChanges();
            // GetChanges returns null when nothing is pending, which is the only check for whether
            // there is anything to save.
            if (chges!=null)
            {
                //update the actual database with the modified dataset
                da.Update(ds);
                // Marking the rows as unchanged after the update means a later Undo keeps them and
                // a second Confirm reports no new records.
                ds.AcceptChanges();
                Response.Write("Added a records to the database");
            }
            else
                Response.Write("No new records found!");
        }
        #endregion
    }
}
