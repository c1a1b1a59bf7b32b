using System;

namespace PelvoRa.Components
{
	/// <summary>
	/// BoardLactureInfo에 대한 요약 설명입니다.
	/// </summary>
	public class BoardLactureInfo
	{
		public int    BBSID;				// 만들어진 게시판의 ID  pkey
		public string BBSSubject;			// 만들어진 게시판의 제목
		public string BBSTable;				// 사용하는 테이블 이름
		/// <summary>
		/// Held as a string, not a bool, though it reads as a yes/no setting.
		/// </summary>
		public string BBSHtml;				// htm형태로 구성할지
		public string BBSImage;				// Image여부
		public byte   BBSDisplayType;		// DisplayType
		/// <summary>
		/// Roles that may write to this board, kept as a single string.
		/// </summary>
		public string BBSRoles;				// 이 게시판에 Write권한을 가진 Role
		public string BBSImageHeadName;		// 이미지 Head
		public string BBSCssClassHead;		// 게시판 Head
		public string BBSMessage;			// 글머리 메세지
		public string BBSMsgContent;		// Message Box Ico
		public bool   BBSMsgDisplay;		// Message Box 여부
		/// <summary>
		/// 1 means a simple page, 2 a page for the writer script.
		/// </summary>
		public byte   BBSType;				// Page Type 1 : 단순 , 2 : writer script용
		/// <summary>
		/// The page names below let each board route to its own list, write, edit, reply and
		/// content pages.
		/// </summary>
		public string BBSPageNameList;		// List Page Name
		public string BBSPageNameWrite;		// Write Page Name
		public string BBSPageNameEdit;		// Edit Page Name
		public string BBSPageNameReply;		// Reply Page Name
		public string BBSPageNameContent;	// Content Page Name

		public BoardLactureInfo()
		{
		}
	}
}
