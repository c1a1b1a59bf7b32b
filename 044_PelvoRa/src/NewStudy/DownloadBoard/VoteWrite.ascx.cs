/*
 * Shows the subject of one download-board post with a radio list of choices and records a vote for
 * it. On first load the post is found by the id query value in the cached or newly built typed
 * DataSet. Its subject is bound, and the id and list page are stored in ViewState. The vote click
 * reads them back, passes the chosen item's value to DownloadDB.AddVote and redirects to the list
 * at the saved page.
 */
namespace PelvoRa.NewStudy.DownloadBoard
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using DataListRepeat4;
	using System.Web.Security;
	using System.Web.UI;

	public abstract class VoteWrite : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.Button btnVote;
	
		/// <summary>
		/// Filled before DataBind on first load only; postbacks leave it empty.
		/// </summary>
		protected string _subject;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//첨자시 tableInformation을 얻어온다.
			PelvoRa.TypedDataSet.DownloadDS downloadDS = (PelvoRa.TypedDataSet.DownloadDS)GetObjectFromCache("DownloadDS");
			if (downloadDS==null){
				PelvoRa.Components.DownloadDB downloadDB = new PelvoRa.Components.DownloadDB();
				downloadDS = downloadDB.CreateDownloadDS();
			}
			// Put user code to initialize the page here
			if (!IsPostBack){
				int dnID = MyWebLibs.Utilities.CommonMethods.RequestInt(Request.QueryString["id"] , -1);
				string pp = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.QueryString["page"] , "");	
				PelvoRa.TypedDataSet.DownloadDS.DownloadBoardRow row = downloadDS.DownloadBoard.FindBydnID(dnID);
				this._subject = row.dnSubject;
				DataBind();
				// The id and page survive into the postback through ViewState, since the click
				// handler does not reread the query string.
				this.ViewState["dnID"] = dnID;
				this.ViewState["page"] = pp;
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
		/// 디자이너 지원에 필요한 메서드입니다. 
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnVote.Click += new System.EventHandler(this.btnVote_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnVote_Click(object sender, System.EventArgs e){	
			//첨자시 tableInformation을 얻어온다.
			PelvoRa.TypedDataSet.DownloadDS downloadDS = (PelvoRa.TypedDataSet.DownloadDS)GetObjectFromCache("DownloadDS");
			if (downloadDS==null){
				PelvoRa.Components.DownloadDB downloadDB = new PelvoRa.Components.DownloadDB();
				downloadDS = downloadDB.CreateDownloadDS();
			}
			string userName = "";
			int dnID = (int)this.ViewState["dnID"];
			
			PelvoRa.Components.DownloadDB downloadDB2 = new PelvoRa.Components.DownloadDB();
			// SelectedItem is null when no choice is ticked, and the chosen item's Value is what
			// goes to AddVote.
			downloadDB2.AddVote(downloadDS ,dnID , RadioButtonList1.SelectedItem.Value, userName);
			string pp = (string)this.ViewState["page"];
			// Appending the saved page returns the user to the same page of the list.
			Response.Redirect(this.GetLink("자료실리스트") + "&page=" + pp);
		}
		
		
	}
}
