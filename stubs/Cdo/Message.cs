// Stands in for the CDO for Windows 2000 Message object (interop namespace CDO): IMessage/MessageClass with its fields,
// an HTML body or an MHTML body made from the page at a URL, and Send, which writes the message as MIME into the pickup
// folder of the local SMTP service (stubs/Smtp). A message of the drop folder is read back into the same class, with
// its text body and its attachments as IBodyPart/IBodyParts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace CDO
{
	public enum CdoMHTMLFlags
	{
		cdoSuppressAll = 31
	}

	public interface IMessage
	{
		string From { get; set; }
		string To { get; set; }
		string Subject { get; set; }
		string HTMLBody { get; set; }
		string TextBody { get; }
		IBodyParts Attachments { get; }
		Configuration Configuration { set; }
		void CreateMHTMLBody(string URL, CdoMHTMLFlags Flags, string UserName, string Password);
		void Send();
	}

	public interface IBodyPart
	{
		string FileName { get; }
		ADODB.Stream GetStream();
	}

	public interface IBodyParts : IEnumerable
	{
	}

	public class MessageClass : IMessage, CdoInterop.Message
	{
		static readonly Encoding Latin1 = Encoding.GetEncoding("iso-8859-1");

		string from = "", to = "", subject = "", htmlBody = "", textBody = "", location;
		BodyPartsClass attachments = new BodyPartsClass();
		ConfigurationClass configuration = new ConfigurationClass();
		internal string FilePath;

		public string From { get { return from; } set { from = value; } }
		public string To { get { return to; } set { to = value; } }
		public string Subject { get { return subject; } set { subject = value; } }
		public string HTMLBody { get { return htmlBody; } set { htmlBody = value; location = null; } }
		public string TextBody { get { return textBody; } }
		public IBodyParts Attachments { get { return attachments; } }
		public Configuration Configuration { set { configuration = (ConfigurationClass) value; } }

		// The page at the URL becomes the HTML body of a multipart/related (MHTML) message. No images, sounds, frames,
		// objects or style sheets are embedded: the callers suppress them all (cdoSuppressAll).
		public void CreateMHTMLBody(string URL, CdoMHTMLFlags Flags, string UserName, string Password)
		{
			// Flags is not read: nothing is embedded whatever its value, unlike CDO, which embeds
			// the resources the flags leave unsuppressed.
			using (WebClient client = new WebClient())
			{
				client.Encoding = Encoding.UTF8;
				if (UserName != null && UserName.Length > 0)
					client.Credentials = new NetworkCredential(UserName, Password);
				htmlBody = client.DownloadString(URL);
			}
			location = URL;
		}

		public void Send()
		{
			if (to.Trim().Length == 0)
				throw new COMException("At least one recipient is required, but none were found.");
			if (from.Trim().Length == 0)
				throw new COMException("At least one of the From or Sender fields is required, and neither was found.");
			// Only pickup sending is done in this stub. CDO also sends over the network to an SMTP
			// server when sendusing is cdoSendUsingPort (2), which is rejected here.
			object sendUsing = configuration["sendusing"];
			if (sendUsing != null && Convert.ToInt32(sendUsing) != (int) CdoSendUsing.cdoSendUsingPickup)
				throw new NotSupportedException("The CDO stand-in sends through the pickup folder only.");
			// The folder is always the Pickup folder under MailRoot, and the
			// smtpserverpickupdirectory field is not read. CDO writes to that field's folder when
			// it is set.
			string pickup = DropDirectoryClass.MailRoot + "Pickup/";
			Directory.CreateDirectory(pickup);
			string name = pickup + Guid.NewGuid().ToString("N");
			File.WriteAllText(name + ".tmp", ToMime(), Encoding.ASCII);
			File.Move(name + ".tmp", name + ".eml");
		}

		string ToMime()
		{
			StringBuilder mime = new StringBuilder();
			mime.Append("From: " + Header(from) + "\r\nTo: " + Header(to) + "\r\nSubject: " + Header(subject) + "\r\n");
			mime.Append("Date: " + DateTime.UtcNow.ToString("r") + "\r\nMIME-Version: 1.0\r\n");
			string html = "Content-Type: text/html; charset=\"utf-8\"\r\nContent-Transfer-Encoding: base64\r\n";
			string body = Convert.ToBase64String(Encoding.UTF8.GetBytes(htmlBody), Base64FormattingOptions.InsertLineBreaks) + "\r\n";
			if (location == null)
				return mime.Append(html + "\r\n" + body).ToString();
			string boundary = "----=_NextPart_" + Guid.NewGuid().ToString("N");
			mime.Append("Content-Type: multipart/related; type=\"text/html\"; boundary=\"" + boundary + "\"\r\n\r\n");
			mime.Append("--" + boundary + "\r\n" + html + "Content-Location: " + location + "\r\n\r\n" + body);
			return mime.Append("--" + boundary + "--\r\n").ToString();
		}

		static string Header(string value)
		{
			foreach (char c in value)
				if (c > 127)
					return "=?utf-8?B?" + Convert.ToBase64String(Encoding.UTF8.GetBytes(value)) + "?=";
			return value;
		}

		// Reads a message file: From, To, Subject, the first text/html part as HTMLBody, the first text/plain part as TextBody,
		// named parts as attachments.
		internal static MessageClass Load(string path)
		{
			MessageClass message = new MessageClass();
			message.FilePath = Path.GetFullPath(path);
			Dictionary<string, string> headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			string body = Split(Latin1.GetString(File.ReadAllBytes(path)), headers);
			message.from = Get(headers, "From", "");
			message.to = Get(headers, "To", "");
			message.subject = Get(headers, "Subject", "");
			message.Read(headers, body);
			return message;
		}

		void Read(Dictionary<string, string> headers, string body)
		{
			string type = Get(headers, "Content-Type", "text/plain");
			if (type.ToLower().StartsWith("multipart/"))
			{
				string[] parts = body.Split(new string[] { "--" + Param(type, "boundary") }, StringSplitOptions.None);
				for (int i = 1; i < parts.Length && !parts[i].StartsWith("--"); i++)
				{
					Dictionary<string, string> partHeaders = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
					string part = parts[i].Substring(parts[i].IndexOf('\n') + 1);
					Read(partHeaders, Split(part.EndsWith("\r\n") ? part.Substring(0, part.Length - 2) : part, partHeaders));
				}
				return;
			}
			string encoding = Get(headers, "Content-Transfer-Encoding", "7bit").ToLower();
			byte[] data = encoding == "base64" ? Convert.FromBase64String(Regex.Replace(body, @"\s", ""))
				: Latin1.GetBytes(encoding == "quoted-printable" ? QDecode(body) : body);
			string file = Param(Get(headers, "Content-Disposition", ""), "filename") ?? Param(type, "name");
			if (file != null)
				attachments.Add(new BodyPartClass(Decode(file), data));
			else if (type.ToLower().StartsWith("text/html") && htmlBody.Length == 0)
				htmlBody = Charset(Param(type, "charset")).GetString(data);
			else if (type.ToLower().StartsWith("text/plain") && textBody.Length == 0)
				textBody = Charset(Param(type, "charset")).GetString(data);
		}

		// Splits a MIME entity into its headers (unfolded, decoded; the first of each name) and its body.
		static string Split(string raw, Dictionary<string, string> headers)
		{
			int end = raw.StartsWith("\r\n") ? -2 : raw.IndexOf("\r\n\r\n");
			if (end == -1)
				end = raw.Length;
			string name = null;
			foreach (string line in raw.Substring(0, Math.Max(end, 0)).Split(new string[] { "\r\n" }, StringSplitOptions.None))
			{
				if (line.Length > 0 && (line[0] == ' ' || line[0] == '\t'))
				{
					if (name != null)
						headers[name] += " " + line.Trim();
				}
				else if (line.IndexOf(':') > 0)
				{
					name = line.Substring(0, line.IndexOf(':')).Trim();
					if (headers.ContainsKey(name))
						name = null;
					else
						headers[name] = line.Substring(line.IndexOf(':') + 1).Trim();
				}
			}
			foreach (string key in new List<string>(headers.Keys))
				headers[key] = Decode(headers[key]);
			return end + 4 > raw.Length ? "" : raw.Substring(end + 4);
		}

		// Raw 8-bit header text is taken as UTF-8; encoded words (RFC 2047) are decoded in their charset.
		static string Decode(string value)
		{
			value = Encoding.UTF8.GetString(Latin1.GetBytes(value));
			value = Regex.Replace(value, @"\?=\s+=\?", "?==?");
			return Regex.Replace(value, @"=\?([^?]+)\?([BbQq])\?([^?]*)\?=", delegate(Match m)
			{
				byte[] bytes = m.Groups[2].Value.ToUpper() == "B" ? Convert.FromBase64String(m.Groups[3].Value)
					: Latin1.GetBytes(QDecode(m.Groups[3].Value.Replace('_', ' ')));
				return Charset(m.Groups[1].Value).GetString(bytes);
			});
		}

		static string QDecode(string text)
		{
			text = Regex.Replace(text, @"=\r?\n", "");
			return Regex.Replace(text, "=([0-9A-Fa-f]{2})", delegate(Match m)
			{
				return ((char) Convert.ToByte(m.Groups[1].Value, 16)).ToString();
			});
		}

		static Encoding Charset(string name)
		{
			try
			{
				return name == null ? Encoding.UTF8 : Encoding.GetEncoding(name);
			}
			catch (ArgumentException)
			{
				return Encoding.UTF8;
			}
		}

		static string Param(string header, string name)
		{
			Match m = Regex.Match(header, @"(?:^|;)\s*" + name + @"\s*=\s*(?:""([^""]*)""|([^;\s]+))", RegexOptions.IgnoreCase);
			return !m.Success ? null : m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Value;
		}

		static string Get(Dictionary<string, string> headers, string name, string missing)
		{
			string value;
			return headers.TryGetValue(name, out value) ? value : missing;
		}
	}

	class BodyPartsClass : ArrayList, IBodyParts
	{
	}

	class BodyPartClass : IBodyPart
	{
		string fileName;
		byte[] data;

		internal BodyPartClass(string fileName, byte[] data)
		{
			this.fileName = fileName;
			this.data = data;
		}

		public string FileName
		{
			get { return fileName; }
		}

		public ADODB.Stream GetStream()
		{
			return new ADODB.StreamClass(data);
		}
	}
}
