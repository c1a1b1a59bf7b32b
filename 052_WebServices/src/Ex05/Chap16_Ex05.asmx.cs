namespace WebServices.Ex05
{
	/// <summary>
	/// Chap16_Ex05에 대한 요약 설명입니다.
	/// </summary>
	public class Chap16_Ex05 : System.Web.Services.WebService
	{
		private System.ComponentModel.IContainer components = null;

		public Chap16_Ex05()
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
		/// MessageName gives each overload its own SOAP operation name. Without it the two Addition
		/// methods would clash. Clients call them as AddInteger and AddString.
		/// </summary>
		[System.Web.Services.WebMethodAttribute(MessageName="AddInteger")]
		public int Addition(int a, int b)
		{
			return a + b;
		}

		[System.Web.Services.WebMethodAttribute(MessageName="AddString")]
		public string Addition(string a, string b)
		{
			return a + b;
		}

	}
}
