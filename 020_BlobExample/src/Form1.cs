/*
 * Windows Forms window that, on load, reads author 1's Photo bytes from a SQL Server table into a
 * DataSet and shows them in a picture box.
 */
using System;

using System.Windows.Forms;


using System.Drawing;

using System.IO;

using System.Data;

using System.Data.SqlClient;

namespace BlobExample

{
	public partial class Form1 : System.Windows.Forms.Form
	{

		public Form1()
		{
			components = null;
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && ((object)components != null))
				components.Dispose();
			base.Dispose(disposing);
		}

		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void Form1_Load(object sender, System.EventArgs e)
		{	      
			String sCon = "server=localhost;uid=sa;pwd=;database=AuthorsDB";	      
			SqlConnection con = new SqlConnection(sCon);	      
			String sQry1 = "SELECT Photo FROM tabAuthors where AuthorId=1";
			
			SqlDataAdapter da = new SqlDataAdapter(sQry1, con);

			DataSet ds = new DataSet("PhotoDS");
			
			// Fill opens and closes the closed connection itself; if no row matches, Rows[0] below
			// throws.
			da.Fill(ds);

			// A DBNull photo fails the as cast and gives null, so the picture box is left
			// unchanged.
			byte[] imageBits = ds.Tables[0].Rows[0]["Photo"] as byte[];
			if (imageBits != null)
			{
				MemoryStream ms = new MemoryStream((byte[])imageBits);
				ms.Position =0;

				pbPhoto.Image =	Image.FromStream(ms);
			}
		}
	}
}
