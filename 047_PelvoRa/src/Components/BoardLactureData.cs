namespace PelvoRa.Components
{
	/// <summary>
	/// BoardLactureData에 대한 요약 설명입니다.
	/// </summary>
	public class BoardLactureData
	{
		/// <summary>
		/// Post id of this entry.
		/// </summary>
		public int ID;				// 게시판 ID
		/// <summary>
		/// Shares the comment of ID, but is a separate value, presumably grouping replies.
		/// </summary>
		public int GroupID;			// 게시판 ID
		public string Subject;		// 게시판 제목
		public string Writer;		// 작성자
		public string Email;		// 작성자이메일
		public string Content;		// 게시판 내용
		public string Password;		// 게시판 비밀번호
		public string UserIP;		// 작성자 IP
		public string UserID;		// 작성자 홈피아이디	
		public byte   Format;		// 내용입력 방식(html, Text)
		/// <summary>
		/// Byte, so at most 255 attachments can be recorded.
		/// </summary>
		public byte   FileCount;	// 첨부파일 수
		public bool   UseAvatar;	// 아바타 사용 여부
		public byte   AvatarExpression;	// 아바타 표정
		
		public BoardLactureData()
		{
		}
	}
}
