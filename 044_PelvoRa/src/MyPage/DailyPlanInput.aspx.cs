/*
 * Serves the page that edits one day's plan note. The first load parses the date from the query,
 * shows any stored note, and keeps the date and a caller identity in view state. Save writes the
 * note and emits a script that gives the opener the rendered note text and the day's MMdd key.
 * Delete removes the entry and, when exactly one row was removed, emits a matching script that
 * tells the opener to clear that day.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;
using MyWebLibs.ServerControls;

namespace PelvoRa.MyPage
{
	/// <summary>
	///		DailyPlanInput에 대한 요약 설명입니다.
	/// </summary>
	public class DailyPlanInput : System.Web.UI.Page
	{
		protected Button btnSave;
		
		protected System.Web.UI.WebControls.Label lblDate;
		
		protected System.Web.UI.HtmlControls.HtmlTextArea txtNote;
		
		protected MyValidationSummry MyValidationSummry1;
		
		protected Button btnDelete;
		
		protected RequiredFieldValidator RequiredFieldValidator1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{
				string day = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["date"],"");
				string identity = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["identity"],"");

				// The date parameter is expected as year-month-day text split on hyphens. A
				// missing part or a non-numeric part makes the indexing or the conversion throw.
				string[] aDayInfo = day.Split('-');
				DateTime dDate = new DateTime(Convert.ToInt32(aDayInfo[0]),Convert.ToInt32(aDayInfo[1]),Convert.ToInt32(aDayInfo[2]));

				lblDate.Text = dDate.ToString("yyyy년 MM월 dd일 ");

				ViewState["inputDate"] = dDate;
				// Backslashes, double quotes and "</" are escaped and line breaks are flattened,
				// so the value can later sit inside a double-quoted string in the startup script
				// without closing it or the script block.
				ViewState["identity"] = identity.Replace("\\","\\\\").Replace("\"","\\\"").Replace("</","<\\/").Replace("\r"," ").Replace("\n"," ");

				string loginID = this.Page.User.Identity.Name;

				MyPageDB db = new MyPageDB();
				SqlDataReader reader = db.GetDateContent(loginID,dDate);

				// A returned row means an entry exists for that date, so its note is loaded and
				// Delete is made visible.
				if(reader.Read())
				{
					txtNote.Value = reader["rtNote"].ToString();
					btnDelete.Visible = true;
				}
				reader.Close();

			}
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
		///		디자이너 지원에 필요한 메서드입니다. 
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			string loginID = this.Page.User.Identity.Name;
			// The date comes from view state, set on the first load, and not from the posted
			// request.
			DateTime dtDate = Convert.ToDateTime(ViewState["inputDate"]);

			MyPageDB db = new MyPageDB();
			db.EnterContent(loginID,dtDate,txtNote.Value);

			string script = @"
<script language=javascript>
<!--
	openerIdentity = ""{0}"";
	dailyPlanNote =""{1}"";
	destObjKey = ""{2}"";
	SetOpener(true);
//-->
</script>
			";

			// The note is HTML-encoded first and then escaped for the JavaScript string.
			// Backslashes are doubled before quotes are escaped, so the added backslashes are not
			// doubled again. Carriage returns become spaces and newlines become <br>, matching the
			// popup markup that DailyPlanCalendar builds.
			string noteText = dtDate.ToString("yyyy-MM-dd") + "<br><br>" + Server.HtmlEncode(txtNote.Value);
			noteText = noteText.Replace("\\","\\\\").Replace("\"","\\\"").Replace("</","<\\/");
			noteText = noteText.Replace('\r',' ');
			noteText = noteText.Replace("\n","<br>");

			// Slot {2} receives the MMdd key, the same suffix the calendar uses in its div ids.
			script = String.Format(script,ViewState["identity"].ToString(),noteText,dtDate.ToString("MMdd"));
			Page.RegisterStartupScript("_dailyPlanInputScript", script);
		}

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			string loginID = Page.User.Identity.Name;
			MyPageDB db = new MyPageDB();
			int effectedRow = db.DeleteDate(loginID,Convert.ToDateTime(ViewState["inputDate"]));

			// Only a result of exactly one deleted row emits the opener script; any other count
			// posts back with no script.
			if(effectedRow == 1)
			{
				string script = @"
<script language=javascript>
<!--
	openerIdentity = ""{0}"";
	destObjKey = ""{1}"";
	SetOpener(false);
//-->
</script>
			";

				DateTime dtDate = Convert.ToDateTime(ViewState["inputDate"]);
                
				script = String.Format(script,ViewState["identity"].ToString(),dtDate.ToString("MMdd"));
				Page.RegisterStartupScript("_dailyPlanInputScript", script);
			}
		}
	}
}
