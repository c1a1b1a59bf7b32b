/*
 * Traces the ASP.NET life cycle into a log file. The page, the application class and a response
 * filter each append a timestamped line through WriteMessage.WriteToFile for every event they
 * handle. The page installs HttpFilter over Response.Filter during Load, so response bytes written
 * after that pass through the filter's Write, which logs each call. Button1's click handler throws
 * on purpose, so that Application_Error has an error to record.
 */
using System;
using System.Data;
using System.Text;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.IO;

namespace Chapter14
{
	namespace Ex01
	{

		/// <summary>
		/// Logs from its constructor, OnInit, Load and Unload, so the log shows the order in which
		/// ASP.NET creates and runs the page.
		/// </summary>
		public class Chap14_Ex01 : System.Web.UI.Page
		{
			protected System.Web.UI.WebControls.Button Button1;

			public Chap14_Ex01()
			{
				WriteMessage.WriteToFile("페이지 생성");
			}

			private void Page_Load(object sender, System.EventArgs e)
			{
				WriteMessage.WriteToFile("처리 페이지 로드(Load)");
				// The new filter wraps the current Response.Filter, chaining in front of it;
				// output written after this point goes through HttpFilter.Write.
				Response.Filter = new HttpFilter(Response.Filter);
				// 컨트롤 로드, 페이지 로드 후 바인딩과 같은 시스템의 초기화에 주로 사용합니다.
			}
			
			#region Web Form 디자이너에서 생성한 코드
			
			protected override void OnInit(EventArgs e)
			{
				// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
				InitializeComponent();
				// base.OnInit raises the Init event, so the log line written below comes after any
				// Init handlers have run.
				base.OnInit(e);

				WriteMessage.WriteToFile("처리 페이지 생성(Init)");
			}
			
			/// <summary>
			/// 디자이너 지원에 필요한 메서드입니다.
			/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
			/// </summary>
			private void InitializeComponent()
			{    
				this.Button1.Click += new System.EventHandler(this.Button1_Click);
				this.Unload += new System.EventHandler(this.Page_Unload);
				this.Load += new System.EventHandler(this.Page_Load);
			}
			#endregion

			private void Page_Unload(object sender, System.EventArgs e)
			{
				WriteMessage.WriteToFile("처리 페이지 언로드(Unload)");
			}

			private void Button1_Click(object sender, System.EventArgs e)
			{
                // Convert.ToInt32 throws FormatException for non-numeric text; nothing catches it
                // here, so it reaches application-level error handling.
                int errTest = Convert.ToInt32("error");
			}
		}
    }

	namespace Ex01
	{
		/// <summary>
		/// When this class, or a subclass of it, is the application class, ASP.NET binds the
		/// Application_ and Session_ methods by their names. Global_BeginRequest is wired
		/// separately in the constructor, so each request logs two BeginRequest lines.
		/// </summary>
		public class Global : System.Web.HttpApplication
		{
			public Global()
			{
				InitializeComponent();
			}

			protected void Application_Start(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_Start");
			}

			protected void Session_Start(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Session_Start");
			}

			protected void Application_BeginRequest(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_BeginRequest");
			}

			protected void Application_EndRequest(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_EndRequest");
			}

			protected void Application_AuthenticateRequest(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_AuthenticateRequest");
			}

			protected void Application_Error(Object sender, EventArgs e)
			{
				// Context.Error holds the exception raised for the current request. It is not
				// cleared here, so ASP.NET still goes on to its own error response.
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_Error : " + Context.Error.Message );
			}

			protected void Session_End(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Session_End");
			}

			protected void Application_End(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_End");
			}

			protected void Application_ResolveRequestCache(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_ResolveRequestCache");
			}

			protected void Application_AcquireRequestState(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_AcquireRequestState");
			}

			protected void Application_PreRequestHandlerExecute(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_PreRequestHandlerExecute");
			}

			protected void Application_PostRequestHandlerExecute(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_PostRequestHandlerExecute");
			}

			protected void Application_ReleaseRequestState(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_ReleaseRequestState");
			}

			protected void Application_UpdateRequestCache(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_UpdateRequestCache");
			}

			protected void Application_PreSendRequestHeaders(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_PreSendRequestHeaders");
			}

			protected void Application_PreSendRequestContent(Object sender, EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Application_PreSendRequestContent");
			}

			#region Web Form 디자이너에서 생성한 코드
			/// <summary>
			/// 디자이너 지원에 필요한 메서드입니다.
			/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
			/// </summary>
			private void InitializeComponent()
			{    
				this.BeginRequest += new System.EventHandler(Global_BeginRequest);
			}
			#endregion

			private void Global_BeginRequest(object sender, System.EventArgs e)
			{
				Chapter14.Ex01.WriteMessage.WriteToFile("Global_BeginRequest");
			}
		}
	}


	namespace Ex01
	{
		/// <summary>
		/// Stands in for the response output stream: each written chunk is decoded to text and
		/// written to the wrapped stream through a StreamWriter, and each Write call is logged.
		/// </summary>
		public class HttpFilter : Stream
		{
			private System.IO.Stream _sink;
			private System.IO.StreamWriter _sw;
			/// <summary>
			/// Only stored and returned by Position; Read and Write never change it, and it is
			/// never passed to the sink.
			/// </summary>
			private long _position;

			public HttpFilter(Stream sink)
			{
				_sink = sink;
				// Write decodes with Encoding.Default and this writer encodes with it too, so text
				// reaches the sink in the same encoding it arrived in.
				_sw = new StreamWriter(_sink, System.Text.Encoding.Default);
			}

			public override bool CanRead
			{
				get { return true; } 
			}
			
			public override bool CanSeek
			{
				get { return true; } 
			}
			
			public override bool CanWrite
			{
				get { return true; } 
			}
			
			public override long Length
			{
				get { return _sink.Length; } 
			}
			
			public override long Position
			{
				get { return _position; } 
				set { _position = value; } 
			}

			public override long Seek(long offset, System.IO.SeekOrigin direction) 
			{
				
				return _sink.Seek(offset, direction);
			}
			
			public override void SetLength(long length) 
			{
				_sink.SetLength(length);
			}
			
			public override void Close() 
			{
				_sink.Close();
			}
			
			public override void Flush() 
			{ 
				// The writer buffers text, so it is flushed first; otherwise its buffered output
				// would not reach the sink before the sink is flushed.
				_sw.Flush();
				_sink.Flush();
			}

			public override int Read(byte[] buffer, int offset, int count) 
			{
				int i = _sink.Read(buffer, offset, count);
				return (i);
			}

			public override void Write(byte [] buffer, int offset, int count)
			{
				StringBuilder strBuff = new StringBuilder(System.Text.Encoding.Default.GetString(buffer, offset, count));

				_sw.Write(strBuff.ToString() );
				WriteMessage.WriteToFile("필터링 처리 수행");
			}
		}
	}

	namespace Ex01
	{
		/// <summary>
		/// Opens the log file in Append mode for every message, so lines build up across requests
		/// and restarts; Append also creates the file if it is missing.
		/// </summary>
		public class WriteMessage
		{
			public static void WriteToFile(string message)
			{
				const string strFileName = @"C:\Chap14_Ex01.log";
				FileStream fs = new FileStream(strFileName, System.IO.FileMode.Append, System.IO.FileAccess.Write);
				
				StreamWriter sw = new StreamWriter(fs, System.Text.Encoding.Default);
				// Each line holds the local time in the current culture's default format, a tab,
				// and then the message.
				sw.WriteLine(System.DateTime.Now.ToString() + "\t" + message);
				sw.Flush();
				sw.Close();
			}
		}
	}
}
