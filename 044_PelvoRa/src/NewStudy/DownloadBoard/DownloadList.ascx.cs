/*
 * Lists download-board posts one page at a time, with an optional subject search, category filter
 * and sort order, and restores that state from request parameters when the user comes back from a
 * post. On the first request Page_Load applies the page, ppr, category, sort and word values to
 * the controls, loads the categories through a 30-unit cache, calls btnSearch_Click to copy the
 * filters into ViewState, then binds and fills the page drop-down. On postbacks the event handlers
 * only change the grid's page index, the page size or the ViewState filters. Page_PreRender then
 * calls BindData after they have run. BindData reads the cached DownloadDS, builds a Select filter
 * and sort from ViewState, binds the current page as ContentData items and rebuilds _curentParams.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections;

namespace PelvoRa.NewStudy.DownloadBoard
{
	/// <summary>
	///		DownloadList에 대한 요약 설명입니다.
	/// </summary>
	public abstract class DownloadList : PortalModuleControlEx
	{
		/// <summary>
		/// Rebuilt by every BindData in the same form Page_Load reads back, e.g.
		/// "page=2&amp;ppr=1&amp;category=3&amp;sort=0&amp;word=abc"; ppr, category and sort are
		/// drop-down indexes, not values.
		/// </summary>
		protected string _curentParams = "";
		protected MyWebLibs.ServerControls.PagerSkinGrid DownloadGrid;
		protected System.Web.UI.WebControls.Label lblSearchedCount;
		protected System.Web.UI.WebControls.DropDownList drpdnlstPagePerCount;
		protected System.Web.UI.WebControls.DropDownList drpdnlstPage;
		protected System.Web.UI.WebControls.PlaceHolder plhdlPager;
		protected System.Web.UI.WebControls.HyperLink hyplnkUpload;
		protected System.Web.UI.WebControls.DropDownList drpdnlstCategory;
		protected System.Web.UI.WebControls.DropDownList drpdnlstSort;
		protected System.Web.UI.WebControls.Button btnSearch;
		protected System.Web.UI.WebControls.TextBox txtSearchWord;
		protected System.Web.UI.WebControls.DataList DownloadContent;

		#region PageEvent
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				// 다시 리스트 화면으로 돌아갔을때 상태를 되돌린다
				int page  = MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["page"],0);
				int ppr = MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["ppr"],0);
				int category = MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["category"],0);
				int sort =  MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["sort"],0);
				string word =  MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["word"],"");
				DownloadGrid.CurrentPageIndex = page;
				drpdnlstPagePerCount.SelectedIndex = ppr;
				drpdnlstSort.SelectedIndex = sort;
				txtSearchWord.Text = word;
				// The page size is the selected item's value, so ppr is an index into
				// drpdnlstPagePerCount, not a size.
				DownloadGrid.PageSize = Convert.ToInt32(drpdnlstPagePerCount.SelectedItem.Value);
				//게시물 카테고리 리스트를 채운다.
				//Cache에서 CategoryAspDotNetDataSet.
				DataSet ds = (DataSet)GetObjectFromCache("CategoryAspDotNetDS");
				if (ds == null)
				{
					PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
					ds = DownloadDB.CategoryList();
					SetObjectToCache("CategoryAspDotNetDS", ds, 30);
				}
				// All categories are bound here; index 0 means no category filter, as
				// btnSearch_Click treats it.
				drpdnlstCategory.DataSource = ds.Tables["CategoryAspDotNet"].DefaultView;
				drpdnlstCategory.DataTextField = "anCategory";
				drpdnlstCategory.DataValueField = "anID";
				drpdnlstCategory.DataBind();
				//SelectedIndex 복원
				drpdnlstCategory.SelectedIndex = category;
				// Calling the handler directly stores the restored filters in ViewState before
				// BindData, so the first render uses the same filter as the incoming link.
				btnSearch_Click(btnSearch, EventArgs.Empty);
				//원 자료 데이터 테이블을 채운다.
				BindData();

				//게시물이 몇개인지 체크해 페이지 리스트 갯수를 만든다.
				ArrayList pages = new ArrayList();
				// PageCount comes from the VirtualItemCount and PageSize set in BindData, so this
				// loop must follow it. Example: 25 rows at size 10 gives items 0, 1 and 2.
				for (int i = 0; i < DownloadGrid.PageCount; i++)
					pages.Add(i);
				drpdnlstPage.DataSource = pages;
				drpdnlstPage.DataBind();
			}
			else
				HttpContext.Current.Items["DownloadList"] = this;

			hyplnkUpload.NavigateUrl = GetLink("자료실글쓰기");
		}
		#endregion
		#region Other Function
		public void BindData()
		{
			// ContentClass 에 대한 ArrayList
			ArrayList templist = new ArrayList();
			//Cache : 에 DS를 살린다. 없을 경우 새로만든다.
			PelvoRa.TypedDataSet.DownloadDS DownloadDS = (PelvoRa.TypedDataSet.DownloadDS) GetObjectFromCache("DownloadDS");
			if (DownloadDS == null)
			{
				PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
				DownloadDS = DownloadDB.CreateDownloadDS();
				SetObjectToCache("DownloadDS", DownloadDS, 30);
			}

			//검색된 결과 행의 갯수는 key를 사용할 때마다 커진다.
			int pageSize = DownloadGrid.PageSize;
			int pageIndex = DownloadGrid.CurrentPageIndex;
			//key를 사용하였는가?
			int nRows;
			// A filter counts as used only when its ViewState key exists; btnSearch_Click sets or
			// removes each key.
			bool SearchKeyUsed = false;
			bool CategoryKeyUsed = false;
			bool OrderByKeyUsed = false;
			if (ViewState["SearchWord"] != null)
				SearchKeyUsed = true;
			if (ViewState["SelectedCategory"] != null)
				CategoryKeyUsed = true;
			if (ViewState["SelectedSort"] != null)
				OrderByKeyUsed = true;
			//검색 조건과 정렬 순서를 만든다.
			string searchString = "";
			string orderBy = "";
			if (SearchKeyUsed)
				searchString = "dnSubject like '%" + EscapeLikeValue(ViewState["SearchWord"].ToString()) + "%'";
			if (CategoryKeyUsed)
			{
				if (searchString == "")
					searchString = "dnCategory=" + ViewState["SelectedCategory"].ToString();
				else
					searchString = searchString + " and dnCategory=" + ViewState["SelectedCategory"].ToString();
			}
			if (OrderByKeyUsed)
				orderBy = ViewState["SelectedSort"].ToString();
			//Binding
			if (! SearchKeyUsed && ! CategoryKeyUsed && ! OrderByKeyUsed)
				//검색용 키가 값을 가지면 데이더 테이블 행은 오프셋에 따라 가상으로 조정된다.
				nRows  = DownloadDS.DownloadBoard.Rows.Count;
			else
				nRows = DownloadDS.DownloadBoard.Select(searchString, orderBy).Length;
			DownloadGrid.VirtualItemCount =  nRows;

			//기준점
			int first = DownloadGrid.CurrentPageIndex * DownloadGrid.PageSize;
			// The end is capped at the row count. Example: index 2, size 10, 25 rows gives first
			// 20 and max 25.
			int max =  first + DownloadGrid.PageSize <=  nRows ? first + DownloadGrid.PageSize : nRows;
			//번지 수 만큼 돈다.
			//키를 사용할 때와 그렇지 않을 때
			if (!SearchKeyUsed && !CategoryKeyUsed && !OrderByKeyUsed)
			{
				for (int i =  first; i < max ; i++)
				{
					//for 문 1회전끝날때마다 담을 그릇 컨트롤을 만들어 줘야 ArrayList 의 Object로 들어있지 경고창 뜨지 않음.
					ContentData cData = new ContentData();
					cData.ID = DownloadDS.DownloadBoard[i].dnID.ToString();
					cData.WriterID =  DownloadDS.DownloadBoard[i].dnWriterID;
                    cData.WriterName = DownloadDS.DownloadBoard[i].dnWriterName;
					cData.Subject =  DownloadDS.DownloadBoard[i].dnSubject;
					cData.Description =  DownloadDS.DownloadBoard[i].dnDescription;
					//보여질 때는 오직 다운로드 파일 이름만 보여준다.
					cData.FilePath = DownloadDS.DownloadBoard[i].dnFileName;
					cData.Rating = DownloadDS.DownloadBoard[i].dnRating.ToString();
					cData.VoteCount = DownloadDS.DownloadBoard[i].dnVoteCount.ToString();
					cData.CommentCount = DownloadDS.DownloadBoard[i].dnCommentCount.ToString();
					// Date Format "yyyy년 MM월 dd일"
					cData.RegDate =  DownloadDS.DownloadBoard[i].dnRegDate.ToString("yyyy년 MM월 dd일");
					cData.Catagory = DownloadDS.DownloadBoard[i].dnCategory.ToString();
					// Language and Target stay integer indexes; Content uses them to index its
					// languages and targets arrays.
					cData.Language = System.Convert.ToInt32(DownloadDS.DownloadBoard[i].dnLanguage);
					cData.Target = System.Convert.ToInt32(DownloadDS.DownloadBoard[i].dnTarget);
					cData.DownloadCount = DownloadDS.DownloadBoard[i].dnDownloadCount.ToString();
					templist.Add(cData);
				}
			}
			else
			{
				DataRow[] drows;
				// Uses the same filter and order as the count, so drows.Length equals nRows and
				// indexes first..max-1 are in range.
				drows = DownloadDS.DownloadBoard.Select(searchString, orderBy);
				for (int i =  first; i < max ; i++)
				{

					ContentData cData = new ContentData();
					cData.ID = drows[i]["dnID"].ToString();
					cData.WriterID =  drows[i]["dnWriterID"].ToString();
					cData.WriterName = drows[i]["dnWriterName"].ToString();
					cData.Subject = drows[i]["dnSubject"].ToString();
					cData.Description =  drows[i]["dnDescription"].ToString();
					cData.FilePath = drows[i]["dnFileName"].ToString();
					cData.Rating = drows[i]["dnRating"].ToString();
					cData.VoteCount = drows[i]["dnVoteCount"].ToString();
					cData.CommentCount = drows[i]["dnCommentCount"].ToString();
					// The row value is an object here, so it is converted before using the same
					// date format as the unfiltered branch.
					cData.RegDate =  Convert.ToDateTime(drows[i]["dnRegDate"]).ToString("yyyy년 MM월 dd일");
					cData.Catagory = drows[i]["dnCategory"].ToString();
					cData.Language = System.Convert.ToInt32(drows[i]["dnLanguage"]);
					cData.Target = System.Convert.ToInt32(drows[i]["dnTarget"]);
					cData.DownloadCount = drows[i]["dnDownloadCount"].ToString();
					templist.Add(cData);
				}
			}
			//Perser Pager 본문 복귀 변수 삽입
			_curentParams = "page=" + DownloadGrid.CurrentPageIndex.ToString() + "&";
			_curentParams += "ppr=" + drpdnlstPagePerCount.SelectedIndex.ToString() + "&";
			_curentParams += "category=" + drpdnlstCategory.SelectedIndex.ToString() + "&";
			_curentParams += "sort=" + drpdnlstSort.SelectedIndex.ToString() + "&";
			// The word is written as typed, untrimmed, while ViewState holds the trimmed form.
			_curentParams += "word=" + txtSearchWord.Text;
			DownloadGrid.DataSource = templist;
			DownloadGrid.DataBind();
			//검색된 게시물 수 파퓰레이트
			lblSearchedCount.Text = DownloadGrid.VirtualItemCount.ToString();
		}

		// 필터 식의 like 비교에 들어갈 값을 이스케이프한다.
		private static string EscapeLikeValue(string value)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach (char c in value)
			{
				// Brackets make DataColumn like-matching treat * % [ ] literally, and a single
				// quote is doubled to stay inside the quoted string. Examples: "50%" becomes
				// "50[%]", "it's" becomes "it''s".
				if (c == '*' || c == '%' || c == '[' || c == ']')
					sb.Append('[').Append(c).Append(']');
				else if (c == '\'')
					sb.Append("''");
				else
					sb.Append(c);
			}
			return sb.ToString();
		}
		#endregion
		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			this.PreRender +=new EventHandler(Page_PreRender);
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			this.drpdnlstPagePerCount.SelectedIndexChanged +=new EventHandler(drpdnlstPagePerCount_SelectedIndexChanged);
			this.drpdnlstPage.SelectedIndexChanged +=new EventHandler(drpdnlstPage_SelectedIndexChanged);
			//pagechange delegate etc
			this.DownloadGrid.PageIndexChanged += new DataGridPageChangedEventHandler(this.DownloadGrid_PageIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
		/// <summary>
		/// Only the indexes change here; the rows are bound later in Page_PreRender.
		/// </summary>
		private void DownloadGrid_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			// 페이지 인덱스값을 업데이트한다.
			DownloadGrid.CurrentPageIndex = e.NewPageIndex;

			// 대상 리스트를 변경한다.
			drpdnlstPage.SelectedIndex = e.NewPageIndex;
		}

		private void Page_PreRender(object sender, EventArgs e)
		{
			// Binding at PreRender on postbacks lets it see the page-index, page-size and filter
			// changes made by whichever handler ran.
			if (IsPostBack)	BindData();
		}
		
		private void drpdnlstPage_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The page drop-down holds 0..n-1, so its selected index equals the grid page index.
			DownloadGrid.CurrentPageIndex = ((DropDownList) sender).SelectedIndex;
		}

		private void drpdnlstPagePerCount_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// 선택된 페이지 별 게시물 수를 반영한다.
			DownloadGrid.PageSize =  Convert.ToInt32( ((DropDownList) sender).SelectedItem.Value);
			// Returns to the first page because the old index may lie beyond the new page count.
			DownloadGrid.CurrentPageIndex = 0;
			//수정된 페이지 별 게시물의 수를 반영한다.
			int pages = DownloadGrid.VirtualItemCount / DownloadGrid.PageSize + (DownloadGrid.VirtualItemCount %  DownloadGrid.PageSize == 0 ? 0 : 1);

			// The count uses VirtualItemCount from the last BindData. Example: 25 items at size 10
			// gives 2 + 1 = 3 entries.
			ArrayList pagesAL = new ArrayList();
			for (int i = 0; i < pages; i++)
				pagesAL.Add(i);
			drpdnlstPage.DataSource = pagesAL;
			drpdnlstPage.DataBind();
		}

		/// <summary>
		/// Only stores or removes the filter keys; BindData applies them at PreRender. A category
		/// is stored only above index 0, and a sort whenever any item is selected.
		/// </summary>
		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			// 검색 문자는 검색의 키가 된다. -> 있으냐 마느냐 눌렀느냐 마느냐 중요한 것.
			if (txtSearchWord.Text.Trim() != "")
				ViewState["SearchWord"] = txtSearchWord.Text.Trim();
			else
				ViewState.Remove("SearchWord");
			//카테고리 기준이 주어지지 않았을 때 => 0 일 때 검색 대상 아님
			if (drpdnlstCategory.SelectedIndex > 0)
				ViewState["SelectedCategory"] = drpdnlstCategory.SelectedItem.Value;
			else
				ViewState.Remove("SelectedCategory");
			//정렬 순서가 주어지지 않았을 때 검색 대상 아님
			if (drpdnlstSort.SelectedIndex > -1) 
				ViewState["SelectedSort"] = drpdnlstSort.SelectedItem.Value;
			else
				ViewState.Remove("SelectedSort");
			
		}
	}
}
