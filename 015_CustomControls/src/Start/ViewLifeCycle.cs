/*
 * Logs each life-cycle stage it passes through to a text file, and renders a text box plus a
 * button so that a postback reaches the data and event stages. The text box is named with
 * UniqueID, which routes its posted value to LoadPostData, and the button posts back targeting
 * this control. Each log line is appended by WriteToFile, which opens and closes the file on every
 * call.
 */
using System;
using System.Web;
using System.Web.UI;
using System.IO;
using System.Collections.Specialized;

namespace CustomControls.Start
{
    public class ViewLifeCycle : Control, IPostBackDataHandler, IPostBackEventHandler
    {
        /// <summary>
        /// ControlCreate starts a new timestamped block in the log; General writes one indented
        /// line.
        /// </summary>
        private enum OutPutMode
        {
            ControlCreate = 0,
            General = 1
        };

        public ViewLifeCycle()
        {
            WriteToFile("컨트롤 생성", "ViewLifeCycle", OutPutMode.ControlCreate);
        }

        protected override void OnInit(EventArgs e)
        {
            WriteToFile("Init", "OnInit", OutPutMode.General);
        }

        protected override void LoadViewState(object savedState)
        {
            WriteToFile("ViewState 복구", "LoadViewState", OutPutMode.General);
        }

        /// <summary>
        /// Returning true tells the page the data changed, so RaisePostDataChangedEvent is queued
        /// after load on every postback that carries this text box.
        /// </summary>
        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            WriteToFile("포스트백 데이터 처리", "LoadPostData", OutPutMode.General);
            return true;
        }

        protected override void OnLoad(EventArgs e)
        {
            WriteToFile("Load", "OnLoad", OutPutMode.General);
        }

        public void RaisePostDataChangedEvent()
        {
            WriteToFile("데이터 변경 이벤트 발생", "RaisePostDataChangedEvent", OutPutMode.General);
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            WriteToFile("포스트백 이벤트 발생", "RaisePostBackEvent", OutPutMode.General);
        }

        protected override void OnPreRender(EventArgs e)
        {
            WriteToFile("PreRender", "OnPreRender", OutPutMode.General);
        }

        protected override object SaveViewState()
        {
            WriteToFile("ViewState 저장", "SaveViewState", OutPutMode.General);
            // A non-null value is returned so that there is saved state for LoadViewState to
            // receive on the next postback.
            return new object();
        }

        protected override void Render(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();

            // GetPostBackEventReference builds a client script call that posts the form with this
            // control's UniqueID as the event target, which leads the page to call
            // RaisePostBackEvent.
            writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.GetPostBackEventReference(this, ""));
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "button");
            writer.AddAttribute(HtmlTextWriterAttribute.Value, "Post Back");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();

            // Control.Render renders any child controls; the log entry follows, so it records the
            // end of rendering.
            base.Render(writer);
            WriteToFile("렌더링", "RenderContents", OutPutMode.General);
        }

        protected override void OnUnload(EventArgs e)
        {
            WriteToFile("Unload", "OnUnload", OutPutMode.General);
        }

        private void WriteToFile(string step, string method, OutPutMode outPutMode)
        {
            if (HttpContext.Current == null) return;

            string strFilePath = @"C:\Chap21_ControlLifeCycle.log";

            FileStream fileStream = new FileStream(strFilePath, FileMode.Append, FileAccess.Write);
            StreamWriter streamWriter = new StreamWriter(fileStream, System.Text.Encoding.Default);

            if (outPutMode == OutPutMode.ControlCreate)
            {
                streamWriter.WriteLine();
                streamWriter.WriteLine();
                streamWriter.WriteLine("컨트롤 처리 시작\t" + DateTime.Now.ToString() + " :");

                streamWriter.Write("\t" + step);
                streamWriter.WriteLine("\t- " + method + " 메소드");
            }
            else if (outPutMode == OutPutMode.General)
            {
                streamWriter.Write("\t" + step);
                streamWriter.WriteLine("\t- " + method + " 메소드");
            }
            // Closing the writer flushes buffered text and closes the file stream, which releases
            // the file for the next call.
            streamWriter.Close();
        }
    }
}
