namespace BlobExample
{
	public partial class Form1
	{
		private System.Windows.Forms.PictureBox pbPhoto;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.pbPhoto = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			// 
			// pbPhoto
			// 
			this.pbPhoto.Location = new System.Drawing.Point(8, 8);
			this.pbPhoto.Name = "pbPhoto";
			this.pbPhoto.Size = new System.Drawing.Size(128, 128);
			this.pbPhoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pbPhoto.TabIndex = 0;
			this.pbPhoto.TabStop = false;
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(144, 144);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.pbPhoto});
			this.Name = "Form1";
			this.Text = "Form1";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
