using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Data.SqlClient;
using PelvoRa.Components;

namespace PelvoRa.WebServices
{
	/// <summary>
	/// Joining에 대한 요약 설명입니다.
	/// </summary>
	public class Joining : System.Web.Services.WebService
	{
		public Joining()
		{
			//CODEGEN: 이 호출은 ASP.NET 웹 서비스 디자이너에 필요합니다.
			InitializeComponent();
		}

		#region 구성 요소 디자이너에서 생성한 코드 
		
		//Component 디자이너에 필요합니다.
		private IContainer components = null;
		
		// 참고: 다음 프로시저는 Component 디자이너에 필요합니다.
		// Component 디자이너를 사용하여 수정할 수 있습니다.
		// 코드 편집기를 사용하여 수정하지 마십시오.
		private void InitializeComponent()
		{
		}

		/// <summary>
		/// 사용 중인 모든 리소스를 정리합니다.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}
		
		#endregion

		[WebMethod]
		public bool IDDuplicationCheck(string inputID)
		{
			// 입력받은 아이디에 대해 중복 검사를 실시한다.
			JoiningDB joining = new JoiningDB();
			return joining.CheckUserIDDup(inputID) == false;
		}

		[WebMethod]
		public string[] GetZipAddrs(string dongName)
		{
			JoiningDB joining = new JoiningDB();

			System.Collections.ArrayList retVal = new ArrayList();

			using(SqlDataReader reader = joining.GetZipAddress(dongName))
			{
				while(reader.Read())
					retVal.Add(reader.GetString(0) + "$" + reader.GetString(1));
			}

			return (string[])retVal.ToArray(typeof(string));	
		}
	}
}
