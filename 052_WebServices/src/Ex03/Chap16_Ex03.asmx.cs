namespace WebServices.Ex03
{
	/// <summary>
	/// Chap16_Ex03에 대한 요약 설명입니다.
	/// </summary>
	public class Chap16_Ex03 : System.Web.Services.WebService
	{
		private System.ComponentModel.IContainer components = null;

		public Chap16_Ex03()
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
		/// The whole response is cached for 10 seconds for each set of parameters, so repeated
		/// calls inside that window return the same time without running the method.
		/// </summary>
		[System.Web.Services.WebMethodAttribute(CacheDuration=10)]
		public string GetTime1()
		{
			return System.DateTime.Now.ToString();
		}

		[System.Web.Services.WebMethodAttribute()]
		public string GetTime2()
		{
			string	ReturnValue;

			if (this.Context.Cache["CachedTime"] == null)	// 웹 응용 프로그램의 캐시를 활용.
			{
				ReturnValue = System.DateTime.Now.ToString();
				// The entry expires 10 seconds after insertion, with no sliding renewal. It lives
				// in the application cache, so every caller shares it.
				this.Context.Cache.Insert("CachedTime", ReturnValue, null, System.DateTime.Now.AddSeconds(10), System.TimeSpan.Zero);
			}
			else
				ReturnValue = this.Context.Cache["CachedTime"].ToString();
			return	ReturnValue;
		}
	}
}
