namespace WindowsApplication20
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
			this.dataGrid1 = new System.Windows.Forms.DataGrid();
			this.button1 = new System.Windows.Forms.Button();
			this.btnCheckErrors = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.dataGrid1)).BeginInit();
			this.SuspendLayout();
			// 
			// dataGrid1
			// 
			this.dataGrid1.DataMember = "";
			this.dataGrid1.Location = new System.Drawing.Point(8, 8);
			this.dataGrid1.Name = "dataGrid1";
			this.dataGrid1.Size = new System.Drawing.Size(592, 304);
			this.dataGrid1.TabIndex = 0;
			// 
			// button1
			// 
			this.button1.Location = new System.Drawing.Point(408, 320);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(88, 23);
			this.button1.TabIndex = 1;
			this.button1.Text = "Merge XML";
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// btnCheckErrors
			// 
			this.btnCheckErrors.Location = new System.Drawing.Point(504, 320);
			this.btnCheckErrors.Name = "btnCheckErrors";
			this.btnCheckErrors.Size = new System.Drawing.Size(96, 23);
			this.btnCheckErrors.TabIndex = 2;
			this.btnCheckErrors.Text = "Check Errors";
			this.btnCheckErrors.Click += new System.EventHandler(this.btnCheckErrors_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(608, 351);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.btnCheckErrors,
																		  this.button1,
																		  this.dataGrid1});
			this.Name = "Form1";
			this.Text = "Form1";
			this.Load += new System.EventHandler(this.Form1_Load);
			((System.ComponentModel.ISupportInitialize)(this.dataGrid1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
