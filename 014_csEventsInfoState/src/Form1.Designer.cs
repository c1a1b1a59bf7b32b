namespace csEventsInfoState
{
	public partial class Form1
	{
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_btnConnect = new System.Windows.Forms.Button();
			this.m_btnDisconnect = new System.Windows.Forms.Button();
			this.m_sqlConn = new System.Data.SqlClient.SqlConnection();
			this.SuspendLayout();
			// 
			// m_btnConnect
			// 
			this.m_btnConnect.Location = new System.Drawing.Point(24, 16);
			this.m_btnConnect.Name = "m_btnConnect";
			this.m_btnConnect.TabIndex = 0;
			this.m_btnConnect.Text = "Connect";
			this.m_btnConnect.Click += new System.EventHandler(this.m_btnConnect_Click);
			// 
			// m_btnDisconnect
			// 
			this.m_btnDisconnect.Enabled = false;
			this.m_btnDisconnect.Location = new System.Drawing.Point(112, 16);
			this.m_btnDisconnect.Name = "m_btnDisconnect";
			this.m_btnDisconnect.TabIndex = 1;
			this.m_btnDisconnect.Text = "Disconnect";
			this.m_btnDisconnect.Click += new System.EventHandler(this.m_btnDisconnect_Click);
			// 
			// m_sqlConn
			// 
			this.m_sqlConn.ConnectionString = "data source=localhost;initial catalog=Northwind;user id=sa;password=;";
			this.m_sqlConn.StateChange += new System.Data.StateChangeEventHandler(this.OnStateChangeEvent);
			this.m_sqlConn.InfoMessage += new System.Data.SqlClient.SqlInfoMessageEventHandler(this.m_sqlConn_InfoMessage);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(224, 53);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.m_btnDisconnect,
																		  this.m_btnConnect});
			this.Name = "Form1";
			this.Text = "Events, InfoMessage and State";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
