namespace PelvoRa.NewStudy.Lacture
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Text.RegularExpressions;
	using PelvoRa.Components;

	/// <summary>
	/// GetLactureHTMLContent에 대한 요약 설명입니다.
	/// </summary>
	public class GetLactureHTMLContent : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.PlaceHolder PlaceHolder1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 여기에 사용자 코드를 배치하여 페이지를 초기화합니다.
			int id = Convert.ToInt32(Request.Params["ID"]);
			string tableName = Request.Params["Table"].ToString();
			BoardLactureDB boardDB = new BoardLactureDB();
			SqlDataReader ssdr = boardDB.GetContent(tableName,id);
			try
			{
				ssdr.Read();
				PlaceHolder1.Controls.Add(new LiteralControl(ConvertToDBLink(ssdr.GetString(3),id,tableName)));
			}
			finally
			{
				ssdr.Close();
			}
		}
		private string ConvertToDBLink(string content,int ID,string tableName){
			//content의 $$foo.gif$$를 정규표현식으로 "GetLactureImage.ashx?ID=...&Table=...&FileName=foo.gif&bypass=true" 형식으로 변환
			Regex reg = new Regex(@"\${2}(?<filename>[^\$]+)\${2}");
			Match match = reg.Match(content);
			if(match.Success)
				return reg.Replace(content , "GetLactureImage.ashx?ID=" + ID + "&Table="+tableName+ "&FileName=${filename}&bypass=true");
			else
				return content;
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
