/*
 * A DataGrid whose built-in pager is rebuilt from a skin file and can be copied into pagers placed
 * elsewhere on the page. OnItemCreated records the pager row cells, and OnPreRender does the work.
 * BreakOriginalPager sorts the grid's own pager buttons, the cells are cleared, the skin file is
 * read, and RealizeSymbols builds the First/Last anchors and button templates. The layout section
 * is then walked symbol by symbol: text between symbols becomes literals, and SetupEachControl
 * turns each symbol into controls. When export is on, every element is also copied into each
 * control handed out by ExportedPager. First/Last clicks return through RaisePostBackEvent, and
 * the grid can also show a message when no data rows are bound.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using MyWebLibs.Utilities;

namespace MyWebLibs.ServerControls
{
	/// <summary>
	/// Implementing IPostBackEventHandler lets the First/Last anchors post back to this control
	/// with the arguments "first" and "last", which RaisePostBackEvent turns into page changes.
	/// </summary>
	[
	DefaultProperty("AllowCustomPaging"),
	ToolboxData("<{0}:PagerSkinGrid runat=server></{0}:PagerSkinGrid>"),
	]
	public class PagerSkinGrid : System.Web.UI.WebControls.DataGrid, IPostBackEventHandler
	{
		// 페이저 레이아웃 심볼
		private const string LAYOUT_OPEN = "{{레이아웃시작}}";
		/// <summary>
		/// Only the text between the layout open and close markers is emitted into the pagers;
		/// definition blocks are looked up in the whole skin text.
		/// </summary>
		private const string LAYOUT_CLOSE = "{{레이아웃끝}}";

		// 페이저 심볼
		private const string BUTTON_FIRST = "{{버튼처음}}";
		/// <summary>
		/// Layout symbols are matched exactly in SetupEachControl's switch; any other {{...}} token
		/// inside the layout produces no control, and its own text is dropped, because the front
		/// and back portions exclude each match.
		/// </summary>
		private const string BUTTON_LAST = "{{버튼마지막}}";
		private const string BUTTON_PREV_LINK = "{{버튼이전링크}}";
		private const string BUTTON_NEXT_LINK = "{{버튼다음링크}}";
		private const string BUTTON_LIST = "{{페이지버튼리스트}}";
		private const string BUTTON_PREV = "{{버튼이전}}";
		private const string BUTTON_NEXT = "{{버튼다음}}";
		/// <summary>
		/// Placeholder inside the page-button definitions that stands for the grid's original
		/// button text; for example, a definition "[" + PAGE_BUTTON + "]" turns link text "3" into
		/// "[3]".
		/// </summary>
		private const string PAGE_BUTTON = "{{페이지버튼}}";

		/// <summary>
		/// Each definition is the raw text between its begin and end markers, as returned by
		/// GetPortion.
		/// </summary>
		private const string DEF_BUTTON_BEGIN = "{{페이지버튼정의시작}}";
		private const string DEF_BUTTON_END = "{{페이지버튼정의끝}}";

		/// <summary>
		/// The selected-page definition must contain PAGE_BUTTON: RealizeSymbols splits it there
		/// into a front and a back part, and if the placeholder is missing, IndexOf gives -1 and
		/// Substring throws.
		/// </summary>
		private const string DEF_SELECTED_BUTTON_BEGIN = "{{선택된페이지버튼정의시작}}";
		private const string DEF_SELECTED_BUTTON_END = "{{선택된페이지버튼정의끝}}";

		/// <summary>
		/// Replaces the text of the previous and next buttons that the grid creates in NextPrev
		/// mode, whether each is a LinkButton or a Label.
		/// </summary>
		private const string DEF_BUTTON_PREV_BEGIN = "{{페이지버튼이전정의시작}}";
		private const string DEF_BUTTON_PREV_END = "{{페이지버튼이전정의끝}}";

		private const string DEF_BUTTON_NEXT_BEGIN = "{{페이지버튼다음정의시작}}";
		private const string DEF_BUTTON_NEXT_END = "{{페이지버튼다음정의끝}}";

		/// <summary>
		/// Text placed between consecutive numbered page buttons, but not after the last one; the
		/// default is a single space.
		/// </summary>
		private const string DEF_BUTTON_BETWEEN_BEGIN = "{{페이지버튼사이정의시작}}";
		private const string DEF_BUTTON_BETWEEN_END = "{{페이지버튼사이정의끝}}";

		/// <summary>
		/// Inner HTML of the First and Last anchors; without these definitions the anchors show
		/// "First" and "Last".
		/// </summary>
		private const string DEF_BUTTON_FIRST_BEGIN = "{{버튼처음정의시작}}";
		private const string DEF_BUTTON_FIRST_END = "{{버튼처음정의끝}}";

		private const string DEF_BUTTON_LAST_BEGIN = "{{버튼마지막정의시작}}";
		private const string DEF_BUTTON_LAST_END = "{{버튼마지막정의끝}}";

		/// <summary>
		/// Replaces the text of the "..." links that the numeric pager uses to jump to the previous
		/// or next set of pages.
		/// </summary>
		private const string DEF_BUTTON_PREV_LINK_BEGIN = "{{버튼이전링크정의시작}}";
		private const string DEF_BUTTON_PREV_LINK_END = "{{버튼이전링크정의끝}}";

		private const string DEF_BUTTON_NEXT_LINK_BEGIN = "{{버튼다음링크정의시작}}";
		private const string DEF_BUTTON_NEXT_LINK_END = "{{버튼다음링크정의끝}}";

		/// <summary>
		/// These three settings are stored in view state by SaveViewState, together with the
		/// inner-pager flag.
		/// </summary>
		private string _pagerSkinFile;
		private bool _enablePagerSkin;
		private bool _enableExportPager;

		#region 속성

		/// <summary>
		/// When false and the pager position is TopAndBottom, the top pager is not processed and
		/// the bottom one is cleared after the layout is built, so the skinned pager appears only
		/// in the export pagers.
		/// </summary>
		[
		DefaultValue(true),
		Category("페이저 확장")
		]
		public bool EnableInnerPager
		{
			get { return _enableInnerPager; }
			set { _enableInnerPager = value; }
		}

		/// <summary>
		/// When true, every element added to the inner pagers is also copied into each control
		/// obtained from ExportedPager.
		/// </summary>
		[
		DefaultValue(false),
		Category("페이저 확장")
		]
		public bool EnableExportPager
		{
			get { return _enableExportPager; }
			set { _enableExportPager = value; }
		}

		/// <summary>
		/// OnPreRender does nothing unless this flag and AllowPaging are true and at least one of
		/// the inner or export pagers is enabled.
		/// </summary>
		[
		DefaultValue(false),
		Category("페이저 확장")
		]
		public virtual bool EnablePagerSkin
		{
			get { return _enablePagerSkin; }
			set { _enablePagerSkin = value; }
		}

		/// <summary>
		/// The path goes through CommonMethods.RealImagePath and then Page.MapPath before the file
		/// is opened in OnPreRender.
		/// </summary>
		[
		DefaultValue(""),
		Category("페이저 확장")
		]
		public virtual string PagerSkinFile
		{
			get { return _pagerSkinFile; }
			set { _pagerSkinFile = value; }
		}

		[
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)
		]
		public Control ExportedPager
		{
			get
			{
				// Each read creates and registers a new empty container, so every reference to
				// this property yields a separate export pager. Copies are added only during this
				// grid's OnPreRender, so a container obtained after that stays empty.
				Control Pn = new Control();
				_exportedPagerArr.Add(Pn);				
				return Pn;
			}
		}

		#endregion

		/// <summary>
		///  DataGrid 에서 DataRow 가 Bind 되지 않은 경우 DataGrid를 어떻게 나타낼 것인지 정의
		/// </summary>
		/// <param name="cells">빈줄을 채울 Cell의 Collection</param>
		private void DrawEmptyRowMeaasge(TableCellCollection cells)
		{
			// Called from OnItemCreated for the footer when no data item was created since the
			// last data binding. Embed turns on the footer and uses it as the message row.
			if (_emptyRowMessageMode == EmptyRowMessageType.Embed)
			{
				//footer를 보여줌으로써 만들어진 빈줄에 메세지를 채워넣는다.
				ShowFooter = true;
				// Finds the index of the first visible column, whose cell will carry the message.
				int i = 0;
				while (!Columns[i].Visible) i++;
				int ctrlCount = cells.Count;
				// The loop runs ctrlCount - i - 2 times and removes at i + 1 each time; for
				// example, with 5 cells and i = 0 it removes three cells, so cell 0 and the
				// original last cell remain.
				for (int j = i + 1; j < ctrlCount - 1; j++)
					cells.RemoveAt(i + 1);
				TableCell colDataCell = cells[i];
				colDataCell.ColumnSpan = ctrlCount;
				colDataCell.Text = _emptyRowMessage;
				colDataCell.HorizontalAlign = HorizontalAlign.Center;
				// Gives the footer the item style, so the message row looks like a data row.
				FooterStyle.CopyFrom(ItemStyle);
			}
			else if (_emptyRowMessageMode == EmptyRowMessageType.Overwrite)
			{
				//pager같은 그것을 전혀 출력하지 않으면서 메세지를 채워넣는다.
				LiteralControl litCtrl = new LiteralControl();
				litCtrl.Text = _emptyRowMessage;
				// Overwrite hides the grid's first child control and appends the message as a
				// literal, so the literal is rendered in its place.
				Controls[0].Visible = false;
				Controls.Add(litCtrl);
			}
		}

		/// <summary>
		/// 지정한 컨트롤을 복제하여 모든 Export Pager에 추가한다.
		/// </summary>
		private void AddControlToExportPagers(Control o)
		{
			// A separate copy is made for each export pager because a control can have only one
			// parent. Only HtmlAnchor, LiteralControl and Label are copied; a null or any other
			// type adds nothing.
			if (o is HtmlAnchor)
			{
				foreach (Control exportedPager in _exportedPagerArr)
				{
					if (exportedPager != null)
					{
						HtmlAnchor tmp = new HtmlAnchor();
						tmp.InnerHtml = ((HtmlAnchor)o).InnerHtml;
						foreach (string k in ((HtmlAnchor)o).Attributes.Keys)
							tmp.Attributes[k] = ((HtmlAnchor)o).Attributes[k];
						exportedPager.Controls.Add(tmp);
					}
				}
			}
			else if (o is LiteralControl)
			{
				foreach (Control exportedPager in _exportedPagerArr)
					if (exportedPager != null)
						exportedPager.Controls.Add(new LiteralControl(((LiteralControl)o).Text));
			}
			else if (o is Label)
			{
				foreach (Control exportedPager in _exportedPagerArr)
				{
					if (exportedPager != null)
					{
						Label tmp = new Label();
						tmp.Text = ((Label)o).Text;
						exportedPager.Controls.Add(tmp);
					}
				}
			}
		}

		/// <summary>
		/// 페이저 스킨을 적용할수 있는 방식으로 Pager Control의 내용을 파싱하여  pager1,2사이 또는 exportPager에 AddControlToExportPagers(); 메소드를 호출하여 컨트롤을 추가한다.
		/// </summary>
		private void AddLiteralControlToPager(string text)
		{
			// Every target gets its own LiteralControl instance, for the same single-parent
			// reason.
			if (_enablePager1)
				_pager1.Controls.Add(new LiteralControl(text));
			if (_enablePager2)
				_pager2.Controls.Add(new LiteralControl(text));
			if (_enableExportPager)
				AddControlToExportPagers(new LiteralControl(text));
		}

		/// <summary>
		/// Pager Skin 을 설정한 경우 Skin 파일을 참고하여 전체 Skin Style을 설정한다.
		/// </summary>
		protected override void OnPreRender(EventArgs e)
		{
			// The base pre-render runs first, so the pager rows already exist when they are
			// rebuilt below.
			base.OnPreRender(e);
			//Non Pager Skin Mode 이면 아무 작업도 하지 않음
			if (!_enablePagerSkin || !AllowPaging || !(_enableInnerPager || _enableExportPager))
				return;
			//pager1,2중 어느쪽도 못찾았으면 작업하지 않음
			if (_pager1 == null && _pager2 == null)
				return;
			//innerPager 사용관계없이 enablePager1,2 요청에 따라 enablePager1,2 결정
			_enablePager1 = (PagerStyle.Position == PagerPosition.Top || PagerStyle.Position == PagerPosition.TopAndBottom);
			_enablePager2 = (PagerStyle.Position == PagerPosition.TopAndBottom || PagerStyle.Position == PagerPosition.Bottom);
			//innerPager 사용안함에 따라 pager1 결정
			if (!_enableInnerPager)
				if (PagerStyle.Position == PagerPosition.TopAndBottom)
					_enablePager1 = false;
			//원본 페이저의 구성성분을 파악
			BreakOriginalPager();
			//원본 페이저 지움
			_pager1.Controls.Clear();
			// The cells are cleared only after BreakOriginalPager has kept references to the
			// original buttons, which SetupEachControl adds back in skin order.
			_pager2.Controls.Clear();
			//스킨파일 읽기
			StreamReader file = new StreamReader(File.OpenRead(Page.MapPath(CommonMethods.RealImagePath(PagerSkinFile))), Encoding.Default);
			string strSkin = file.ReadToEnd();
			file.Close();
			//스킨분석
			Regex symbolRegex = new Regex(@"(?<symbol>{{[^{}]+}})");
			MatchCollection symbolMCPager = symbolRegex.Matches(strSkin);
			// This must run before the layout walk, because it creates the First/Last anchors and
			// sets the button templates that SetupEachControl uses.
			RealizeSymbols(symbolMCPager, strSkin);
			//레이아웃의 경우 symbol이 포함되어 있으면 symbol포함 문자열까지 추출하기 때문에 symbol이 없으면 추출결과도 없음
			if (symbolMCPager.Count > 0)
			{
				// GetPortion returns null when either layout marker is missing, and that is
				// reported as a malformed skin.
				string layoutPortion = GetPortion(strSkin, LAYOUT_OPEN, LAYOUT_CLOSE, symbolMCPager);
				if (layoutPortion == null)
					throw new Exception(LAYOUT_OPEN + "과(이나) " + LAYOUT_CLOSE + "의 정의가 잘못되었습니다.");
				// The layout is scanned again so that match indices are relative to layoutPortion,
				// as GetFrontPortion and GetBackPortion expect.
				MatchCollection symbolMCLayout = symbolRegex.Matches(layoutPortion);

				if (symbolMCLayout.Count > 0)
				{
					// Only the first symbol also emits the text before it; every symbol then emits
					// the text up to the next symbol or the end. For example,
					// "<td>{{A}}|{{B}}</td>" gives "<td>", A, "|", B, "</td>".
					for (int i = 0; i < symbolMCLayout.Count; i++)
					{
						if (i == 0)
						{
							string frontPortion = GetFrontPortion(layoutPortion, symbolMCLayout, i);
							if (frontPortion != string.Empty)
								AddLiteralControlToPager(frontPortion);
							SetupEachControl(symbolMCLayout[i]);
							string backPortion = GetBackPortion(layoutPortion, symbolMCLayout, i);
							if (backPortion != string.Empty)
								AddLiteralControlToPager(backPortion);
						}
						else
						{
							SetupEachControl(symbolMCLayout[i]);
							string backPortion = GetBackPortion(layoutPortion, symbolMCLayout, i);
							if (backPortion != string.Empty)
								AddLiteralControlToPager(backPortion);
						}
					}
				}
				//enableInnerPager에 따라 pager2 지움
				if (!_enableInnerPager)
					_pager2.Controls.Clear();
			} // if (symbolMC.Count > 0)
		} // OnPreRender

		/// <summary>
		/// 스킨에 정의된 각 심볼을 각 컨트롤에 적용시킨다.
		/// </summary>
		private void RealizeSymbols(MatchCollection mc, string strSkin)
		{
			// All lookups use the matches from the whole skin and the first occurrence of each
			// marker. A missing definition leaves the default in place.
			string strPagerPageButtonDef = GetPortion(strSkin, DEF_BUTTON_BEGIN, DEF_BUTTON_END, mc);
			if (strPagerPageButtonDef != null)
				_pagerPageButtonDef = strPagerPageButtonDef;
			string strPagerSelectedPageButtonDef = GetPortion(strSkin, DEF_SELECTED_BUTTON_BEGIN, DEF_SELECTED_BUTTON_END, mc);
			if (strPagerSelectedPageButtonDef != null)
			{
				int pos = strPagerSelectedPageButtonDef.IndexOf(PAGE_BUTTON);
				_pagerSelectedPageButtonPront = strPagerSelectedPageButtonDef.Substring(0, pos);
				_pagerSelectedPageButtonBack = strPagerSelectedPageButtonDef.Substring(pos + PAGE_BUTTON.Length);
			}
			string strPagerPageButtonBetween = GetPortion(strSkin, DEF_BUTTON_BETWEEN_BEGIN, DEF_BUTTON_BETWEEN_END, mc);
			if (strPagerPageButtonBetween != null)
				_pagerPageButtonBetween = strPagerPageButtonBetween;
			//First 버튼
			string s1, s2, s3, s4, s5, s6, s7;
			// A First anchor is created for each enabled pager; its href posts back to this grid
			// with "first", and a skin definition replaces its default text with HTML.
			s1 = GetPortion(strSkin, DEF_BUTTON_FIRST_BEGIN, DEF_BUTTON_FIRST_END, mc);
			if (_enablePager1)
			{
				_pagerFirst1 = new HtmlAnchor();
				_pagerFirst1.InnerText = "First";
				_pagerFirst1.Attributes["href"] = Page.GetPostBackClientHyperlink(this, "first");
				if (s1 != null)
					_pagerFirst1.InnerHtml = s1;
			}
			if (_enablePager2)
			{
				_pagerFirst2 = new HtmlAnchor();
				_pagerFirst2.InnerText = "First";
				_pagerFirst2.Attributes["href"] = Page.GetPostBackClientHyperlink(this, "first");
				if (s1 != null)
					_pagerFirst2.InnerHtml = s1;
			}

			//Last 버튼
			s2 = GetPortion(strSkin, DEF_BUTTON_LAST_BEGIN, DEF_BUTTON_LAST_END, mc);
			if (_enablePager1)
			{
				_pagerLast1 = new HtmlAnchor();
				_pagerLast1.InnerText = "Last";
				_pagerLast1.Attributes["href"] = Page.GetPostBackClientHyperlink(this, "last");
				if (s2 != null)
					_pagerLast1.InnerHtml = s2;
			}
			if (_enablePager2)
			{
				_pagerLast2 = new HtmlAnchor();
				_pagerLast2.InnerText = "Last";
				_pagerLast2.Attributes["href"] = Page.GetPostBackClientHyperlink(this, "last");
				if (s2 != null)
					_pagerLast2.InnerHtml = s2;
			}
			//PrevLink 버튼
			s3 = GetPortion(strSkin, DEF_BUTTON_PREV_LINK_BEGIN, DEF_BUTTON_PREV_LINK_END, mc);
			// These "..." links exist only if BreakOriginalPager found them in numeric mode, which
			// is why they are checked for null.
			if (_enablePager1 && _pagerPrevLink1 != null && s3 != null)
				_pagerPrevLink1.Text = s3;
			if (_enablePager2 && _pagerPrevLink2 != null && s3 != null)
				_pagerPrevLink2.Text = s3;
			//NextLink 버튼
			s4 = GetPortion(strSkin, DEF_BUTTON_NEXT_LINK_BEGIN, DEF_BUTTON_NEXT_LINK_END, mc);
			if (_enablePager1 && _pagerNextLink1 != null && s4 != null)
				_pagerNextLink1.Text = s4;
			if (_enablePager2 && _pagerNextLink2 != null && s4 != null)
				_pagerNextLink2.Text = s4;
            //Prev 버튼
            s5 = GetPortion(strSkin, DEF_BUTTON_PREV_BEGIN, DEF_BUTTON_PREV_END, mc);
			if (_enablePager1 && _pagerPrev1 != null && s5 != null)
			{
				// The original control is either a LinkButton or a Label, so a failed LinkButton
				// cast falls back to Label; any other type makes the second cast throw.
				try { ((LinkButton)(_pagerPrev1)).Text = s5; }
				catch { ((Label)(_pagerPrev1)).Text = s5; }
			}
			if (_enablePager2 && _pagerPrev2 != null && s5 != null)
			{
				try { ((LinkButton)(_pagerPrev2)).Text = s5; }
				catch { ((Label)(_pagerPrev2)).Text = s5; }
			}
			//Next 버튼
			s6 = GetPortion(strSkin, DEF_BUTTON_NEXT_BEGIN, DEF_BUTTON_NEXT_END, mc);
			if (_enablePager1 && _pagerNext1 != null && s6 != null)
			{
				try { ((LinkButton)(_pagerNext1)).Text = s6; }
				catch { ((Label)(_pagerNext1)).Text = s6; }
			}
			if (_enablePager2 && _pagerNext2 != null && s6 != null)
			{
				try { ((LinkButton)(_pagerNext2)).Text = s6; }
				catch { ((Label)(_pagerNext2)).Text = s6; }
			}
		}

		/// <summary>
		/// 원본 페이저 컨트롤을 분석하여 페이징 버튼 컨트롤을 찾는다.
		/// </summary>
		private void BreakOriginalPager()
		{
			// The loops step by 2, assuming that buttons sit at even indexes with separator
			// literals between them. In NextPrev mode, the first LinkButton or Label is Previous
			// and the second is Next.
			if (_enablePager1)
			{
				Control c1 = _pager1;
				if (PagerStyle.Mode == PagerMode.NextPrev)
				{
					int count = 0;
					for (int i = 0; i < c1.Controls.Count; i += 2)
						if (c1.Controls[i] is LinkButton || c1.Controls[i] is Label)
							if (count++ == 0)
								_pagerPrev1 = c1.Controls[i];
							else
								_pagerNext1 = c1.Controls[i];
				}
				else
				{
					// In numeric mode, a "..." link seen before any page entry is the previous-set
					// link, and a later one is the next-set link. Other entries go into the page
					// list in order; the current page is a Label, whose failed LinkButton cast
					// sends it to the catch. For example, "... 11 12 [13] ..." gives a
					// previous-set link, the list 11, 12, 13, and a next-set link.
					for (int i = 0; i < c1.Controls.Count; i += 2)
					{
						try
						{
							LinkButton lb = (LinkButton)c1.Controls[i];
							if (lb.Text == "...")
								if (_pagerPageList1.Count == 0)
									_pagerPrevLink1 = lb;
								else
									_pagerNextLink1 = lb;
							else
								_pagerPageList1.Add(lb);
						}
						catch
						{
							_pagerPageList1.Add(c1.Controls[i]);
						}
					}
				} // if (PagerStyle.Mode == PagerMode.NextPrev)
			} // if (_enablePager1)
			if (_enablePager2)
			{
				Control c2 = _pager2;
				if (PagerStyle.Mode == PagerMode.NextPrev)
				{
					int count = 0;
					for (int i = 0; i < c2.Controls.Count; i += 2)
						if (c2.Controls[i] is LinkButton || c2.Controls[i] is Label)
							if (count++ == 0)
								_pagerPrev2 = c2.Controls[i];
							else
								_pagerNext2 = c2.Controls[i];
				}
				else
				{
					for (int i = 0; i < c2.Controls.Count; i += 2)
					{
						try
						{
							LinkButton lb = (LinkButton)c2.Controls[i];
							if (lb.Text == "...")
								if (_pagerPageList2.Count == 0)
									_pagerPrevLink2 = lb;
								else
									_pagerNextLink2 = lb;
							else
								_pagerPageList2.Add(lb);
						}
						catch
						{
							_pagerPageList2.Add(c2.Controls[i]);
						}
					}
				} // if (PagerStyle.Mode == PagerMode.NextPrev)
			} // if (_enablePager2)
		}

		/// <summary>
		/// 각 심볼에 해당되는 스킨 코드로 치환시켜주는 메서드
		/// </summary>
		/// <param name="m">하나의 Layout심볼 Match 객체 정보</param>
		private void SetupEachControl(Match m)
		{
			// isExp makes sure the export pagers receive each element only once: from the top
			// pager when it is active, otherwise from the bottom one.
			bool isExp = false;
			// 기타 심볼
			switch (m.Value)
			{
				case BUTTON_FIRST:
					// First is placed only when a previous-set "..." link exists, so it appears
					// only when there are earlier page sets. In NextPrev mode that link is never
					// set, so First never appears.
					if (_enablePager1)
						if (_pagerPrevLink1 != null)
						{
							_pager1.Controls.Add(_pagerFirst1);
							if (_enableExportPager)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerFirst1.InnerHtml;
								tmp.Attributes["href"] = _pagerFirst1.Attributes["href"];
								AddControlToExportPagers(tmp);
								isExp = true;
							}
						}
					if (_enablePager2)
						if (_pagerPrevLink2 != null)
						{
							_pager2.Controls.Add(_pagerFirst2);
							if (_enableExportPager && !isExp)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerFirst2.InnerHtml;
								tmp.Attributes["href"] = _pagerFirst2.Attributes["href"];
								AddControlToExportPagers(tmp);
							}
						}
					break;

				case BUTTON_LAST:
					// Last is placed only when a next-set "..." link exists, mirroring First.
					if (_enablePager1)
						if (_pagerNextLink1 != null)
						{
							_pager1.Controls.Add(_pagerLast1);
							if (_enableExportPager)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerLast1.InnerHtml;
								tmp.Attributes["href"] = _pagerLast1.Attributes["href"];
								AddControlToExportPagers(tmp);
								isExp = true;
							}
						}
					if (_enablePager2)
						if (_pagerNextLink2 != null)
						{
							_pager2.Controls.Add(_pagerLast2);
							if (_enableExportPager && !isExp)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerLast2.InnerHtml;
								tmp.Attributes["href"] = _pagerLast2.Attributes["href"];
								AddControlToExportPagers(tmp);
							}
						}
					break;

				// The grid's own Previous control is re-added. The export copy is an anchor that
				// posts back to it with its CommandName if it is a LinkButton, or plain text if it
				// is a Label.
				case BUTTON_PREV:
					if (_enablePager1)
					{
						_pager1.Controls.Add(_pagerPrev1);
						if (_enableExportPager)
						{
							if (_pagerPrev1 is LinkButton)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = ((LinkButton)_pagerPrev1).Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerPrev1, ((LinkButton)_pagerPrev1).CommandName);
								AddControlToExportPagers(tmp);
							}
							else
							{
								LiteralControl tmp = new LiteralControl(((Label)_pagerPrev1).Text);
								AddControlToExportPagers(tmp);
							}
							isExp = true;
						}
					}
					if (_enablePager2)
					{
						_pager2.Controls.Add(_pagerPrev2);
						if (_enableExportPager && !isExp)
							if (_pagerPrev2 is LinkButton)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = ((LinkButton)_pagerPrev2).Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerPrev2, ((LinkButton)_pagerPrev2).CommandName);
								AddControlToExportPagers(tmp);
							}
							else
							{
								LiteralControl tmp = new LiteralControl(((Label)_pagerPrev2).Text);
								AddControlToExportPagers(tmp);
							}
					}
					break;

				case BUTTON_NEXT:
					if (_enablePager1)
					{
						_pager1.Controls.Add(_pagerNext1);
						if (_enableExportPager)
						{
							if (_pagerNext1 is LinkButton)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = ((LinkButton)_pagerNext1).Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerNext1, ((LinkButton)_pagerNext1).CommandName);
								AddControlToExportPagers(tmp);
							}
							else
							{
								LiteralControl tmp = new LiteralControl(((Label)_pagerNext1).Text);
								AddControlToExportPagers(tmp);
							}
							isExp = true;
						}
					}
					if (_enablePager2)
					{
						_pager2.Controls.Add(_pagerNext2);
						if (_enableExportPager && !isExp)
							if (_pagerNext2 is LinkButton)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = ((LinkButton)_pagerNext2).Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerNext2, ((LinkButton)_pagerNext2).CommandName);
								AddControlToExportPagers(tmp);
							}
							else
							{
								LiteralControl tmp = new LiteralControl(((Label)_pagerNext2).Text);
								AddControlToExportPagers(tmp);
							}
					}
					break;

				// The export copy posts back to the original "..." LinkButton with its
				// CommandName, so a click on it is handled like a click on the grid's own link.
				case BUTTON_PREV_LINK:
					if (_enablePager1)
						if (_pagerPrevLink1 != null)
						{
							_pager1.Controls.Add(_pagerPrevLink1);
							if (_enableExportPager)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerPrevLink1.Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerPrevLink1, _pagerPrevLink1.CommandName);
								AddControlToExportPagers(tmp);
								isExp = true;
							}
						}
					if (_enablePager2)
						if (_pagerPrevLink2 != null)
						{
							_pager2.Controls.Add(_pagerPrevLink2);
							if (_enableExportPager && !isExp)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerPrevLink2.Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerPrevLink2, _pagerPrevLink2.CommandName);
								AddControlToExportPagers(tmp);
							}
						}
					break;

				case BUTTON_NEXT_LINK:
					if (_enablePager1)
						if (_pagerNextLink1 != null)
						{
							_pager1.Controls.Add(_pagerNextLink1);
							if (_enableExportPager)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerNextLink1.Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerNextLink1, _pagerNextLink1.CommandName);
								AddControlToExportPagers(tmp);
								isExp = true;
							}
						}
					if (_enablePager2)
						if (_pagerNextLink2 != null)
						{
							_pager2.Controls.Add(_pagerNextLink2);
							if (_enableExportPager && !isExp)
							{
								HtmlAnchor tmp = new HtmlAnchor();
								tmp.InnerHtml = _pagerNextLink2.Text;
								tmp.Attributes["href"] = Page.GetPostBackClientHyperlink(_pagerNextLink2, _pagerNextLink2.CommandName);
								AddControlToExportPagers(tmp);
							}
						}
					break;

				case BUTTON_LIST:
					if (_enablePager1)
					{
						for (int i = 0; i < _pagerPageList1.Count; i++)
						{
							// LinkButtons are wrapped with the page-button definition. The Label
							// for the current page gets the selected front and back parts; if no
							// selected definition was given those parts are null, and string
							// concatenation treats them as empty.
							LinkButton lb = _pagerPageList1[i] as LinkButton;
							Control exportedLink = null;
							if (lb != null)
							{
								lb.Text = _pagerPageButtonDef.Replace(PAGE_BUTTON, lb.Text);
								if (_enableExportPager)
								{
									exportedLink = new HtmlAnchor();
									((HtmlAnchor)exportedLink).InnerHtml = lb.Text;
									((HtmlAnchor)exportedLink).Attributes["href"] = "javascript:__doPostBack('" + _pager1.Parent.UniqueID + ":" + lb.UniqueID + "','')";
								}
							}
							else
							{
								Label lbExp = (Label)_pagerPageList1[i];
								lbExp.Text = _pagerSelectedPageButtonPront + lbExp.Text + _pagerSelectedPageButtonBack;
								if (_enableExportPager)
								{
									exportedLink = new Label();
									((Label)exportedLink).Text = lbExp.Text;
								}
							}
							_pager1.Controls.Add((Control)_pagerPageList1[i]);
							if (_enableExportPager)
								AddControlToExportPagers(exportedLink);
							// Separators go only between buttons; for example, three buttons give
							// button, separator, button, separator, button.
							if (i < _pagerPageList1.Count - 1)
							{
								_pager1.Controls.Add(new LiteralControl(_pagerPageButtonBetween));
								if (_enableExportPager)
									AddControlToExportPagers(new LiteralControl(_pagerPageButtonBetween));
							}
						} // for (int i = 0; i < _pagerPageList1.Count; i++) : End
						// Setting isExp here stops the bottom pager loop below from copying the
						// list a second time.
						isExp = true;
					} // if (_enablePager1) : End
					if (_enablePager2)
					{
						for (int i = 0; i < _pagerPageList2.Count; i++)
						{
							LinkButton lb = _pagerPageList2[i] as LinkButton;
							Control exportedLink = null;
							if (lb != null)
							{
								lb.Text = _pagerPageButtonDef.Replace(PAGE_BUTTON, lb.Text);
								if (_enableExportPager && !isExp)
								{
									exportedLink = new HtmlAnchor();
									((HtmlAnchor)exportedLink).InnerHtml = lb.Text;
									((HtmlAnchor)exportedLink).Attributes["href"] = "javascript:__doPostBack('" + _pager2.Parent.UniqueID + ":" + lb.UniqueID + "','')";
								}
							}
							else
							{
								Label lbExp = (Label)_pagerPageList2[i];
								lbExp.Text = _pagerSelectedPageButtonPront + lbExp.Text + _pagerSelectedPageButtonBack;
								if (_enableExportPager && !isExp)
								{
									exportedLink = new Label();
									((Label)exportedLink).Text = lbExp.Text;
								}
							}
							_pager2.Controls.Add((Control)_pagerPageList2[i]);
							if (_enableExportPager && !isExp)
								AddControlToExportPagers(exportedLink);
							if (i < _pagerPageList2.Count - 1)
							{
								_pager2.Controls.Add(new LiteralControl(_pagerPageButtonBetween));
								if (_enableExportPager && !isExp)
									AddControlToExportPagers(new LiteralControl(_pagerPageButtonBetween));
							}
						} // for (int i = 0; i < _pagerPageList2.Count; i++) : End
					} // if (_enablePager2) : End
					break;
			}
		}

		/// <summary>
		/// MatchCollection 으로 부터 index에 해당하는 Symbol 앞부분의 원본문자열을 추출한다.
		/// </summary>
		/// <param name="origin">원본 문자열</param>
		/// <param name="mc">MatchCollection 객체 정보</param>
		/// <param name="index">MatchCollection의 인덱스</param>
		private string GetFrontPortion(string origin, MatchCollection mc, int index)
		{
			// Returns the text before symbol index: from the start for the first symbol, otherwise
			// from the end of the previous match up to this one.
			if (index == 0)
				return origin.Substring(0, mc[index].Index);
			else
				return origin.Substring(mc[index - 1].Index + mc[index - 1].Length, mc[index].Index - (mc[index - 1].Index + mc[index - 1].Length));
		}

		/// <summary>
		/// MatchCollection으로 부터 index에 해당하는 Symbol 뒷부분의 원본문자열을 추출한다.
		/// </summary>
		/// <param name="origin">원본 문자열</param>
		/// <param name="mc">MatchCollection 객체 정보</param>
		/// <param name="index">MatchCollection의 인덱스</param>
		private string GetBackPortion(string origin, MatchCollection mc, int index)
		{
			// Returns the text after symbol index, up to the next match or the end. For example,
			// in "ab{{X}}cd{{Y}}e", X is at 2 with length 5 and Y is at 9, so index 0 gives
			// Substring(7, 2) = "cd" and index 1 gives "e".
			if (index == mc.Count - 1)
				return origin.Substring(mc[index].Index + mc[index].Length);
			else
				return origin.Substring(mc[index].Index + mc[index].Length, mc[index + 1].Index - (mc[index].Index + mc[index].Length));
		}

		/// <summary>
		/// MatchCollection으로부터 시작Symbol과 끝Symbol에 해당하는 Caption의 원본문자열을 추출해낸다.
		/// </summary>
		/// <param name="origin">원본 문자열</param>
		/// <param name="startSymbol">부분 문자열의 시작</param>
		/// <param name="endSymbol">부분 문자열의 끝</param>
		/// <param name="mc">MatchCollection 객체 정보</param>
		private string GetPortion(string origin, string startSymbol, string endSymbol, MatchCollection mc)
		{
			// Returns null if either marker is missing. The end marker must come after the start
			// marker, or the computed length is negative and Substring throws.
			Match mStart = FindMatche(mc, startSymbol);
			if (mStart == null)
				return null;
			Match mEnd = FindMatche(mc, endSymbol);
			if (mEnd == null)
				return null;
			int startAt = mStart.Index + mStart.Length;
			int length = mEnd.Index - startAt;
			return origin.Substring(startAt, length);
		}

		/// <summary>
		/// MatchCollection 중에 특정 심볼 패턴과 일치하는 것을 찾아 Match 객체를 반환한다.
		/// </summary>
		/// <param name="mc">MatchCollection 객체 정보</param>
		/// <param name="search">찾으려는 심볼</param>
		private Match FindMatche(MatchCollection mc, string search)
		{
			// Returns the first match whose text equals search exactly, or null if there is none.
			foreach (Match m in mc)
				if (search == m.Value)
					return m;
			return null;
		}

		/// <summary>
		/// Fields ending in 1 belong to the top pager cell and those ending in 2 to the bottom one;
		/// BreakOriginalPager and RealizeSymbols fill them, and SetupEachControl consumes them.
		/// </summary>
		private HtmlAnchor _pagerFirst1 = null;
		private HtmlAnchor _pagerLast1 = null;
		private LinkButton _pagerPrevLink1 = null;
		private LinkButton _pagerNextLink1 = null;
		/// <summary>
		/// Holds the LinkButtons and the current-page Label in their original order.
		/// </summary>
		private ArrayList _pagerPageList1 = new ArrayList();
		private Control _pagerPrev1 = null;
		private Control _pagerNext1 = null;
		private HtmlAnchor _pagerFirst2 = null;
		private HtmlAnchor _pagerLast2 = null;
		private LinkButton _pagerPrevLink2 = null;
		private LinkButton _pagerNextLink2 = null;
		private ArrayList _pagerPageList2 = new ArrayList();
		private Control _pagerPrev2 = null;
		private Control _pagerNext2 = null;
		/// <summary>
		/// The default template is the bare placeholder, so page text is unchanged when no
		/// definition exists.
		/// </summary>
		private string _pagerPageButtonDef = PAGE_BUTTON;
		private string _pagerSelectedPageButtonPront = null;
		private string _pagerSelectedPageButtonBack = null;
		private string _pagerPageButtonBetween = " ";
		/// <summary>
		/// Assigned in OnItemCreated from the pager rows as they are created.
		/// </summary>
		private Control _pager1 = null;
		private Control _pager2 = null;
		private bool _enablePager1 = false;
		private bool _enablePager2 = false;
		private ArrayList _exportedPagerArr = new ArrayList();
		private bool _enableInnerPager = true;
		/// <summary>
		/// Counts pager rows created: odd counts go to _pager1 and even counts to _pager2.
		/// </summary>
		private int _replaceCount = 0;

		/// <summary>
		/// The grid creates the top pager row before the bottom one, so with TopAndBottom the first
		/// pager cell becomes _pager1. Controls[0] is the row's single cell that holds the page
		/// buttons.
		/// </summary>
		protected override void OnItemCreated(DataGridItemEventArgs e)
		{
			ListItemType type = e.Item.ItemType;
			if (type == ListItemType.Pager) // 초기화코드
			{
				_replaceCount++;
				if (_replaceCount % 2 == 1)
					_pager1 = e.Item.Controls[0];
				else
					_pager2 = e.Item.Controls[0];
			}
			//빈테이블채우기 코드를 위해 데이터아이템인지 판단하는 코드
			else if (type == ListItemType.AlternatingItem || type == ListItemType.Item)
				_dataRowEmptyed = false;
			else if (_dataRowEmptyed && type == ListItemType.Footer && _emptyRowMessageMode != EmptyRowMessageType.None)
				DrawEmptyRowMeaasge(e.Item.Cells);
			// The base call comes last, so ItemCreated handlers see the cells after the empty-row
			// changes.
			base.OnItemCreated(e);
		}

		/// <summary>
		/// postback 행위에 관한 내용을 담고 있는 메서드,
		/// 처음 또는 마지막 페이지로 이동하기 위해 OnPageIndexChanged()를 호출한다.
		/// </summary>
		/// <param name="eventArgument">custom arg. 값</param>
		public void RaisePostBackEvent(string eventArgument)
		{
			// "first" requests page 0 and "last" requests PageCount - 1. Only PageIndexChanged is
			// raised, so the page's handler must set CurrentPageIndex and rebind.
			if (eventArgument == "first")
			{
				DataGridPageChangedEventArgs e
					= new DataGridPageChangedEventArgs(this, 0);
				OnPageIndexChanged(e);
			}
			if (eventArgument == "last")
			{
				DataGridPageChangedEventArgs e
					= new DataGridPageChangedEventArgs(this, PageCount - 1);
				OnPageIndexChanged(e);
			}
		}

		/// <summary>
		/// Reads the five slots written by SaveViewState; the slot order in the two methods must
		/// stay identical.
		/// </summary>
		protected override void LoadViewState(object savedState)
		{
			if (savedState != null)
			{
				object[] state = (object[])savedState;
				if (state[0] != null)
					base.LoadViewState(state[0]);
				if (state[1] != null)
					_pagerSkinFile = state[1].ToString();
				if (state[2] != null)
					_enablePagerSkin = Convert.ToBoolean(state[2]);
				if (state[3] != null)
					_enableExportPager = Convert.ToBoolean(state[3]);
				if (state[4] != null)
					_enableInnerPager = Convert.ToBoolean(state[4]);
			}
		}
		/// <summary>
		/// EmptyRowMessage and EmptyRowMessageMode are not part of view state, so they must be set
		/// on each request.
		/// </summary>
		protected override object SaveViewState()
		{
			object[] state = new object[5];
			state[0] = base.SaveViewState();
			state[1] = PagerSkinFile;
			state[2] = _enablePagerSkin;
			state[3] = _enableExportPager;
			state[4] = _enableInnerPager;
			return state;
		}
		protected override void OnDataBinding(EventArgs e)
		{
			// Resets the flag before the items are recreated, so OnItemCreated can detect a
			// binding with no rows.
			_dataRowEmptyed = true;
			base.OnDataBinding (e);
		}
		protected override void OnItemDataBound(DataGridItemEventArgs e)
		{
			base.OnItemDataBound(e);
		}

		private bool _dataRowEmptyed = true;

		private EmptyRowMessageType _emptyRowMessageMode = EmptyRowMessageType.None;
		[
		DefaultValue(EmptyRowMessageType.None),
		Category("페이저 확장")
		]
		public EmptyRowMessageType EmptyRowMessageMode
		{
			get { return _emptyRowMessageMode; }
			set { _emptyRowMessageMode = value; }
		}

		// None     = 처리하지 안고 테이블이 비어있는 행을 그대로 생성
		// Overwrite= 기존 Control 이 모두 없어지고 새로 만들어지는 content 만 출력
		// Embed    = 기존 Control 이 출력되고 비어 있는 곳에 새로 만들어 지는 content 가 출력
		public enum EmptyRowMessageType
		{
			/// <summary>
			/// Only Embed and Overwrite are handled in DrawEmptyRowMeaasge; for None, OnItemCreated
			/// does not call it.
			/// </summary>
			None, Embed, Overwrite
		}

		/// <summary>
		/// The text is assigned to a cell's Text or a literal, so any markup in it is emitted as
		/// written.
		/// </summary>
		private string _emptyRowMessage = String.Empty;
		[
		DefaultValue(""),
		Category("페이저 확장")
		]
		public string EmptyRowMessage
		{
			get { return _emptyRowMessage; }
			set { _emptyRowMessage = value; }
		}

		[
		BrowsableAttribute(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public ArrayList ExportedPagers
		{
			// Returns the live list of every container handed out by ExportedPager.
			get { return _exportedPagerArr; }
		}
	}
}
