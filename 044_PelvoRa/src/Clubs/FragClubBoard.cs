/*
 * Shows the newest posts of one club board in a DataList, laid out by a skin string whose {{...}}
 * symbols carry both settings and a per-row template. Page_Load first reads the settings blocks
 * from the skin (board position, row count, NEW image, width, height). It then looks up that
 * board's table and id by position, cuts out the row template between the row-layout markers, and
 * binds. CreateDataSource copies the top N posts into a DataTable. ItemDataBound rebuilds each row
 * by walking the template's symbol matches, emitting the literal text between them and putting a
 * bound column control or a substitution text in place of each symbol. BoardSkin and
 * SubjectControl must be set before Load, because Page_Load reads both.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Collections;
using System.Text.RegularExpressions;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs
{
	/// <summary>
	///		FragClubBoard에 대한 요약 설명입니다.
	/// </summary>
    public abstract class FragClubBoard : PortalModuleControlEx
	{
        /// <summary>
        /// Its item template must contain the placeholders placehdrSubject, placehdrWriter,
        /// placehdrRegDate, placehdrVisited, placehdrNewImage and placehdrOutput, which
        /// ItemDataBound looks up by id.
        /// </summary>
        protected DataList datlstSkinBoard;
        /// <summary>
        /// Holds the trimmed text between the NEW image definition markers, or null when either
        /// marker is absent from the skin.
        /// </summary>
        protected string _boardNewImage;
        /// <summary>
        /// These markers enclose the row template; Page_Load throws if either one is missing.
        /// </summary>
        private const string BOARD_LAYOUT_ROW_OPEN = "{{게시판행레이아웃시작}}";
        private const string BOARD_LAYOUT_ROW_CLOSE = "{{게시판행레이아웃끝}}";
        /// <summary>
        /// Column symbols that SetupEachControl replaces with the matching bound control of each
        /// row.
        /// </summary>
        private const string BOARD_COLUMN_SUBJECT = "{{게시판제목컬럼}}";
        private const string BOARD_COLUMN_WRITER = "{{게시판작성자컬럼}}";
        private const string BOARD_COLUMN_REGDATE = "{{게시판날짜컬럼}}";
        private const string BOARD_COLUMN_VIEWED = "{{게시판조회수컬럼}}";
        private const string BOARD_COLUMN_NEW_IMAGE = "{{게시판NEW이미지컬럼}}";

        /// <summary>
        /// Definition markers; RealizeSymbols reads the text between each begin/end pair and leaves
        /// the default when a pair is missing.
        /// </summary>
        private const string BOARD_DEF_COLUMN_NEW_IMAGE_BEGIN = "{{게시판NEW이미지컬럼정의시작}}";
        private const string BOARD_DEF_COLUMN_NEW_IMAGE_END = "{{게시판NEW이미지컬럼정의끝}}";
        private const string BOARD_DEF_ORDER_BEGIN = "{{게시판번호시작}}";
        private const string BOARD_DEF_ORDER_END = "{{게시판번호끝}}";
        private const string BOARD_DEF_WIDTH_BEGIN = "{{게시판넓이정의시작}}";
        private const string BOARD_DEF_WIDTH_END = "{{게시판넓이정의끝}}";
        private const string BOARD_DEF_HEIGHT_BEGIN = "{{게시판높이정의시작}}";
        private const string BOARD_DEF_HEIGHT_END = "{{게시판높이정의끝}}";
        private const string BOARD_DEF_ROW_COUNT_BEGIN = "{{게시판행수시작}}";
        private const string BOARD_DEF_ROW_COUNT_END = "{{게시판행수끝}}";

        /// <summary>
        /// Symbol that is replaced by the club's virtual directory, registered in
        /// htSymboleSubstance by Page_Load.
        /// </summary>
        private const string CLUB_DIR = "{{클럽디랙터리}}";

        /// <summary>
        /// These are indexes into the list built in ItemDataBound, so the order of its five Add
        /// calls must match these values.
        /// </summary>
        const int ocSubject = 0;
        const int ocWriter = 1;
        const int ocRegDate = 2;
        const int ocVisited = 3;
        const int ocNewImage = 4;

        int _clubId;
        int _boardId;
        /// <summary>
        /// This is the one-based board position from the skin; it stays 0 without order markers,
        /// which makes the lookup ask for -1.
        /// </summary>
        int _boardSoroOrder;
        /// <summary>
        /// Set from the board lookup in Page_Load; exceptions there are caught without action, so
        /// this keeps its default when the lookup fails.
        /// </summary>
        string _boardTableName;
        string _clubDir;

        /// <summary>
        /// Holds the text between the row-layout markers; _mcTemplate holds the symbol matches of
        /// this string, with indexes relative to it, which GetFrontPortion and GetBackPortion rely
        /// on.
        /// </summary>
        string _boardRowTemplate;
        MatchCollection _mcTemplate;

        /// <summary>
        /// Number of posts fetched when the skin has no row-count markers.
        /// </summary>
        int _boardRowCount = 6;
        string _boardSkin;

        /// <summary>
        /// Maps symbol text to replacement text; SetupEachControl looks up any non-column symbol
        /// here and gets null for symbols never added.
        /// </summary>
        Hashtable htSymboleSubstance = new Hashtable();
        LiteralControl _subjectControl;

        /// <summary>
        /// This property is write-only; Page_Load matches the regex against it, so it must be set
        /// first.
        /// </summary>
        public string BoardSkin
        {
            set{ _boardSkin = value; } 
        }
        /// <summary>
        /// This literal receives the board's Subject column from the lookup.
        /// </summary>
        public LiteralControl SubjectControl
        {
            set{ _subjectControl = value; }
        }


		private void Page_Load(object sender, System.EventArgs e)
		{
            // -1 is passed as the fallback value for the club id.
            _clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);

            // Matches each {{...}} run with no braces inside; for "a{{X}}b{{Y}}" it yields "{{X}}"
            // at index 1 and "{{Y}}" at index 7.
            Regex regexTemplate = new Regex(@"(?<symbol>{{[^{}]+}})");
            MatchCollection mc = regexTemplate.Matches(_boardSkin);

            // Runs before the lookup because it sets _boardSoroOrder, which the lookup uses.
            RealizeSymbols(mc, _boardSkin);

            ClubsDB objClbDB = new ClubsDB();
            SqlDataReader dr = null;
            try
            {
                // The skin position is one-based and the lookup takes one less, so a skin value of
                // 1 asks for sort order 0.
                dr = objClbDB.GetBoardBySortOrder(_clubId, _boardSoroOrder - 1);
                dr.Read();
                _boardTableName = dr["TableName"].ToString();
                _boardId = (int)dr["id"];
                _subjectControl.Text = dr["Subject"].ToString();
            }
            catch
            {
            }
            finally
            {
                if (dr != null)
                    dr.Close();
            }

            // For example, club id 12 gives "/Clubs/ClubsDir/clubId_12".
            _clubDir = "clubId_" + _clubId;
            _clubDir = "/Clubs/ClubsDir/" + _clubDir;
            htSymboleSubstance.Add(CLUB_DIR, _clubDir);

            // GetPortion uses the first occurrence of each marker and returns null when either is
            // missing.
            _boardRowTemplate = GetPortion(_boardSkin, BOARD_LAYOUT_ROW_OPEN, BOARD_LAYOUT_ROW_CLOSE, mc);
            if (_boardRowTemplate == null)
                throw new Exception("{{게시판행레이아웃시작}}과(이나) {{게시판행레이아웃끝}}의 정의가 잘못되었습니다.");

            // The regex runs again on the row template alone, so the match indexes are relative to
            // _boardRowTemplate and exclude the settings blocks outside it.
            _mcTemplate = regexTemplate.Matches(_boardRowTemplate);
            
            // Binding runs on every load, postbacks included.
            BindData();

            Session["ClubForVistedIncrease"] = Request.RawUrl;
		}

        public void BindData()
        {
            datlstSkinBoard.DataSource = CreateDataSource();
            datlstSkinBoard.DataBind();
        }

        /// <summary>
        /// Rows are filled by column index, so the order of these Add calls fixes what dr[0]..dr[6]
        /// mean; the result is a DataView over the table.
        /// </summary>
        private ICollection CreateDataSource()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add(new DataColumn("PID", typeof(int)));
            dt.Columns.Add(new DataColumn("Subject", typeof(string)));
            dt.Columns.Add(new DataColumn("Writer", typeof(string)));
            dt.Columns.Add(new DataColumn("Viewed", typeof(int)));
            dt.Columns.Add(new DataColumn("RegDate", typeof(string)));
            dt.Columns.Add(new DataColumn("IsNew", typeof(bool)));
            dt.Columns.Add(new DataColumn("Link", typeof(string)));
            
            DataRow dr;

            ClubsDB objClubDB = new ClubsDB();
            SqlDataReader dr2 = objClubDB.GetBoardListUsingTop(_boardTableName, _boardRowCount);

            while(dr2.Read())
        {
                dr = dt.NewRow();

                dr[0] = dr2["PID"];
                dr[1] = dr2["Subject"];
                dr[2] = dr2["Writer"];
                dr[3] = dr2["Visited"];
                // The date is shown as year-month-day text, and the full DateTime is kept to
                // compute IsNew.
                DateTime dtRegDate = Convert.ToDateTime(dr2["RegDate"]);
                dr[4] = dtRegDate.ToString("yyyy-MM-dd");

                // IsNew is true when the post is less than 24 hours older than the server's
                // current local time, not merely on the same calendar day.
                if(dtRegDate >= DateTime.Now.AddDays(-1))
                    dr[5] = true;
                else
                    dr[5] = false;

                // dr[0] is the PID, so board id 5, club 12, MID 40 and PID 41 give the content
                // link plus "&TableId=5&clubId=12&page=0&group0=40:41".
                dr[6] = GetLink("클럽보드_내용") + 
                    "&TableId=" + _boardId +
                    "&clubId=" + _clubId +
                    "&page=" + 0 + "&group0=" + dr2["MID"] + ":" + dr[0];

                dt.Rows.Add(dr);
            }
            dr2.Close();

            DataView objDataView = new DataView(dt);
            return objDataView;
        }

		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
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
            this.datlstSkinBoard.ItemDataBound += new System.Web.UI.WebControls.DataListItemEventHandler(this.datlstSkinBoard_ItemDataBound);
            this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

        private void datlstSkinBoard_ItemDataBound(object sender, System.Web.UI.WebControls.DataListItemEventArgs e)
        {
            // Only data rows are rebuilt; header, footer and separator items are skipped.
            if(e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                // The order of the five Add calls must match the oc index constants used by
                // SetupEachControl.
                ArrayList controls = new ArrayList(); // display columns controls ArrayList

                // subject 컬럼 입력
                Control control = e.Item.FindControl("placehdrSubject");
                // Each placeholder's first child is taken. Adding it to output later removes it
                // from its old parent, so a column symbol used twice in the template shows the
                // control only at its last position.
                controls.Add(control.Controls[0]);
                // writer 컬럼 입력
                control = e.Item.FindControl("placehdrWriter");
                controls.Add(control.Controls[0]);
                // regdate 컬럼 입력
                control = e.Item.FindControl("placehdrRegDate");
                controls.Add(control.Controls[0]);
                // visited 컬럼 입력
                control = e.Item.FindControl("placehdrVisited");
                controls.Add(control.Controls[0]);
                // newimage 컬럼 입력
                control = e.Item.FindControl("placehdrNewImage");
                controls.Add(control.Controls[0]);

                // The rebuilt row is appended to this placeholder.
                Control output = e.Item.FindControl("placehdrOutput");

                // Template "<td>{{S}}</td><td>{{W}}</td>" yields "<td>", control S, "</td><td>",
                // control W, "</td>"; a template with no symbols adds nothing, not even its text.
                for(int i = 0; i < _mcTemplate.Count; i ++)
                {
                    // Only the first match emits the text before it; for later matches that text
                    // was already emitted as the previous match's back portion.
                    if( i == 0 ) // first match
                    {
                        string strFront = GetFrontPortion(_boardRowTemplate, _mcTemplate, i);
                        // Empty segments are skipped, so adjacent symbols add no empty literals.
                        if( strFront != string.Empty )
                            output.Controls.Add(new LiteralControl(strFront));

                        SetupEachControl(_mcTemplate[i], output, controls);

                        string strBack = GetBackPortion(_boardRowTemplate, _mcTemplate, i);
                        if( strBack != string.Empty )
                            output.Controls.Add(new LiteralControl(strBack));
                    }
                    else
                    {
                        SetupEachControl(_mcTemplate[i], output, controls);

                        string strBack = GetBackPortion(_boardRowTemplate, _mcTemplate, i);
                        if( strBack != string.Empty )
                            output.Controls.Add(new LiteralControl(strBack));
                    }
                }
            }
        }

        /// <summary>
        /// The switch compares exact text, so a symbol differing in case or spacing falls to the
        /// hashtable lookup.
        /// </summary>
        private void SetupEachControl(Match m, Control output, ArrayList controls)
        {
            string strTemp = m.Value;
            switch( strTemp )
            {
                case BOARD_COLUMN_SUBJECT : output.Controls.Add((Control)controls[ocSubject]); break;
                case BOARD_COLUMN_WRITER : output.Controls.Add((Control)controls[ocWriter]); break;
                case BOARD_COLUMN_REGDATE : output.Controls.Add((Control)controls[ocRegDate]); break;
                case BOARD_COLUMN_VIEWED : output.Controls.Add((Control)controls[ocVisited]); break;
                case BOARD_COLUMN_NEW_IMAGE : output.Controls.Add((Control)controls[ocNewImage]); break;
                default :
                    // Any other symbol, such as a settings marker placed inside the row template,
                    // becomes a literal with the hashtable value, which is null if the symbol was
                    // never added.
                    output.Controls.Add(new LiteralControl((string)htSymboleSubstance[strTemp]));
                    break;
            }
        }

        private void RealizeSymbols(MatchCollection mc, string strSkin)
        {
            string strBoardOrder = GetPortion(strSkin, BOARD_DEF_ORDER_BEGIN, BOARD_DEF_ORDER_END, mc);
            if(strBoardOrder != null)
                _boardSoroOrder = int.Parse(strBoardOrder);

            _boardNewImage = GetPortion(strSkin, BOARD_DEF_COLUMN_NEW_IMAGE_BEGIN, BOARD_DEF_COLUMN_NEW_IMAGE_END, mc);
            if(_boardNewImage != null)
                _boardNewImage = _boardNewImage.Trim();

            string strRowCount = GetPortion(strSkin, BOARD_DEF_ROW_COUNT_BEGIN, BOARD_DEF_ROW_COUNT_END, mc);
            if(strRowCount != null)
                _boardRowCount = int.Parse(strRowCount.Trim());

            // "80%" gives Unit(80, Percentage); "300PX" is lowered to "300px" and gives 300
            // pixels; a bare "300" also means pixels.
            string strBoardWidth = GetPortion(strSkin, BOARD_DEF_WIDTH_BEGIN, BOARD_DEF_WIDTH_END, mc);
            if(strBoardWidth != null)
            {
                UnitType ut = UnitType.Pixel;
                strBoardWidth = strBoardWidth.ToLower();
                double dValue;
                if(strBoardWidth.IndexOf("%") >= 0)
                {
                    dValue = Convert.ToDouble(strBoardWidth.Replace("%", ""));
                    ut = UnitType.Percentage;
                }
                else if(strBoardWidth.IndexOf("px") >= 0)
                    dValue = Convert.ToDouble(strBoardWidth.Replace("px", ""));
                else
                    dValue = Convert.ToDouble(strBoardWidth);

                datlstSkinBoard.Width = new Unit(dValue, ut);
            }

            // Height follows the same rules as width.
            string strBoardHeight = GetPortion(strSkin, BOARD_DEF_HEIGHT_BEGIN, BOARD_DEF_HEIGHT_END, mc);
            if(strBoardHeight != null)
            {
                UnitType ut = UnitType.Pixel;
                strBoardHeight = strBoardHeight.ToLower();
                double dValue;
                if(strBoardHeight.IndexOf("%") >= 0)
                {
                    dValue = Convert.ToDouble(strBoardHeight.Replace("%", ""));
                    ut = UnitType.Percentage;
                }
                else if(strBoardHeight.IndexOf("px") >= 0)
                    dValue = Convert.ToDouble(strBoardHeight.Replace("px", ""));
                else
                    dValue = Convert.ToDouble(strBoardHeight);

                datlstSkinBoard.Height = new Unit(dValue, ut);
            }
        }

        /// <summary>
        /// Returns the text from the end of the previous match to the start of this one, or from
        /// the string start for index 0; with matches at 4 (length 5) and 14, index 1 gives
        /// Substring(9, 5).
        /// </summary>
        string GetFrontPortion(string origin, MatchCollection mc, int index)
        {
            if( index == 0 ) 
                return origin.Substring(0, mc[index].Index);
            else
                return origin.Substring(mc[index - 1].Index + mc[index - 1].Length, mc[index].Index - (mc[index - 1].Index + mc[index - 1].Length));
        }

        /// <summary>
        /// Returns the text after this match up to the next match, or to the end of the string for
        /// the last match.
        /// </summary>
        string GetBackPortion(string origin, MatchCollection mc, int index)
        {
            if( index == mc.Count - 1 )
                return origin.Substring(mc[index].Index + mc[index].Length);
            else
                return origin.Substring(mc[index].Index + mc[index].Length, mc[index + 1].Index - (mc[index].Index + mc[index].Length));
        }

        /// <summary>
        /// Returns the text strictly between the first occurrences of the two symbols, or null if
        /// either is absent. An end symbol before the start gives a negative length, and Substring
        /// then throws ArgumentOutOfRangeException.
        /// </summary>
        string GetPortion(string origin, string startSymbol, string endSymbol, MatchCollection mc)
        {
            Match m1 = FindMatche(mc, startSymbol);
            if(m1 == null)
                return null;

            Match m2 = FindMatche(mc, endSymbol);
            if(m2 == null)
                return null;

            int startIndex = m1.Index + m1.Length;
            int length = m2.Index - startIndex;

            return origin.Substring(startIndex, length);
        }

        /// <summary>
        /// Linear search by exact string equality; returns the first match or null.
        /// </summary>
        Match FindMatche(MatchCollection mc, string search)
        {
            foreach( Match m in mc )
            {
                if(search == m.Value)
                    return m;
            }

            return null;
        }
	}
}
