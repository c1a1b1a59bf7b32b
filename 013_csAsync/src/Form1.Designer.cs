namespace csAsync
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
			this.m_btnOpen = new System.Windows.Forms.Button();
			this.m_btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// m_btnOpen
			// 
			this.m_btnOpen.Location = new System.Drawing.Point(24, 16);
			this.m_btnOpen.Name = "m_btnOpen";
			this.m_btnOpen.TabIndex = 0;
			this.m_btnOpen.Text = "Open";
			this.m_btnOpen.Click += new System.EventHandler(this.m_btnOpen_Click);
			// 
			// m_btnClose
			// 
			this.m_btnClose.Enabled = false;
			this.m_btnClose.Location = new System.Drawing.Point(112, 16);
			this.m_btnClose.Name = "m_btnClose";
			this.m_btnClose.TabIndex = 1;
			this.m_btnClose.Text = "Close";
			this.m_btnClose.Click += new System.EventHandler(this.m_btnClose_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(224, 53);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.m_btnClose,
																		  this.m_btnOpen});
			this.Name = "Form1";
			this.Text = "Acynchronous Connection";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
