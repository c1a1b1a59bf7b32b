using System;
using System.IO;
using System.Text;
using System.Web;

namespace Chapter08.Ex07
{
	/// <summary>
	/// Response.Filter에 설치하는 응답 필터입니다.
	/// 응답의 첫 줄(첫 &lt;br&gt; 앞의 문자열)만 바꾸고, 나머지는 그대로 내보냅니다.
	/// </summary>
	public class HttpFilter : Stream
	{
		private Stream	_sink;
		private bool	_changed;

		public HttpFilter(Stream sink)
		{
			_sink = sink;
		}

		public override bool CanRead
		{
			get { return false; }
		}

		public override bool CanSeek
		{
			get { return false; }
		}

		public override bool CanWrite
		{
			get { return true; }
		}

		public override long Length
		{
			get { throw new NotSupportedException(); }
		}

		public override long Position
		{
			get { throw new NotSupportedException(); }
			set { throw new NotSupportedException(); }
		}

		public override long Seek(long offset, SeekOrigin origin)
		{
			throw new NotSupportedException();
		}

		public override void SetLength(long length)
		{
			throw new NotSupportedException();
		}

		public override int Read(byte[] buffer, int offset, int count)
		{
			throw new NotSupportedException();
		}

		public override void Flush()
		{
			_sink.Flush();
		}

		public override void Close()
		{
			_sink.Close();
		}

		public override void Write(byte[] buffer, int offset, int count)
		{
			if(_changed)
			{
				_sink.Write(buffer, offset, count);
				return;
			}

			// 첫 번째로 받은 출력에서 첫 줄만 바꾼다.
			_changed = true;
			Encoding encoding = HttpContext.Current.Response.ContentEncoding;
			string text = encoding.GetString(buffer, offset, count);
			int pos = text.IndexOf("<br>");
			if(pos >= 0)
				text = "<font color=\"red\">[HttpFilter] " + text.Substring(0, pos) + "</font>" + text.Substring(pos);

			byte[] bytes = encoding.GetBytes(text);
			_sink.Write(bytes, 0, bytes.Length);
		}
	}
}
