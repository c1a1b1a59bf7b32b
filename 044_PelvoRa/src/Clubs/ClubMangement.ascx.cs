/*
 * Lets a club's manager edit that club's settings, its five boards and the files in its folder, or
 * delete the club. The first request fills every control from the club info, the board list, the
 * skin list in the ClubSkinTypes app setting and the club's directory. It also keeps the five
 * board ids in view state. Commit writes the club and board changes and clears the club's cached
 * entries so that other pages reload them. Upload and delete work directly on files under
 * /Clubs/ClubsDir/clubId_<id>/ and keep the list box in step.
 */
namespace PelvoRa.Clubs
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Collections;
	using System.IO;
	using System.Configuration;
	using PelvoRa.Components;
	using MyWebLibs.Utilities;
	
	public abstract class ClubMangement : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Label lblSysop;
		protected System.Web.UI.WebControls.Label lblCreatedDate;
		protected System.Web.UI.WebControls.DropDownList drpdnlstClass;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstType;

		protected int _clubId;
        protected System.Web.UI.WebControls.TextBox txtBoardSubject01;
        protected System.Web.UI.WebControls.TextBox txtBoardSubject02;
        protected System.Web.UI.WebControls.TextBox txtBoardSubject03;
        protected System.Web.UI.WebControls.TextBox txtBoardSubject04;
        protected System.Web.UI.WebControls.TextBox txtBoardSubject05;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBoardType01;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBoardType02;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBoardType03;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBoardType04;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBoardType05;
        protected System.Web.UI.WebControls.Button btnCommit;
        protected System.Web.UI.WebControls.TextBox txtClubSubject;
        protected System.Web.UI.WebControls.TextBox txtClubIntorduction;
        protected System.Web.UI.WebControls.TextBox txtClubSkin;
        protected System.Web.UI.WebControls.TextBox txtViceSysops;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstSkinType;
        protected System.Web.UI.WebControls.TextBox txtSysopID;
        protected System.Web.UI.WebControls.ListBox lstboxClubFiles;
        protected System.Web.UI.WebControls.Button btnFileUpload;
        protected System.Web.UI.WebControls.Button btnFileDelete;
        protected System.Web.UI.HtmlControls.HtmlInputFile fileForUpload;
        protected System.Web.UI.WebControls.LinkButton lnkbtnRemoveClub;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 각 클럽을 구분하기 위해서는 반드시 필요하다.
			_clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);

			if ( ! IsPostBack )
			{
				ClubInfo clubInfo = ClubsUtil.GetClubInfo(this, _clubId);

				txtClubSubject.Text = clubInfo.subject;
				lblSysop.Text = clubInfo.sysopName + "(" + clubInfo.sysopId + ")";
				// The date is shown in Korean year, month and day form, for example 2000년 01월 02일.
				lblCreatedDate.Text = clubInfo.CreatedDate.ToString("yyyy년 MM월 dd일" );
				txtClubIntorduction.Text = clubInfo.introHtml;
				rdobtnlstType.SelectedIndex = clubInfo.publicType;
				txtViceSysops.Text = clubInfo.viceSysopId;
				txtClubSkin.Text = clubInfo.mainHtml;
				
				// 클럽의 종류를 불러온다.
				ClubsDB db = new ClubsDB();
				SqlDataReader reader = db.GetClubsClass();
				drpdnlstClass.DataSource = reader;
				drpdnlstClass.DataTextField = "Name";
				drpdnlstClass.DataValueField = "ID";
				drpdnlstClass.DataBind();
				reader.Close();
				// This selects the category whose ID equals the club's classId. If none matches,
				// the list keeps its default selection.
				foreach ( ListItem items in drpdnlstClass.Items )
				{
					if ( Convert.ToInt32(items.Value) == clubInfo.classId )
					{
						items.Selected = true;
						break;
					}
				}

				// 게시판 이름과 게시판 형식을 불러온다.
				Hashtable boardIdList = new Hashtable();

				// The reader is read exactly five times, so the club is expected to have at least
				// five boards in the order GetBoardList returns. Only the first five are shown.
				SqlDataReader reader2 = db.GetBoardList(_clubId);
				reader2.Read();
				txtBoardSubject01.Text = reader2["Subject"].ToString();
				rdobtnlstBoardType01.SelectedIndex = (byte)reader2["Type"];
				boardIdList.Add("txtBoardSubject01", (int) reader2["ID"]);
				
				reader2.Read();
				txtBoardSubject02.Text = reader2["Subject"].ToString();
				rdobtnlstBoardType02.SelectedIndex = (byte)reader2["Type"];
				boardIdList.Add("txtBoardSubject02", (int) reader2["ID"]);

				reader2.Read();
				txtBoardSubject03.Text = reader2["Subject"].ToString();
				rdobtnlstBoardType03.SelectedIndex = (byte)reader2["Type"];
				boardIdList.Add("txtBoardSubject03", (int) reader2["ID"]);

				reader2.Read();
				txtBoardSubject04.Text = reader2["Subject"].ToString();
				rdobtnlstBoardType04.SelectedIndex = (byte)reader2["Type"];
				boardIdList.Add("txtBoardSubject04", (int) reader2["ID"]);

				reader2.Read();
				txtBoardSubject05.Text = reader2["Subject"].ToString();
				rdobtnlstBoardType05.SelectedIndex = (byte)reader2["Type"];
				boardIdList.Add("txtBoardSubject05", (int) reader2["ID"]);
				reader2.Close();

				// The board ids are keyed by the name of the textbox that shows each subject, so
				// Commit can match each edited subject and type to the right board id.
				ViewState["boardIdList"] = boardIdList;

				// 클럽 스킨의 종류를 불러온다.

				if ( clubInfo.skinType == 0 )
					rdobtnlstSkinType.Items[0].Selected = true;

				// Each entry separated by ';' has the form name=value, and only the part before
				// '=' is shown. The items get values 1, 2, 3 and so on in setting order.
				string[] skins = ConfigurationSettings.AppSettings["ClubSkinTypes"].Split(';');
				int i = 1;
				foreach ( string skin in skins )
				{
					string[] skinTypeAndName = skin.Split('=');
					ListItem item = new ListItem(skinTypeAndName[0], i.ToString());

                    // Post-increment compares first and then advances. For "A=x;B=y" with skinType
                    // 2, A gets value 1 and is not selected, and B gets value 2 and is selected.
                    if ((i++) == clubInfo.skinType) item.Selected = true;

					rdobtnlstSkinType.Items.Add(item);
				}

				// 시삽계정을 불러온다.
				txtSysopID.Text = clubInfo.sysopId;

				// 클럽의 파일들을 불러온다.
				string workDir = this.Page.MapPath("/Clubs/ClubsDir/clubId_" + _clubId + "/");
				// The club's folder is created on first view, so listing it, and uploading later,
				// never fails because it is missing.
				if ( ! Directory.Exists(workDir) )
					Directory.CreateDirectory(workDir);
				string[] clubFilesList = Directory.GetFiles(workDir);
				
				foreach ( string file in clubFilesList )
				{
					string filename =  Path.GetFileName(file);
					// Each list item shows the bare file name and carries the full server path as
					// its value. The delete handler removes the file at that path.
					lstboxClubFiles.Items.Add(new ListItem(filename, file));
				}

				// Multipart encoding is required so that fileForUpload's content reaches the
				// server on upload.
				Form.Enctype = "multipart/form-data";
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnCommit.Click += new System.EventHandler(this.btnCommit_Click);
			this.btnFileUpload.Click += new System.EventHandler(this.btnFileUpload_Click);
			this.btnFileDelete.Click += new System.EventHandler(this.btnFileDelete_Click);
			this.lnkbtnRemoveClub.Click += new System.EventHandler(this.lnkbtnRemoveClub_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void btnCommit_Click(object sender, System.EventArgs e)
		{
			// 관리자가 선택한 것들을 각 컨트롤들로 부터 읽어들인다.
			// 선택한 것들 : 클럽서브메인에서 보여질 페이지를 구성하는 항목 - 클럽이름, 시스템 명, 부시스템 명, 소개글, 클럽 서브메인 형태
            // 선택한 것들 : 게시판의 이름
            // 선택한 것들 : 클럽의 형태

			string cacheKey = "objClub_" + _clubId;

			// 처음에 클럽의 정보를 읽어온다.
			ClubInfo clubInfo = ClubsUtil.GetClubInfo(this, _clubId);
			
			ClubsDB db = new ClubsDB();
			// The skin type is saved as the selected index. It equals the configured values only
			// when the list holds exactly one item ahead of the configured skins.
			db.UpdateClub(_clubId, txtClubSubject.Text, Convert.ToInt32(drpdnlstClass.SelectedItem.Value), (byte)rdobtnlstType.SelectedIndex,
				txtSysopID.Text, txtViceSysops.Text, txtClubIntorduction.Text, txtClubSkin.Text,
				(byte)rdobtnlstSkinType.SelectedIndex);
			
			// This depends on the ids that the first request put into view state.
			Hashtable boardIdList = (Hashtable) ViewState["boardIdList"];
			db.UpdateBoardNameAndType((int) boardIdList["txtBoardSubject01"],
				txtBoardSubject01.Text, (byte) rdobtnlstBoardType01.SelectedIndex);
			db.UpdateBoardNameAndType((int) boardIdList["txtBoardSubject02"],
				txtBoardSubject02.Text, (byte) rdobtnlstBoardType02.SelectedIndex);
			db.UpdateBoardNameAndType((int) boardIdList["txtBoardSubject03"],
				txtBoardSubject03.Text, (byte) rdobtnlstBoardType03.SelectedIndex);
			db.UpdateBoardNameAndType((int) boardIdList["txtBoardSubject04"],
				txtBoardSubject04.Text, (byte) rdobtnlstBoardType04.SelectedIndex);
			db.UpdateBoardNameAndType((int) boardIdList["txtBoardSubject05"],
				txtBoardSubject05.Text, (byte) rdobtnlstBoardType05.SelectedIndex);

			// The club's cached entry is dropped so that ClubsUtil.GetClubInfo reloads it on the
			// next request.
			RemoveObjectCache(cacheKey);

			// 게시판 캐시 이름과 관련 내용을 지운다.
			SqlDataReader dataReader = db.GetBoardList(_clubId);
			while ( dataReader.Read() )
			{
				// Column 0 of the board list is taken as the board id. Removing
				// "BoardClubTableInfo" plus that id makes ClubWrite reload each board's settings.
				int boardId = dataReader.GetInt32(0);
				RemoveObjectCache("BoardClubTableInfo" + boardId);
			}
			dataReader.Close();

			Response.Redirect(GetLink("클럽메인"));
		}

		private void btnFileUpload_Click(object sender, System.EventArgs e)
		{
			string userID = Page.User.Identity.Name;

			string newImage = fileForUpload.PostedFile.FileName;
			// An empty posted file name means no file was chosen.
			if ( newImage.Trim() == String.Empty ) // 비어있는 것인지 검사하는 알고리즘
			{
				CommonMethods.PrintMsgBack("업로드할 파일을 선택하세요.");
				return;
			}
			
			// Some browsers send a full client path, so only the part after the last '\' or '/' is
			// kept. For example, "C:\a\b.png" becomes "b.png".
			int fileIndex = newImage.LastIndexOfAny(new char[] {'\\', '/'});
			if ( fileIndex >= 0 )
			{
				newImage = newImage.Substring(fileIndex + 1);
			}

			// 서버가 실행하는 형식의 파일은 올릴 수 없다.
			string[] serverFileTypes = { ".aspx", ".asmx", ".ashx", ".asax", ".ascx", ".axd", ".asp", ".asa", ".config",
				".master", ".svc", ".rem", ".soap", ".cshtml", ".vbhtml", ".shtml", ".shtm", ".stm", ".cer" };
			// Trailing dots and spaces are trimmed and the case is lowered before the extension is
			// checked. For example, "x.ASPX. " yields ".aspx" and is rejected.
			if ( Array.IndexOf(serverFileTypes, Path.GetExtension(newImage.TrimEnd('.', ' ')).ToLower()) >= 0 )
			{
				CommonMethods.PrintMsgBack("업로드할 수 없는 파일 형식입니다.");
				return;
			}

			// Duplicate names are checked against the listed files without regard to case.
			foreach ( ListItem item in lstboxClubFiles.Items )
			{
				if ( newImage.ToLower() == item.Text.ToLower() )
				{
					CommonMethods.PrintMsgBack("동일한 이를을 가진 파일을 두개이상 선택할 수 없습니다.");
					return;
				}
			}

			// 이미지를 파일 형태로 저장합니다.
			string workDir = HttpContext.Current.Server.MapPath("/Clubs/ClubsDir/clubId_" + _clubId + "/");
			if ( ! Directory.Exists(workDir) )
				Directory.CreateDirectory(workDir);
			
			// The file is saved under its bare name in the club's folder and then added to the
			// list with its full path.
			fileForUpload.PostedFile.SaveAs(workDir + newImage);
			
			lstboxClubFiles.Items.Add(new ListItem(newImage, workDir + newImage));
		}

		private void btnFileDelete_Click(object sender, System.EventArgs e)
		{
			// Nothing happens unless a file is selected.
			if ( lstboxClubFiles.SelectedIndex >= 0 )
			{
				string userID = Page.User.Identity.Name;
				
				// 파일을 삭제한다.
				File.Delete(lstboxClubFiles.SelectedItem.Value);

				// 파일을 리스트에서 뺀다.
				lstboxClubFiles.Items.RemoveAt(lstboxClubFiles.SelectedIndex);
			}
		}

		private void lnkbtnRemoveClub_Click(object sender, System.EventArgs e)
		{
			ClubsDB db = new ClubsDB();
			int remove = db.RemoveClub(_clubId);

			// -1 from RemoveClub shows a server error message. Any other result shows a success
			// message and opens the club main page in the same window.
			if ( remove == -1 )
				CommonMethods.PrintMsgBack("서버에러!");
			else
				CommonMethods.PrintMsgRedirectTarget("클럽을 삭제하였습니다.", GetLink("클럽메인"), "_self");
		}
	}
}
