// Stands in for the SMTP service of IIS and its mail root (C:\Inetpub\mailroot): an SMTP server on 127.0.0.1:25 and a
// reader of the Pickup folder (where CDO's cdoSendUsingPickup puts mail). Each arriving message is written to Queue,
// handed to the OnArrival event sinks registered in the settings file (the first argument, stubs/Smtp/sinks.txt), and
// delivered to the Drop folder as an .eml file; mail to a user of the PelvoRa portal is also stored in that user's inbox.
// The mail root is relative to the working directory, which start.sh makes .run/web: the drop folder is
// .run/web/C:/Inetpub/mailroot/Drop.
using System;
using System.Collections;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using CdoInterop;
using PelvoRa.Components;
using SeoInterop;

namespace Smtp
{
	class Program
	{
		static readonly Encoding Latin1 = Encoding.GetEncoding("iso-8859-1");
		static readonly string MailRoot = CDO.DropDirectoryClass.MailRoot;
		static readonly object arrivals = new object();
		// Each registered sink: its Type, or the object itself once it said it is cacheable.
		static ArrayList sinks = new ArrayList();

		static void Main(string[] args)
		{
			foreach (string line in File.ReadAllLines(args[0]))
			{
				string[] sink = line.Split((char[]) null, StringSplitOptions.RemoveEmptyEntries);
				if (sink.Length != 2 || sink[0].StartsWith("#"))
					continue;
				try
				{
					string dll = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(args[0])), sink[0]);
					sinks.Add(Assembly.LoadFrom(dll).GetType(sink[1], true));
				}
				catch (Exception e)
				{
					Console.WriteLine("sink " + sink[1] + " not registered: " + e.Message);
				}
			}
			foreach (string folder in new string[] { "Pickup", "Queue", "Drop", "Badmail" })
				Directory.CreateDirectory(MailRoot + folder);
			new Thread(WatchPickup) { IsBackground = true }.Start();
			TcpListener listener = new TcpListener(IPAddress.Loopback, 25);
			listener.Start();
			Console.WriteLine("SMTP stand-in on 127.0.0.1:25; mail root " + Path.GetFullPath(MailRoot));
			while (true)
			{
				TcpClient client = listener.AcceptTcpClient();
				new Thread(() => Serve(client)) { IsBackground = true }.Start();
			}
		}

		// One SMTP session (RFC 5321, no extensions).
		static void Serve(TcpClient client)
		{
			using (client)
			{
				NetworkStream net = client.GetStream();
				BufferedStream input = new BufferedStream(net);
				StreamWriter output = new StreamWriter(net, Latin1) { NewLine = "\r\n", AutoFlush = true };
				string sender = null, line;
				ArrayList recipients = new ArrayList();
				output.WriteLine("220 localhost SMTP stand-in ready");
				while ((line = ReadLine(input)) != null)
				{
					string command = line.Length < 4 ? line.ToUpper() : line.Substring(0, 4).ToUpper();
					if (command == "HELO" || command == "EHLO")
						output.WriteLine("250 localhost");
					else if (command == "MAIL")
					{
						sender = Address(line.Substring(line.IndexOf(':') + 1));
						recipients.Clear();
						output.WriteLine("250 OK");
					}
					else if (command == "RCPT" && sender != null)
					{
						recipients.Add(Address(line.Substring(line.IndexOf(':') + 1)));
						output.WriteLine("250 OK");
					}
					else if (command == "DATA" && recipients.Count > 0)
					{
						output.WriteLine("354 End data with <CR><LF>.<CR><LF>");
						MemoryStream data = new MemoryStream();
						while ((line = ReadLine(input)) != null && line != ".")
						{
							byte[] bytes = Latin1.GetBytes((line.StartsWith(".") ? line.Substring(1) : line) + "\r\n");
							data.Write(bytes, 0, bytes.Length);
						}
						string name = NewName();
						lock (arrivals)
						{
							File.WriteAllBytes(MailRoot + "Queue/" + name, data.ToArray());
							Arrive(name, sender, recipients);
						}
						output.WriteLine("250 OK queued as " + name);
						sender = null;
						recipients.Clear();
					}
					else if (command == "RSET")
					{
						sender = null;
						recipients.Clear();
						output.WriteLine("250 OK");
					}
					else if (command == "QUIT")
					{
						output.WriteLine("221 Bye");
						break;
					}
					else
						output.WriteLine("502 Command not implemented");
				}
			}
		}

		// Mail put into the pickup folder arrives like mail over SMTP; its envelope comes from its From and To.
		static void WatchPickup()
		{
			while (true)
			{
				foreach (string file in Directory.GetFiles(MailRoot + "Pickup", "*.eml"))
				{
					string name = NewName();
					lock (arrivals)
					{
						File.Move(file, MailRoot + "Queue/" + name);
						Arrive(name, null, null);
					}
				}
				Thread.Sleep(500);
			}
		}

		// The message Queue/name (the only one there) arrives: the sinks run on it, then it is delivered.
		static void Arrive(string name, string sender, ArrayList recipients)
		{
			try
			{
				foreach (CDO.IMessage message in new CDO.DropDirectoryClass().GetMessages(MailRoot + "Queue"))
				{
					if (sender == null)
					{
						sender = Address(message.From);
						recipients = new ArrayList();
						foreach (string to in message.To.Split(','))
							recipients.Add(Address(to));
					}
					CdoEventStatus status = CdoEventStatus.cdoRunNextSink;
					for (int i = 0; i < sinks.Count; i++)
					{
						try
						{
							((ISMTPOnArrival) Sink(i)).OnArrival((CdoInterop.Message) message, ref status);
						}
						catch (Exception e)
						{
							Console.WriteLine(name + ": OnArrival sink failed: " + e);
						}
					}
				}
				Deliver(name, sender, recipients);
			}
			catch (Exception e)
			{
				Console.WriteLine(name + ": moved to Badmail: " + e);
				File.Move(MailRoot + "Queue/" + name, MailRoot + "Badmail/" + name);
			}
		}

		// Local delivery: the message goes to the drop folder, and into the inbox of each recipient who is a user of the
		// PelvoRa portal (user@DomainName).
		static void Deliver(string name, string sender, ArrayList recipients)
		{
			foreach (CDO.IMessage message in new CDO.DropDirectoryClass().GetMessages(MailRoot + "Queue"))
				DeliverToPortal(MailRoot + "Queue/" + name, message, recipients);
			File.Move(MailRoot + "Queue/" + name, MailRoot + "Drop/" + name);
			Console.WriteLine(name + ": from " + sender + " to " + string.Join(", ", (string[]) recipients.ToArray(typeof(string))));
		}

		// The portal's own store call (WebmailDB.AddMail, mail box 0 받은 편지함) keeps the message; the attachments, saved
		// to a folder beside the queued file, are copied by it into the user's mail_file folder (the settings are in
		// Smtp.exe.config: the portal's connectionString and DomainName, and its user folder).
		static void DeliverToPortal(string file, CDO.IMessage message, ArrayList recipients)
		{
			string domain = "@" + ConfigurationManager.AppSettings["DomainName"];
			string parts = file + ".files/", attached = "";
			Directory.CreateDirectory(parts);
			foreach (CDO.IBodyPart part in message.Attachments)
			{
				ADODB.Stream stream = part.GetStream();
				stream.SaveToFile(parts + Path.GetFileName(part.FileName), ADODB.SaveOptionsEnum.adSaveCreateOverWrite);
				attached += (attached.Length == 0 ? "" : ";") + Path.GetFileName(part.FileName) + "," + stream.Size;
			}
			foreach (string recipient in recipients)
			{
				if (!recipient.EndsWith(domain, StringComparison.OrdinalIgnoreCase))
					continue;
				string userId = recipient.Substring(0, recipient.Length - domain.Length), userDir = null;
				using (SqlDataReader user = new PelvoRa.UsersDB().GetSingleUser(userId))
					if (user.Read())
						userDir = user["UserDirectory"].ToString();
				if (userDir == null)
					continue;
				string mailDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["PortalUserDir"],
					userDir, userId, "mail_file") + "/";
				Directory.CreateDirectory(mailDir);
				int stored = new WebmailDB().AddMail(userId, message.Subject, message.TextBody, message.HTMLBody, message.To, message.From, "", "",
					(int) new FileInfo(file).Length, DateTime.Now.ToString(), 0, attached, parts, mailDir);
				Console.WriteLine(Path.GetFileName(file) + ": " + (stored == 1 ? "stored in the inbox of " : "not stored for ") + userId);
			}
			Directory.Delete(parts, true);
		}

		static object Sink(int i)
		{
			if (!(sinks[i] is Type))
				return sinks[i];
			object sink = Activator.CreateInstance((Type) sinks[i]);
			if (sink is IEventIsCacheable)
			{
				((IEventIsCacheable) sink).IsCacheable();
				sinks[i] = sink;
			}
			return sink;
		}

		// "Name" <user@host>, <user@host> SIZE=n, or user@host: the address alone.
		static string Address(string text)
		{
			Match m = Regex.Match(text, "<([^>]*)>");
			return m.Success ? m.Groups[1].Value : text.Trim().Split(' ')[0];
		}

		static string NewName()
		{
			return DateTime.Now.ToString("yyyyMMddHHmmssfff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".eml";
		}

		static string ReadLine(Stream input)
		{
			MemoryStream line = new MemoryStream();
			int b;
			while ((b = input.ReadByte()) != -1 && b != '\n')
				line.WriteByte((byte) b);
			if (b == -1 && line.Length == 0)
				return null;
			return Latin1.GetString(line.ToArray()).TrimEnd('\r');
		}
	}
}
