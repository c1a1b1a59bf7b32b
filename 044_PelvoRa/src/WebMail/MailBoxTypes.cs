namespace PelvoRa.WebMail
{
	/// <summary>
	/// 메일함 종류 (WebmailLeftMenu의 mailboxtype 값 0/1/2)
	/// </summary>
	public enum MailBoxTypes : byte
	{
		Recived		= 0,	// 받은 편지함
		Send		= 1,	// 보낸 편지함
		WasteBasket	= 2		// 지운 편지함
	}
}
