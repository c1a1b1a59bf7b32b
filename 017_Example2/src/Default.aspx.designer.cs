namespace Example2
{
    public partial class WebForm1
    {
        #region Web Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.ds = new System.Data.DataSet();
            this.btnAddRow.Click += new System.EventHandler(this.btnAddRow_Click);
            this.btnUndo.Click += new System.EventHandler(this.btnUndo_Click);
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
        }
        #endregion
    }
}
