namespace WebServices.Ex07
{
	/// <summary>
	/// Chap16_Ex07에 대한 요약 설명입니다.
	/// </summary>
	public class Chap16_Ex07 : System.Web.Services.WebService
	{
		/// <summary>
		/// The field name must match the string in the SoapHeader attribute. The framework fills it
		/// from the incoming header before the method runs.
		/// </summary>
		public UserInfo userInfoVar;

		private System.ComponentModel.IContainer components = null;

		public Chap16_Ex07()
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
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}


		[System.Web.Services.WebMethodAttribute()]
		[System.Web.Services.Protocols.SoapHeader("userInfoVar")]
		public string GetUserInfo ()
		{
			return	("이름="+this.userInfoVar.UserName + ", 암호=" + this.userInfoVar.Password); 
		}
	}

	/// <summary>
	/// Deriving from SoapHeader lets this type be bound as a header, and its public fields become
	/// the header's XML elements.
	/// </summary>
	public class UserInfo : System.Web.Services.Protocols.SoapHeader
	{
		public string UserName;
		public string Password;

		public UserInfo()
		{
		}
	}
}
