namespace WebServices.Ex04
{
	/// <summary>
	/// Chap16_Ex04에 대한 요약 설명입니다.
	/// </summary>
	public class Chap16_Ex04 : System.Web.Services.WebService
	{
		private System.ComponentModel.IContainer components = null;

		public Chap16_Ex04()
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
		
		/// <summary>
		/// Without EnableSession, Session is null here. The client must send the session cookie
		/// back, or each call starts a new session and always gets "1".
		/// </summary>
		[System.Web.Services.WebMethodAttribute(EnableSession=true)]
		public string GetCallCount()
		{
			// The first call stores 1, and later calls unbox the stored int and add 1, so the
			// third call in a session returns "3".
			if (this.Session["CallCount"] == null)
				this.Session["CallCount"] = 1;
			else
				this.Session["CallCount"] = (int)this.Session["CallCount"] + 1;
			return	(this.Session["CallCount"].ToString());
		}

		[System.Web.Services.WebMethodAttribute(EnableSession=true)]
		public string GetSessionID()
		{
			return	(this.Session.SessionID);
		}
	}
}
