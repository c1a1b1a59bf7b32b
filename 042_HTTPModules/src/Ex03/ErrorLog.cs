/*
 * HTTP module for unhandled errors. It logs the raw URL, the exception message and the stack trace
 * to a file, then redirects to a configured error page, passing the failing file path as
 * SourcePage.
 */
using System;
using System.Web;
using System.Configuration;

namespace HTTPModules.Ex03 {
    public class ErrorLog : IHttpModule {
        HttpApplication _application = null;

        public void Init(HttpApplication application) {
            application.Error += new System.EventHandler(this.error);
            _application = application;
        }

        public void error(object sender, System.EventArgs e) {
            string errMsg = "\n에러 !! ";

            errMsg += "\nURL : " + _application.Request.RawUrl;
            errMsg += "\n메세지 : " + _application.Context.Error.Message;
            errMsg += "\nStackTrace : " + _application.Context.Error.StackTrace;

            WriteMessage.WriteToFile(errMsg);

            String ErrStr = System.Configuration.ConfigurationSettings.AppSettings["ErrorPage"];

            if (ErrStr == null)
                ErrStr = "ErrorReport.aspx";

            // TrimEnd stops a root application path from doubling the slash: "/" gives
            // "/ErrorReport.aspx" and "/app" gives "/app/ErrorReport.aspx". The page name defaults
            // to ErrorReport.aspx when ErrorPage is unset.
            ErrStr = _application.Request.ApplicationPath.TrimEnd('/') + "/" + ErrStr;
            ErrStr += "?SourcePage=" + _application.Request.FilePath;

            _application.Response.Redirect(ErrStr);
        }

        public void Dispose() {
        }
    }
}
