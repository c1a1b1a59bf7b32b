namespace PelvoRa
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		ViewDocument에 대한 요약 설명입니다.
	/// </summary>
	public class ViewDocument : System.Web.UI.Page
	{
		public ViewDocument()
		{
			Page.Init += new System.EventHandler(this.Page_Init);
		}

		#region 웹폼 디자이너가 생성한 코드
		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		int	documentId = -1;

		private void Page_Init(object sender, System.EventArgs e)
		{
			//
			// 컨트롤을 초기화하기 위해서 ASP.NET 웹폼 디자이너가
			// 필요합니다.
			//
			InitializeComponent();
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			if (Request.Params["DocumentId"] != null)
				documentId = int.Parse(Request.Params["DocumentId"]);

			if (documentId != -1)
			{
				// 공지사항 정보
				DocumentDB dDB = new DocumentDB();
				System.Data.SqlClient.SqlDataReader dataReader = dDB.GetDocumentContent(documentId);
				try
				{
					dataReader.Read();

					// 첨부파일에 대한 정보
					Response.AppendHeader("content-disposition", "filename=" + (string)dataReader["FileName"]);
					Response.ContentType = (string)dataReader["ContentType"];
					Response.OutputStream.Write((byte[])dataReader["Content"], 0, (int)dataReader["ContentSize"]);
				}
				finally
				{
					dataReader.Close();
				}
				Response.End();
			}
		}
	}
}
