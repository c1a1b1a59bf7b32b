/*
 * Logs each SMTP message arrival by appending a timestamped line and a blank line to a fixed file,
 * then lets later sinks run.
 */
using System;
using System.IO;
using System.Text;
using CdoInterop;
using SeoInterop;

namespace SMTP_SinkLib
{
	public class SmtpSkinTest : ISMTPOnArrival, IEventIsCacheable
	{
		public void IsCacheable()
		{
		}

		public void OnArrival(Message Msg, ref CdoEventStatus EventStatus)
		{
			string logPath = "C:\\tttt.log";
			// Append mode creates a missing file and adds after existing text.
			FileStream fs = new FileStream(logPath, FileMode.Append, FileAccess.Write);
			StreamWriter w = new StreamWriter(fs, Encoding.Default);
			
			w.WriteLine(DateTime.Now.ToString() + "에 OnArrival 메소드 호출 :");
			w.WriteLine();
			w.Close();
			EventStatus = CdoEventStatus.cdoRunNextSink;
		}
	}
}
