/*
 * Appends a timestamped line to one fixed file, holding a static lock so that concurrent requests
 * write their lines one at a time.
 */
using System;
using System.IO;

using System.Text;


namespace Ex02
{
	/// <summary>
	/// WriteLog에 대한 요약 설명입니다.
	/// </summary>
	public class Log
	{
		public Log()
		{
		}
		private static readonly object logLock = new object();

		public static void WriteLog(string logName, string message)
		{
			lock (logLock)
			{
				FileStream logFile = File.OpenWrite(@"C:\Global_asax_Test.txt");
				// OpenWrite does not truncate the file, so seeking to the end makes each call
				// append instead of overwriting.
				logFile.Seek(0,SeekOrigin.End);
				StreamWriter logWriter = new StreamWriter(logFile,Encoding.Default);

				logWriter.WriteLine(DateTime.Now.ToString() + "\t" + logName + " : " + message);
				logWriter.Close();
			}
		}

	}
}
