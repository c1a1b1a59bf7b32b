using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa.NewStudy.DownloadBoard
{
	/// <summary>
	///		DownloadEdit에 대한 요약 설명입니다.
	/// </summary>
	public abstract class DownloadEdit : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DropDownList ddlistCategory;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnLanguage;
		protected System.Web.UI.WebControls.TextBox txtDescription;
		protected System.Web.UI.HtmlControls.HtmlInputText txtSubject;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.HtmlControls.HtmlSelect selTarget;
		protected System.Web.UI.WebControls.Button btnOk;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.HtmlControls.HtmlInputFile filUpload;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if (! IsPostBack)
			{
				//WebForm 의 Enctype를 수정하여 파일업로드가 가능할 수 있도록 한다.
				Form.Enctype = "multipart/form-data";

				//게시판에 등록되어진 카테고리 리스트를 불러온다.
				//Cache에서 CategoryAspDotNetDataSet.
				DataSet ds = (DataSet)GetObjectFromCache("CategoryAspDotNetDS");
				if (ds == null)
				{
					PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
					ds = DownloadDB.CategoryList();
					SetObjectToCache("CategoryAspDotNetDS", ds, 30);
				}
				DataView myDataView =  ds.Copy().Tables["CategoryAspDotNet"].DefaultView;
				//카테고리에 보이지 않는, 3차원 구조체의 바탕인, 가 카테고리를 지운다.
				myDataView.Delete(0);
				ddlistCategory.DataSource = myDataView;
				ddlistCategory.DataTextField = "anCategory";
				ddlistCategory.DataValueField = "anID";
				ddlistCategory.DataBind();
				ddlistCategory.SelectedIndex = 0; 
				//업로드 내용
				int id = Convert.ToInt32(Request.QueryString["id"]);
				//DownloadDataSet 는 WebForm 이 다른페이지가 되면 소멸한다.
				//그러므로 DataSet 을 캐쉬에 저장하여 PostBack 이 일어나지 않은
				//상황 에 따른 내용을 사용할 수 있도록 한다. 그러나 캐쉬는 메모리의 여유가 부족하면
				//바로 소멸한다. 이야기인 즉슨 참조가 끊어졌다는 것이다.
				PelvoRa.TypedDataSet.DownloadDS DownloadDS = (PelvoRa.TypedDataSet.DownloadDS) GetObjectFromCache("DownloadDS");
				if (DownloadDS == null)
				{
					//검색 할 내용으로 데이터를 채운다.
					PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
					DownloadDS = DownloadDB.CreateDownloadDS();
					SetObjectToCache("DownloadDS", DownloadDS, 30);
				}
				//채워진 내용을 읽어들인다.
				PelvoRa.TypedDataSet.DownloadDS.DownloadBoardRow drw =  DownloadDS.DownloadBoard.FindBydnID(id);
				//읽어들인 DownloadDataRow 로 컨트롤을 채운다.
				txtSubject.Value =  drw.dnSubject.ToString();
				txtDescription.Text = drw.dnDescription;
				selTarget.SelectedIndex = Convert.ToInt32(drw.dnTarget);
				rdobtnLanguage.SelectedIndex = Convert.ToInt32(drw.dnLanguage);
				ddlistCategory.SelectedIndex =Convert.ToInt32(drw.dnCategory);
			}
				//수정버튼을 누를때 처리
			else
			{
				Page.Validate();
				if(! Page.IsValid)
					MyWebLibs.Utilities.CommonMethods.PrintMsgBack("페이지 정보를 정확히 기록하셔야 합니다.");
			}
		}

		#region 웹 폼 디자이너에서 생성한 코드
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
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnOk_Click(object sender, System.EventArgs e)
		{
			//Cache : 에 DS를 살린다. 없을 경우 새로만든다.
			PelvoRa.TypedDataSet.DownloadDS DownloadDS = (PelvoRa.TypedDataSet.DownloadDS) GetObjectFromCache("DownloadDS");
			if (DownloadDS == null)
			{
				PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
				DownloadDS = DownloadDB.CreateDownloadDS();
				SetObjectToCache("DownloadDS", DownloadDS, 30);
			}
			//기록

			//페이지에 기록된 내용을 수집한다.
			//Byte 형
			byte category = Convert.ToByte(ddlistCategory.SelectedIndex);
			byte language =  Convert.ToByte(rdobtnLanguage.SelectedIndex);
			byte target = Convert.ToByte(selTarget.SelectedIndex);
			//String 형
			string description = txtDescription.Text;
			string subject = txtSubject.Value;
			string UploadedFileID = "";
			//Int32 형.
			UploadedFileID = Request.Params["id"];
			//작성자 본인의 게시물만 수정할 수 있다.
			PelvoRa.TypedDataSet.DownloadDS.DownloadBoardRow drw = DownloadDS.DownloadBoard.FindBydnID(Convert.ToInt32(UploadedFileID));
			if (drw == null || drw.dnWriterID.Trim() != this.Page.User.Identity.Name)
			{
				MyWebLibs.Utilities.CommonMethods.PrintMsgBack("수정 권한이 없습니다.");
				return;
			}
			int beforeRowCount = DownloadDS.DownloadBoard.Rows.Count;
			PelvoRa.Components.DownloadDB DownloadDB2 = new PelvoRa.Components.DownloadDB();
			DownloadDB2.UpdateUpload(Convert.ToInt32(UploadedFileID), DownloadDS, filUpload.PostedFile, category, language, description, subject, target);
			int afterRowCount = DownloadDS.DownloadBoard.Rows.Count;
			Response.Redirect(GetLink("자료실리스트"));
		}
	}
}
