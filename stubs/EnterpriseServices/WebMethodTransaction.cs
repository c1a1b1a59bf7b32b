// Stands in for the COM+ transaction in which ASP.NET runs a web method marked WebMethod(TransactionOption=Required).
// Mono's web-service handler hands such a method to System.Web.Util.Transactions.InvokeTransacted, which
// throws PlatformNotSupportedException. This HTTP module (web.config, system.web/httpModules), built into
// 052_WebServices with ContextUtil.cs, turns the option off in the attribute Mono's handler reads and runs the handler
// in an object context of ContextUtil.cs instead: connections the method opens enlist in the context's transaction,
// which commits after the method returns and rolls back after ContextUtil.SetAbort or a fault (HTTP status 500).
using System;
using System.Reflection;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace System.EnterpriseServices
{
	public class WebMethodTransaction : IHttpModule
	{
		private static readonly Type handlerType = typeof(WebService).Assembly.GetType("System.Web.Services.Protocols.WebServiceHandler");
		private const BindingFlags Internal = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;

		public void Init(HttpApplication app)
		{
			app.PreRequestHandlerExecute += new EventHandler(Begin);
			app.PostRequestHandlerExecute += new EventHandler(End);
			app.EndRequest += new EventHandler(End);
		}

		public void Dispose()
		{
		}

		private void Begin(object sender, EventArgs e)
		{
			HttpContext http = ((HttpApplication)sender).Context;
			if (!handlerType.IsInstanceOfType(http.Handler))
				return;
			object protocol = handlerType.GetField("protocol", Internal).GetValue(http.Handler);
			LogicalMethodInfo method = (LogicalMethodInfo)protocol.GetType().GetProperty("MethodInfo", Internal).GetValue(protocol, null);
			WebMethodAttribute declared = method == null ? null : (WebMethodAttribute)method.GetCustomAttribute(typeof(WebMethodAttribute));
			if (declared == null || declared.TransactionOption != TransactionOption.Required)
				return;
			WebMethodAttribute read = (WebMethodAttribute)protocol.GetType().GetProperty("MethodAttribute", Internal).GetValue(protocol, null);
			read.TransactionOption = TransactionOption.Disabled;
			ObjectContext context = new ObjectContext(declared.TransactionOption);
			context.Enter();
			http.Items[typeof(ObjectContext)] = context;
		}

		private void End(object sender, EventArgs e)
		{
			HttpContext http = ((HttpApplication)sender).Context;
			ObjectContext context = (ObjectContext)http.Items[typeof(ObjectContext)];
			if (context == null)
				return;
			http.Items.Remove(typeof(ObjectContext));
			context.Leave();
			if (http.Response.StatusCode == 500)
				context.Consistent = false;
			context.End();
		}
	}
}
