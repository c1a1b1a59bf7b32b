/*
 * HTTP module that, during authentication, rewrites a signed-in user's request for ex04/home.aspx
 * so the served path passes through a /users/ folder named after that user.
 */
using System.Web;

namespace HTTPModules.Ex04 {
    public class ChangePath : IHttpModule {
        HttpApplication _application = null;

        public void Init(HttpApplication application) {
            application.AuthenticateRequest += new System.EventHandler(this.authenticateRequest);
            _application = application;
        }

        public void authenticateRequest(object sender, System.EventArgs e) {
            // The match is case-insensitive, and "> 0" requires it to sit after the first
            // character.
            if (_application.Request.IsAuthenticated &&
                _application.Request.FilePath.ToLower().IndexOf("/ex04/home.aspx") > 0) {

                string rawpath = _application.Request.RawUrl.ToLower();
                int start = rawpath.IndexOf("/home.aspx");
                string UserName = _application.User.Identity.Name;
                // The index comes from the lowercased copy but slices the original RawUrl, which
                // keeps its casing. For example, "/app/Ex04/Home.aspx?x=1" for user bob becomes
                // "/app/Ex04/users/bob/Home.aspx?x=1".
                string uspath = _application.Request.RawUrl.Substring(0, start);

                uspath += "/users/" + UserName;
                uspath += _application.Request.RawUrl.Substring(start);
                _application.Context.RewritePath(uspath);
            }
        }

        public void Dispose() {
        }
    }
}
