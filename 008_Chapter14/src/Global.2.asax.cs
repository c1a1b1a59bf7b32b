/*
 * Subclasses the Ex01 application class, so that class's event logging still runs, and adds a
 * handler named for a LogEvent module's EndRequest event that writes a line into the response.
 */
using System;
using System.Web;
using System.Web.SessionState;

namespace Chapter14
{
	public class Global : Chapter14.Ex01.Global
	{
		protected void LogEvent_EndRequest(object sender, EventArgs e)
		{				
			Response.Write("LogEvent_EndRequest : Global.aspx 안에서<br>");
		}

		#region Web Form 디자이너에서 생성한 코드
		private void InitializeComponent()
		{    
		}
		#endregion
	}
}
