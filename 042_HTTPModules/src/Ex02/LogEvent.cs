/*
 * HTTP module that writes a marker line into the response when each request begins. When a request
 * ends, it re-raises the application's EndRequest through its own EndRequest event, passing itself
 * as the sender.
 */
using System.Web;

namespace HTTPModules.Ex02 {
    public class LogEvent : IHttpModule {
        public delegate void _endRequest(object sender, System.EventArgs e);

        public event _endRequest EndRequest;

        HttpApplication _application = null;

        public void Init(HttpApplication application) {
            application.BeginRequest += new System.EventHandler(this.beginRequest);
            application.EndRequest += new System.EventHandler(this.endRequest);
            _application = application;
        }

        public void beginRequest(object sender, System.EventArgs e) {
            _application.Response.Write("beginRequest : HTTP 모듈 안에서<br>");
        }

        public void endRequest(object sender, System.EventArgs e) {
            // With no subscribers the event is null, so nothing is raised.
            if (EndRequest != null)
                EndRequest(this, e);
        }

        public void Dispose() {
        }
    }
}
