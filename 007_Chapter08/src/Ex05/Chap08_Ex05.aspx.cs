using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex05
{
	/// <summary>
	/// Chap08_Ex05에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex05 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.HtmlControls.HtmlInputFile File1;
		protected System.Web.UI.HtmlControls.HtmlInputFile File2;
		protected System.Web.UI.WebControls.Label Label1;

		private void Page_Load(object sender, System.EventArgs e)
		{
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
			this.Button1.Click	+= new System.EventHandler(this.Button1_Click);
			this.Load			+= new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void Button1_Click(object sender, System.EventArgs e)
		{
			string strResult = string.Empty;

			// 업로드된 파일의 정보를 foreach문으로 키값을 넘기면서 반환한다.
			foreach (string str in Request.Files.Keys)
			{
				// 문구를 사용하여 HttpPostedFile 객체를 얻어낸다.
				HttpPostedFile myFile = Request.Files[str];

				strResult += "FileName : " + Server.HtmlEncode(myFile.FileName) + "<br>";
				strResult += "ContentType : " + Server.HtmlEncode(myFile.ContentType) + "<br>";
				strResult += "ContentLength : " + myFile.ContentLength + "<br>";

				// FileName의 끝에서부터 첫 번째 \ 또는 /을 찾고 짤라서
				// 순수한 파일명만을 구한다.
				string strResultFilePath = myFile.FileName;
				strResultFilePath = strResultFilePath.Substring(
									 strResultFilePath.LastIndexOfAny(new char[] { '\\', '/' }) + 1);

				/*
				 * myFile.SaveAs는 실제 물리 경로를 요구하고 있으므로 Request.MapPath를 이용해
				 * 상대 경로를 물리 경로로 바꿔준다.
				 */
				try	// try ~ catch 예외처리
				{
					// 서버에서 실행될 수 있는 형식의 파일은 저장하지 않는다.
					if (!IsSafeFileName(strResultFilePath))
						throw new InvalidOperationException();

					// MapPath 메서드로 가상 디렉터리가 되어버린 현재 폴더를 실제 경로로 바꾸고
					// 뒤에 파일명을 붙여서 파일명을 완성한 뒤 저장시킨다.
					myFile.SaveAs(Request.MapPath(Request.ApplicationPath
								  + "/Ex05/") + strResultFilePath);

					strResult += "<br>" + Server.HtmlEncode(strResultFilePath) + " 파일을 저장 하였습니다.<br>";
				}
				catch
				{
					strResult += "<br>" + Server.HtmlEncode(strResultFilePath) + " 파일을 "
								  + "저장하지 못했습니다.<br>";
				}

				strResult += "<br>";
			}

			// 결과값 Response
			Label1.Text = strResult;
		}

		private static bool IsSafeFileName(string fileName)
		{
			string ext = System.IO.Path.GetExtension(fileName.TrimEnd('.', ' ')).ToLower();
			string[] serverFileTypes = { ".aspx", ".asmx", ".ashx", ".asax", ".ascx", ".axd", ".asp", ".asa", ".config",
										 ".master", ".svc", ".rem", ".soap", ".cshtml", ".vbhtml", ".shtml", ".shtm", ".stm", ".cer" };
			return Array.IndexOf(serverFileTypes, ext) < 0;
		}
	}
}
