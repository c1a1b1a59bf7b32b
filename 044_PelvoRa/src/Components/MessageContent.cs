namespace PelvoRa.Components
{
	using System;

	/// <summary>
	/// 받은 메세지 하나 (마이페이지 메세지 목록의 한 줄).
	/// </summary>
	public class MessageContent
	{
		private int _id;
		private string _sendUserID;
		private DateTime _recivedDate;
		private string _message;
		private string _senderName;
		private string _senderEmail;
		private string _reciveUserIDBoxID;

		public int ID
		{
			get{return _id;}
			set{_id = value;}
		}

		public string SendUserID
		{
			get{return _sendUserID;}
			set{_sendUserID = value;}
		}

		public DateTime RecivedDate
		{
			get{return _recivedDate;}
			set{_recivedDate = value;}
		}

		public string Message
		{
			get{return _message;}
			set{_message = value;}
		}

		public string SenderName
		{
			get{return _senderName;}
			set{_senderName = value;}
		}

		public string SenderEmail
		{
			get{return _senderEmail;}
			set{_senderEmail = value;}
		}

		/// <summary>
		/// 받는 사람 ID를 넣는 입력란의 ClientID (보낸 사람 ID를 누르면 그 칸에 들어간다).
		/// </summary>
		public string ReciveUserIDBoxID
		{
			get{return _reciveUserIDBoxID;}
			set{_reciveUserIDBoxID = value;}
		}
	}
}
