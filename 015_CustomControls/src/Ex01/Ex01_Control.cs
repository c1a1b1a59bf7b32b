/*
 * Logs each ASP.NET lifecycle stage this control passes through by appending one line per stage to
 * a log file through WriteToFile. The constructor writes a timestamped header block, and every
 * override and interface method after it adds an indented step line, so the file shows the order
 * in which the framework called them. Render emits a text input named after UniqueID and a button
 * whose click posts back to this control, so LoadPostData and RaisePostBackEvent are called here.
 */
using System;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.IO;
using System.Text;

namespace CustomControls.Ex01 {
	public class Ex01_Control : Control, IPostBackEventHandler, IPostBackDataHandler {
		public Ex01_Control()
		{	WriteToFile("컨트롤 생성", "Ex01_Control", OutPutMode.ControlCreate); }

		protected override void OnInit(EventArgs e)
		{	WriteToFile("Init", "OnInit", OutPutMode.General); }

		protected override void LoadViewState(object savedState)
		{	WriteToFile("ViewState 복구", "LoadViewState", OutPutMode.General); }
		
		public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			WriteToFile("포스트백 데이터 처리", "LoadPostData", OutPutMode.General); 
			// Returning true makes the framework call RaisePostDataChangedEvent later in the same
			// postback, so that step is logged too.
			return true;
		}

		protected override void OnLoad(EventArgs e)
		{	WriteToFile("Load", "OnLoad", OutPutMode.General); }
				
		public void RaisePostDataChangedEvent()
		{	WriteToFile("데이터 변경 이벤트 발생", "RaisePostDataChangedEvent", OutPutMode.General); }

		public void RaisePostBackEvent(string eventArgument)
		{	WriteToFile("포스트백 이벤트 발생", "RaisePostBackEvent", OutPutMode.General); }

		protected override void OnPreRender(EventArgs e)
		{	WriteToFile("PreRender", "OnPreRender", OutPutMode.General); }

		protected override object SaveViewState()
		{	
			WriteToFile("ViewState 저장", "SaveViewState", OutPutMode.General);
			// Returning a non-null object gives the control saved view state, so LoadViewState is
			// called and logged on the next postback.
			return new object();
		}

		protected override void Render(HtmlTextWriter writer)
		{	
			// 텍스트 박스 그리기
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID);
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();

			// 버튼 그리기
			writer.AddAttribute(HtmlTextWriterAttribute.Onclick, 
				Page.GetPostBackEventReference(this, ""));
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "button");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, "Post Back");
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();
			
			// 기반 클래스의 Render() 메소드 호출
			base.Render (writer);

			WriteToFile("렌더링", "RenderContents", OutPutMode.General); 
		}

		protected override void OnUnload(EventArgs e)
		{	WriteToFile("Unload", "OnUnload", OutPutMode.General); }

		private enum OutPutMode {ControlCreate, General}

		private void WriteToFile(string step, string method, OutPutMode outPutMode)
		{
			// Outside a web request, such as at design time, nothing is logged.
			if(HttpContext.Current == null)
				return; // 로그 파일은 웹 페이지 실행 중에만 기록
			
			// 로그 파일에 대한 FileStream 개체 만들기
			string path = @"C:\Chap21_Ex01.log";
			FileStream fs = new FileStream(path, FileMode.Append, FileAccess.Write);
			// FileStream 개체로 초기화된 StreamWriter 개체 만들기
			StreamWriter sw = new StreamWriter(fs, Encoding.Default);

			// ControlCreate first writes two blank lines and a timestamped header, so each
			// control's entries start a new block in the file.
			if(outPutMode == OutPutMode.ControlCreate)
			{
				// 2줄 추가 후
				sw.WriteLine();
				sw.WriteLine();
				// 사용자 컨트롤이 처리 시작됐음을 기록
				sw.WriteLine("컨트롤 처리 시작" + "\t" + DateTime.Now.ToString() + " :"); 		
				// 전달받은 이벤트 이름과 발생한 메소드 이름 기록
				sw.Write("\t" + step);
				sw.WriteLine("\t- " + method + " 메소드");	
			}
			else if(outPutMode == OutPutMode.General)
			{
				// 전달받은 이벤트 이름과 발생한 메소드 이름 기록
				sw.Write("\t" + step);
				sw.WriteLine("\t- " + method + " 메소드");	
			}

			// Closing the writer also closes the underlying FileStream, so the file is released
			// before the next call appends to it.
			sw.Close();		// StreamWriter 닫기
		}
	}
}
