/*
 * Shows a month calendar in which each day carries a hover popup with that day's plan and a click
 * that opens the plan-entry page for the date. At the calendar's PreRender, the visible month's
 * rows are loaded into two parallel arrays. Each DayRender call, which happens during rendering,
 * then looks up its date in those arrays to build the popup and mark days that have an entry.
 * PreRender also stores the shown month in a hidden field and emits a script that points a client
 * variable at it.
 */
namespace PelvoRa.MyPage
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using PelvoRa.Components;

	/// <summary>
	///		DailyPlanCalendar에 대한 요약 설명입니다.
	/// </summary>
	public abstract class DailyPlanCalendar : System.Web.UI.UserControl
	{
		protected HtmlInputHidden hiddenCurentPageIdentity;
		
		protected Calendar calDailyPlan;
		

		/// <summary>
		/// Parallel arrays: rtNote[i] is the note for rtDate[i]. Slots left unfilled keep the
		/// default DateTime, which matches no shown day.
		/// </summary>
		DateTime[] rtDate = new DateTime[43];
		string[] rtNote = new string[43];

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
				calDailyPlan.VisibleDate = DateTime.Today;
		}

		private void LoadMonthData(string userId,DateTime dtDate)
		{
			MyPageDB myPage = new MyPageDB();
			SqlDataReader reader = myPage.ReadMonthList(userId,dtDate);
			int i = 0;
			rtDate.Initialize();
			rtNote.Initialize();

			try
			{
				while(reader.Read())
				{
					// Column 1 holds the date and column 2 holds the note, which may be NULL.
					rtDate[i] = reader.GetDateTime(1);
					if(!reader.IsDBNull(2))
						rtNote[i] = reader.GetString(2);
					else
						rtNote[i] = null;
					i++;
				}
			}
			finally
			{
				reader.Close();
			}
		}

		protected override void OnInit(EventArgs e)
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
			this.calDailyPlan.DayRender += new System.Web.UI.WebControls.DayRenderEventHandler(this.calDailyPlan_DayRender);
			this.calDailyPlan.PreRender += new EventHandler(calDailyPlan_PreRender);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void calDailyPlan_DayRender(object sender, DayRenderEventArgs e)
		{
			// An index of -1 means no row exists for the date. A row with a null note leaves note
			// empty, so that cell shows no text but is still marked as having a plan.
			int index = Array.IndexOf(rtDate,e.Day.Date);
			string note ="" ;
			if(index != -1)
			{
				if(rtNote[index] != null)
					note = e.Day.Date.ToString("yyyy-MM-dd") + "<br><br>"+HttpUtility.HtmlEncode(rtNote[index]).Replace("\n","<br>");

			}
			else
				note = "일정 없음";

			string tag1 ;

			// The MMdd suffix ties the two divs together; for March 15, disp_div_0315 pairs with
			// hidden_div_0315, so showHide('0315') can find the popup.
			tag1 = "<div id=\"disp_div_" + e.Day.Date.ToString("MMdd")+
				"\" style=\"width:100%; height:100%;\" onmouseover=\"javascript:makeCursorHand(this);showHide('" +
                e.Day.Date.ToString("MMdd") + "')\" onmouseout=\"javascript:showHide(0)\">" ;

			
			// AddAt(0) puts the opening div before the existing day content, and the later Add
			// closes it after that content, wrapping the cell.
			e.Cell.Controls.AddAt(0, new LiteralControl(tag1));

			tag1 = "</div><div id=\"hidden_div_"+e.Day.Date.ToString("MMdd")+ "\" style=\"display:none\">" + note + "</div>";

			e.Cell.Controls.Add(new LiteralControl(tag1));

			if(note != "일정 없음")
				e.Cell.CssClass = "planExist";

			// The cell click passes the date as yyyy-MM-dd text to OpenDailyPlanInut, and return
			// false stops the click from going further.
			e.Cell.Attributes["onclick"] = "OpenDailyPlanInut('" + e.Day.Date.ToString("yyyy-MM-dd") + "');return false;";

			
		}

		private void calDailyPlan_PreRender(object sender, EventArgs e)
		{
			LoadMonthData(Page.User.Identity.Name,calDailyPlan.VisibleDate);

			// Stores the shown month as yyyy-MM text; the script below assigns this field to the
			// client variable hiddenIdentity.
			hiddenCurentPageIdentity.Value = calDailyPlan.VisibleDate.ToString("yyyy-MM");

			string script = @"
<script language=javascript>
<!--
		hiddenIdentity = document.getElementById(""{0}"");
//-->
</script>
			";


			// The rendered ClientID is substituted because the element's id includes its
			// naming-container prefixes.
			script = String.Format(script,hiddenCurentPageIdentity.ClientID);
			Page.RegisterStartupScript("_myPageMailHiddenValueSetup", script);

		}


	}
}
