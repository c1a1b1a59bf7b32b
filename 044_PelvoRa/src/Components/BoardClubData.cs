/*
 * Field-only holder for one board post with its author and display settings; every field starts at
 * its default value.
 */
using System.Web;

namespace PelvoRa.Components
{
	public class BoardClubData
	{
		public int PID;
		public int MID;
		public string Subject;
		public string Writer;
		public string Email;
		public string Content;
		public string Password;
		public string UserIP;
		public string UserID;
		public byte Format;
		public byte FileCount;
		public bool UseAvatar;
		public byte AvatarExpression;

		public BoardClubData()
		{
		}
	}
}
