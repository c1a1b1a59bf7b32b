/*
 * Lets a signed-in user post a new file to the download board, with a category, a language, a
 * target, a subject, a description and the file itself. On first load it fills the category
 * drop-down from a category DataSet kept in the module cache. On postback it validates the page
 * first. The OK click gets or builds the cached typed DataSet and looks up the poster's display
 * name. It then passes the posted file and fields to DownloadDB.AddNewUpload and redirects to the
 * list page.
 */
namespace PelvoRa.NewStudy.DownloadBoard
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Web.UI;

	public abstract class DownloadWrite : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Button btnOk;
		protected System.Web.UI.WebControls.DropDownList ddlistCategory;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnLanguage;
		protected System.Web.UI.WebControls.TextBox txtDescription;
		protected System.Web.UI.HtmlControls.HtmlInputText txtSubject;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.HtmlControls.HtmlSelect selTarget;
		protected System.Web.UI.HtmlControls.HtmlInputFile filUpload;

		private void Page_Load( object sender , System.EventArgs e )
		{
			// Put user code to initialize the page here
			if ( IsPostBack ) Page.Validate();
			// Validate must run before the IsValid check in the else branch, because ASP.NET
			// throws if IsValid is read before validation has happened.
			if ( !IsPostBack )
			{
				// Multipart encoding lets filUpload carry the file content in the postback.
				Form.Enctype = "multipart/form-data";

				// 카테고리 리스트를 생성한다.
				DataSet ds = ( DataSet ) GetObjectFromCache( "CategoryAspDotNetDS" );
				if ( ds == null )
				{
					PelvoRa.Components.DownloadDB downloadDB = new PelvoRa.Components.DownloadDB();
					ds = downloadDB.CategoryList();
					SetObjectToCache( "CategoryAspDotNetDS" , ds , 30 );
				}

				// Copying the DataSet means the row removal below changes only this copy, so the
				// cached category list stays whole for later requests.
				DataView dv = ds.Copy().Tables["CategoryAspDotNet"].DefaultView;
				// Drops the table's first row from the list, so drop-down position 0 is the
				// table's second row.
				dv.Delete(0);
				this.ddlistCategory.DataSource = dv;
				this.ddlistCategory.DataTextField = "anCategory";
				this.ddlistCategory.DataValueField = "anID";
				this.ddlistCategory.DataBind();
				this.ddlistCategory.SelectedIndex = 0;
			}
			else if ( !this.Page.IsValid )
				MyWebLibs.Utilities.CommonMethods.PrintMsgBack("페이지 정보를 정확히 기록하셔야 합니다.");
		}

		#region Web Form 디자이너에서 생성한 코드
		protected override void OnInit( EventArgs e )
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit( e );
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

		private void btnOk_Click( object sender , System.EventArgs e )
		{
			// tableInfo
			PelvoRa.TypedDataSet.DownloadDS downloadDS = ( PelvoRa.TypedDataSet.DownloadDS ) GetObjectFromCache( "DownloadDS" );
			if ( downloadDS == null )
			{
				PelvoRa.Components.DownloadDB downloadDB = new PelvoRa.Components.DownloadDB();
				downloadDS = downloadDB.CreateDownloadDS();
				SetObjectToCache( "DownloadDS" , downloadDS , 30 );
			}
			// Category, language and target are sent as the zero-based positions of the
			// selections, not as their item values.
			byte category = Convert.ToByte(this.ddlistCategory.SelectedIndex);
			byte language = Convert.ToByte(this.rdobtnLanguage.SelectedIndex);
			byte target = Convert.ToByte(this.selTarget.SelectedIndex);
			string description = this.txtDescription.Text;
			string subject = this.txtSubject.Value;
			UsersDB usersDB = new UsersDB();
			// The Name column of the row read here becomes the display name stored with the
			// upload, alongside the login name.
			SqlDataReader dr = usersDB.GetSingleUser( this.Page.User.Identity.Name );
			dr.Read();
			string userName = this.Page.User.Identity.Name;
			string effectiveName = dr["Name"].ToString();
			int	beforeCount = downloadDS.DownloadBoard.Rows.Count;

			PelvoRa.Components.DownloadDB downloadDB2 = new PelvoRa.Components.DownloadDB();
			downloadDB2.AddNewUpload( downloadDS , filUpload.PostedFile , category , language , description , subject , userName , effectiveName , target );

			int afterCount = downloadDS.DownloadBoard.Rows.Count;

			Response.Redirect( GetLink("자료실리스트") );
		}
	}
}
