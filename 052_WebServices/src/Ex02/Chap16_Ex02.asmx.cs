/*
 * Exposes SOAP web methods that each build and return one kind of value: a DataSet filled by a SQL
 * query, an int sum, a quoted string, a custom class instance, and GIF image bytes. No method
 * reads another's results or any instance state, so they can be called in any order. The only
 * field is the components container, which Dispose releases.
 */
namespace WebServices.Ex02
{
	/// <summary>
	/// Chap16_Ex02에 대한 요약 설명입니다.
	/// </summary>
	public class Chap16_Ex02 : System.Web.Services.WebService
	{
		private System.ComponentModel.IContainer components = null;

		public Chap16_Ex02()
		{
			//디자인된 구성 요소를 사용하는 데 필요합니다.
			InitializeComponent();
		}

		#region 구성 요소 디자이너에서 생성한 코드 
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다. 이 메서드의 내용을 
		/// 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion

		/// <summary>
		/// 사용 중인 모든 리소스를 정리합니다.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components stays null here because InitializeComponent adds nothing, so this check
			// is what keeps Dispose from throwing.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}

		[System.Web.Services.WebMethodAttribute()]
		public System.Data.DataSet GetDataSet()
		{
			// If the SqlConnectionString key is absent this is null, and the failure only appears
			// when Fill tries to open the connection.
			string	strConn		= System.Configuration.ConfigurationSettings.AppSettings["SqlConnectionString"];
			string	strSql		= "select * from tbDataPresentation1";

			System.Data.SqlClient.SqlConnection			conn  = new System.Data.SqlClient.SqlConnection(strConn);
			System.Data.SqlClient.SqlDataAdapter		cmd = new System.Data.SqlClient.SqlDataAdapter(strSql,conn);
			System.Data.DataSet							ds = new System.Data.DataSet();

			// Fill opens the closed connection itself and closes it again afterwards; the rows
			// land in a table named DataPresentation2, not after the source table.
			cmd.Fill(ds, "DataPresentation2");
		
			return ds;
		}

		[System.Web.Services.WebMethodAttribute()]
		public int	GetIntegerType(int Int1, int Int2)
		{
			// In the default unchecked context the sum wraps around, so int.MaxValue + 1 returns
			// int.MinValue.
			return Int1 + Int2;
		}

		[System.Web.Services.WebMethodAttribute()]
		public string GetStringType(string str)
		{
			// For input abc the result is abc wrapped in double quotes, followed by a fixed
			// suffix.
			return "\"" + str + "\"는 문자열 형";
		}

		[System.Web.Services.WebMethodAttribute()]
		public MyDataType GetMyDataType()
		{
			MyDataType	myData = new MyDataType();
			// Public fields are what the XML serializer writes out, so these two values appear as
			// elements in the response.
			myData.IntegerType	= 100;
			myData.StringType	= "문자열";
			return	myData;
		}

		[System.Web.Services.WebMethodAttribute()]
		public byte[] GetImage(string text)
		{
			System.Drawing.Bitmap		test_bitmap = new System.Drawing.Bitmap(120, 100);
			System.Drawing.Graphics		g = System.Drawing.Graphics.FromImage(test_bitmap);
			System.IO.MemoryStream		ms = new System.IO.MemoryStream();

			g.FillRectangle(new System.Drawing.SolidBrush(System.Drawing.Color.White), 0, 0, 120, 100);
			g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
			// Rotates everything drawn afterwards by 10 degrees clockwise about the top-left
			// corner, so long text can run off the 120×100 canvas and be cut off.
			g.RotateTransform(10);
			g.DrawString(text, new System.Drawing.Font("바탕", 16), new System.Drawing.SolidBrush(System.Drawing.Color.Blue), 10, 10, new System.Drawing.StringFormat());
			// Encoding must happen before the bitmap is disposed; ToArray then copies the finished
			// bytes out of the stream.
			test_bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Gif);
			g.Dispose();
			test_bitmap.Dispose();
			return	ms.ToArray();
		}
	}

	/// <summary>
	/// XML serialization needs the public fields and the parameterless constructor to rebuild this
	/// type on the client.
	/// </summary>
	public class MyDataType
	{
		public string	StringType;
		public int		IntegerType;

		public MyDataType()
		{
		}
	}
}
