namespace PelvoRa.Components
{
	/// <summary>
	/// Holds the settings of one board. Each BBSPageName field names the page used for one action.
	/// </summary>
	public class BoardClubInfo
	{
		public int		BBSID;					// service id.
		public string	BBSSubject;				// service subject.
		public string	BBSTable;				// service data name.
		public string	BBSHtml;				// service table name.
		public string	BBSImage;				// service image name.

		/// <summary>
		/// 0: the DataGrid shows BBSHtml. 1: BBSHtml and BBSImage are shown separately.
		/// </summary>
		public byte		BBSDisplayType;			// 0 : DataGrid에서는 BBSHtml를 보여준다(makeBoardClubHTML.asp에서 사용, tableBox) 
												// 1 : DataGrid에서는 BBSHtml, BBSImage가 따로 표시된다. (여러개의 DataGrid에서 하나씩 출력하기 위해서 사용)
	
		public string   BBSImageHeadName;		// when BBSDisplayType is 1, 지정된 이미지의 이름으로 header와 content의 각각의 이미지가 지정된다.
												// "a.jpg,b.jpg" : 각각 header와 content에 이미지 지정

		public string	BBSCssClassHead;		// 게시판 상단 부분에 들어가는 ***.css class 이름 - header에 붙이는 것

		public byte		BBSType;
		public string	BBSPageNameList;		// A : board name List
		public string	BBSPageNameWrite;		// W : board name Write
		public string	BBSPageNameEdit;		// E : board name Edit
		public string	BBSPageNameReply;		// R : board name Reply
		public string	BBSPageNameContent;		// C : board name Content
	}
}
