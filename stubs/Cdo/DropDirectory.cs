// Stands in for the CDO for Windows 2000 DropDirectory object (interop namespace CDO): the messages of a folder of .eml
// files, by default the drop folder of the local SMTP service (stubs/Smtp), with the file each was read from.
using System;
using System.Collections;
using System.IO;

namespace CDO
{
	public interface IDropDirectory
	{
		IMessages GetMessages(string DirName);
	}

	public interface IMessages : IEnumerable
	{
		string get_FileName(object var);
	}

	public class DropDirectoryClass : IDropDirectory
	{
		// The SMTP service's mail root (C:\Inetpub\mailroot on IIS). On Linux this is a path relative to the working
		// directory, which start.sh makes .run/web for the web host and the SMTP stand-in alike.
		public const string MailRoot = "C:/Inetpub/mailroot/";

		public IMessages GetMessages(string DirName)
		{
			if (DirName == null || DirName.Length == 0)
				DirName = MailRoot + "Drop";
			string[] files = Directory.GetFiles(DirName, "*.eml");
			Array.Sort(files);
			MessagesClass messages = new MessagesClass();
			foreach (string file in files)
				messages.Add(MessageClass.Load(file));
			return messages;
		}
	}

	class MessagesClass : ArrayList, IMessages
	{
		public string get_FileName(object var)
		{
			return ((MessageClass) var).FilePath;
		}
	}
}
