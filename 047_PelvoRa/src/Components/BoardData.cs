/*
 * Holds one post's fields; BoardDB's AddNew, InsertReply and Modify copy all of them except UserID
 * into stored procedure parameters.
 */
namespace PelvoRa.Components
{
	/// <summary>
	/// BoardData에 대한 요약 설명입니다.
	/// </summary>
	public class BoardData
	{
		public int PID;
		public string Subject;
		public string Writer;
		public string Email;
		public string Content;
		public string Password;
		public string UserIP;
		public string UserID;
		public byte Format;


		public BoardData()
		{
		}
	}
}
