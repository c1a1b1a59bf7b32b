/*
 * Binds every row of tbDataPresentation2 to DataGrid1, writes a response line whenever the grid
 * raises ItemCreated or ItemDataBound for a data row, and prints both totals in PreRender. Binding
 * happens on first load and again on each Button2 click. Both handlers and PreRender share the
 * four counter fields, which last for one request only, because each request is served by a new
 * page object.
 */
namespace Chapter20.Ex10
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	using System.Configuration;

	public class Chap19_Ex10 : System.Web.UI.Page
	{
        protected System.Web.UI.WebControls.Button Button1;
        protected System.Web.UI.WebControls.Button Button2;
        protected System.Web.UI.WebControls.DataGrid DataGrid1;

        /// <summary>
        /// The flags only decide whether PreRender prints a total line.
        /// </summary>
        private bool itemDataBoundOccured = false;
        private bool itemCreatedOccured = false;

        private int itemDataBoundOccuredCount = 0;
        private int itemCreatedOccuredCount = 0;
        
        private void Page_Load(object sender, System.EventArgs e)
        {
                if (!IsPostBack)
                {
                        // Disposing the reader closes the connection, because GetData opens the
                        // reader with CommandBehavior.CloseConnection.
                        using (SqlDataReader dataReader = GetData())
                        {
                                DataGrid1.DataSource = dataReader;
                                DataGrid1.DataBind();
                        }
                }
        }
        
        private SqlDataReader GetData()
        {
                // Get a SqlDataReader of all the recordset.
                string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
                string sqlCommand = "select * from tbDataPresentation2";
                
                SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
                SqlCommand sqlCommand1 = new SqlCommand (sqlCommand, sqlConnection);
                
                sqlConnection.Open ();
                SqlDataReader dataReader = null;
                dataReader = sqlCommand1.ExecuteReader (CommandBehavior.CloseConnection);
 
                return dataReader;
        }

        #region Web Form Designer generated code
        override protected void OnInit(EventArgs e)
        {
                //
                // CODEGEN: This call is required by the ASP.NET Web Form Designer.
                //
                InitializeComponent();
                base.OnInit(e);
        }
                
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {    
                this.Button2.Click += new System.EventHandler(this.Button2_Click);
                this.DataGrid1.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemCreated);
                this.DataGrid1.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid1_ItemDataBound);
                this.Load += new System.EventHandler(this.Page_Load);
                this.PreRender += new System.EventHandler(this.Page_PreRender);
 
        }
        #endregion

        // DataGrid의 ItemDataBound Event Handler입니다.
        private void DataGrid1_ItemDataBound (object sender, DataGridItemEventArgs e)
        {
            // Header, footer, separator and pager items are skipped, so the counts cover data rows
            // only; binding a 3-row table once gives a count of 3.
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem) 
            {
                itemDataBoundOccured = true;
                itemDataBoundOccuredCount++;
                // With a data reader as the source, each DataItem is a DbDataRecord; it is null
                // when the row is rebuilt from view state instead of being bound.
                System.Data.Common.DbDataRecord recordData = (System.Data.Common.DbDataRecord) e.Item.DataItem;
                if (recordData != null) 
                    Response.Write (itemDataBoundOccuredCount + "번째 ItemDataBound - ((DbDataRecord)DataItem)[\"id\"] : " +  recordData["id"].ToString() + "<br>");
                else
                    Response.Write (itemDataBoundOccuredCount + "번째 ItemDataBound - ((DbDataRecord)DataItem) : null" + "<br>");
                
                // By ItemDataBound the cell's binding has already run. The text is HTML-decoded
                // and then re-encoded, so entities that are already present are not encoded twice.
                string strCellData = ((TableRow)e.Item).Cells[1].Text;
                if (strCellData == string.Empty)
                    Response.Write (itemDataBoundOccuredCount + "번째 ItemDataBound - Cells[1] : (Empty)" + "<br>");
                else
                    Response.Write (itemDataBoundOccuredCount + "번째 ItemDataBound - Cells[1] : " +  Server.HtmlEncode (Server.HtmlDecode (strCellData)) + "<br>");
            }
        }

        // DataGrid의 ItemCreated Event Handler입니다.
        private void DataGrid1_ItemCreated (object sender, DataGridItemEventArgs e)
        {
            // ItemCreated also fires for rows rebuilt from view state, so on a Button2 postback
            // the count can include the rebuilt rows plus the newly bound ones.
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem) 
            {
                itemCreatedOccured = true;
                itemCreatedOccuredCount++;
                // During DataBind the grid sets DataItem before raising ItemCreated, so the id can
                // be read here. The item's own binding has not run yet, so a bound column's cell
                // text is still empty.
                System.Data.Common.DbDataRecord recordData = (System.Data.Common.DbDataRecord) e.Item.DataItem;
                if (recordData != null) 
                    Response.Write (itemCreatedOccuredCount + "번째 ItemCreated - ((DbDataRecord)DataItem)[\"id\"] : " +  recordData["id"].ToString() + "<br>");
                else
                    Response.Write (itemCreatedOccuredCount + "번째 ItemCreated - ((DbDataRecord)DataItem) : null" + "<br>");
                
                string strCellData = ((TableRow)e.Item).Cells[1].Text;
                if (strCellData == string.Empty)
                    Response.Write (itemCreatedOccuredCount + "번째 ItemCreated - Cells[1] : (Empty)" + "<br>");
                else
                    Response.Write (itemCreatedOccuredCount + "번째 ItemCreated - Cells[1] : " +  Server.HtmlEncode (Server.HtmlDecode (strCellData)) + "<br>");
            }
        }


        // Page의 PreRender Event Handler입니다.
        private void Page_PreRender (object sender, EventArgs e)
        {
                // PreRender runs after the postback events, including Button2_Click, so these
                // totals count every event raised in this request.
                Response.Write ("<br>");
                if (itemDataBoundOccured)
                        Response.Write ("ItemDataBound " + itemDataBoundOccuredCount + "번 발생!<br>");
                if (itemCreatedOccured)
                        Response.Write ("ItemCreated " + itemCreatedOccuredCount + "번 발생!<br>");
        }

 

        private void Button2_Click(object sender, System.EventArgs e)
        {
                // Rebinding replaces the current rows and raises both item events again for each
                // data row.
                using (SqlDataReader dataReader = GetData())
                {
                        DataGrid1.DataSource = dataReader;
                        DataGrid1.DataBind();
                }
        }
	}
}
