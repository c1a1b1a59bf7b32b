namespace Chapter19.Ex01
{
	using System;
	using System.ComponentModel;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Chap19_Ex01에 대한 요약 설명입니다.
	/// </summary>
	public class Chap19_Ex01 : System.Web.UI.Page
	{
		/// <summary>
		/// Public or protected, so data-binding expressions in the page markup can read it.
		/// </summary>
		public string publicVariable = "Public 변수 값";

		public string PublicProperty
		{
			get { return "Public 속성 값"; }
		}
	
		protected Button Button1;
		protected TextBox TextBox1;
		protected Label Label1;
		protected Label Label2;
		protected Button Button2;

		/// <summary>
		/// Binds nothing on load, so the data-binding expressions on this page stay unevaluated
		/// until Button1 is clicked.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
		}

		protected string GetString()
		{
			return "GetString()의 반환 값";
		}
		
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form Designer에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		디자이너 지원에 필요한 메소드입니다.
		///		이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Page.DataBind binds the page and every child control, so all data-binding expressions on
		/// the page are evaluated here in one pass.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			Page.DataBind();		
		}		
	}
}
