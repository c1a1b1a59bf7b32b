/*
 * Provides the ASP.NET application class, whose application and session lifecycle handlers are all
 * empty. It therefore adds no behavior beyond the HttpApplication defaults.
 */
using System;

namespace WebServices
{
	/// <summary>
	/// Global에 대한 요약 설명입니다.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		public Global()
		{
			InitializeComponent();
		}	
		
		/// <summary>
		/// The runtime binds these handlers by their Application_ and Session_ name prefixes, so
		/// renaming one silently unhooks it.
		/// </summary>
		protected void Application_Start(Object sender, EventArgs e)
		{

		}
 
		protected void Session_Start(Object sender, EventArgs e)
		{

		}

		protected void Application_BeginRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_EndRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_AuthenticateRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_Error(Object sender, EventArgs e)
		{

		}

		/// <summary>
		/// Raised only for in-process session state.
		/// </summary>
		protected void Session_End(Object sender, EventArgs e)
		{

		}

		protected void Application_End(Object sender, EventArgs e)
		{

		}
		#region 구성 요소 디자이너에서 생성한 코드 
		
		private void InitializeComponent()
		{    
		}
		#endregion
	}
}
