/*
 * Renders one received message from a MessageContent object assigned through the write-only
 * content property. The setter fills the labels with HTML-encoded text and makes the sender ID
 * copy itself into a reply box. It also builds a compose-mail link to the sender and tags the
 * delete button with the message ID.
 */
namespace PelvoRa.MyPage
{
	using System;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using PelvoRa.Components;
	/// <summary>
	/// UserMessageContent에 대한 요약 설명입니다.
	/// </summary>
	public abstract class UserMessageContent : PortalModuleControlEx
	{ 
		
		protected Label lblContent;
		
		protected Label lblName;
		
		protected Label lblSendUserID;
		
		protected Label lblRecivedDate;
		
		protected HyperLink hyplnkEmail;
		
		protected LinkButton lnkbtnDelete;


		protected PelvoRa.Components.MessageContent _mc;

		public PelvoRa.Components.MessageContent content
		{
			set
			{
				_mc = value;

				lblSendUserID.Text = Server.HtmlEncode(_mc.SendUserID);
				// Clicking the sender ID writes it into the element whose id is ReciveUserIDBoxID.
				lblSendUserID.Attributes["onclick"] = @"document.getElementById('" + _mc.ReciveUserIDBoxID + "').value='" + _mc.SendUserID + @"'";
				lblSendUserID.Style["cursor"] = "hand";
				lblName.Text = Server.HtmlEncode(_mc.SenderName);
				lblRecivedDate.Text = _mc.RecivedDate.ToString("yyyy년 MM월 dd일 HH:mm");
				lblContent.Text = Server.HtmlEncode(_mc.Message).Replace("\n","<br>");
				hyplnkEmail.Text = Server.HtmlEncode(_mc.SenderEmail);
				// The recipient is formatted as Name <email> and URL-encoded into a single to
				// parameter.
				hyplnkEmail.NavigateUrl = GetLink("메일쓰기") + "&mode=send&to=" + Server.UrlEncode(_mc.SenderName + " <" + _mc.SenderEmail + ">");
				
				lnkbtnDelete.CommandName = "Delete";
				// The Delete command name and the message ID are carried with the button's command
				// event to whatever container handles it.
				lnkbtnDelete.CommandArgument = _mc.ID.ToString();
			}
		}
	}
}
