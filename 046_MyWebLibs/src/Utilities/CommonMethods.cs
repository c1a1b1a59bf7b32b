/*
 * Static helpers for ASP.NET pages: fallback parsing of request values, client alert and redirect
 * scripts, control and form lookup, startup focus and onload registration, cache wrappers and
 * application-relative image paths. The alert and redirect helpers write a script or HTML block
 * straight into the current response, and all of them except PrintMsg then end it. Text placed
 * into generated JavaScript literals goes through JsString first, and values inside HTML
 * attributes are also HTML-encoded. SetFocus relies on GetForm and RegisterOnloadFunction, and the
 * rollover controls call RealImagePath.
 */
using System;
using System.Web;
using System.Web.Caching;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace MyWebLibs.Utilities
{
	public class CommonMethods
	{
		public CommonMethods()
		{

		}

		// 유효성 체크
		private static string strValid(String str, String strDefault)
		{
			// Doubles every single quote, so O'Neil becomes O''Neil. A null str makes Replace
			// throw, and the catch then returns strDefault.
			string a = "";
			try{
				a = str;
				a = a.Replace("'", "''");
			}catch{
				a = strDefault;
			}
			return a;
		}

		// 자바스크립트 문자열 리터럴에 넣을 수 있도록 인코딩
		private static string JsString(string str)
		{
			// Null becomes an empty literal. Quotes, backslashes and line breaks are escaped so
			// the result fits in a quoted JavaScript string. The characters <, > and & become hex
			// escapes so text such as </script> cannot close the enclosing script block, and
			// U+2028/U+2029 are escaped because JavaScript treats them as line breaks.
			if (str == null) return String.Empty;
			System.Text.StringBuilder sb = new System.Text.StringBuilder(str.Length);
			foreach (char c in str)
			{
				switch (c)
				{
					case '\\': sb.Append("\\\\"); break;
					case '\'': sb.Append("\\'"); break;
					case '"': sb.Append("\\\""); break;
					case '\n': sb.Append("\\n"); break;
					case '\r': sb.Append("\\r"); break;
					case '<': sb.Append("\\x3c"); break;
					case '>': sb.Append("\\x3e"); break;
					case '&': sb.Append("\\x26"); break;
					case '\u2028': sb.Append("\\u2028"); break;
					case '\u2029': sb.Append("\\u2029"); break;
					default: sb.Append(c); break;
				}
			}
			return sb.ToString();
		}

		private static int intValid(string str, int intDefault)
		{
			int a = 0;

			try{
				// int.Parse throws on null, non-numeric text or a value outside the int range, and
				// each of those cases yields intDefault.
				a = int.Parse(str);
			}catch{
				a = intDefault;
			}
			return a;
		}

		// 클라이언트 string 값
		public static string RequestStr(string str1, string str2, string strDefault)
		{
			string a = strValid(str1, strDefault);
			// Falls back to str2 whenever the first result equals strDefault, which happens for a
			// null str1 and also when str1 literally equals the default.
			if(a != strDefault) return a;

			a = strValid(str2, strDefault);

			return a;
		}

		public static string RequestStr(string str1, string strDefault)
		{
			string a = strValid(str1, strDefault);
			return a;
		}

		// 이 사이트 안의 주소("/"로 시작하고 "//"나 "/\"로 시작하지 않음)인지
		public static bool IsLocalUrl(string url)
		{
			// Requires a leading slash but rejects // and /\, which browsers read as the start of
			// a different host.
			return url != null && url.StartsWith("/") && !url.StartsWith("//") && !url.StartsWith("/\\");
		}

		// 클라이언트 int 값
		public static int RequestInt(string str1, string str2, int intDefault)
		{
			int a = intValid(str1, intDefault);
			// A parsed value equal to intDefault also counts as missing, so ("0", "5", 0) returns
			// 5, as does ("abc", "5", 0).
			if(a != intDefault) return a;

			a = intValid(str2, intDefault);

			return a;			

		}

		public static int RequestInt(string str1, int intDefault)
		{
			int a = intValid(str1, intDefault);
			return a;			

		}

		// 자바스크립트로 알람메시지를 출력
		public static void PrintMsg(string strMessage)
		{
			string sHTML = "<script language=\"javascript\">\n	" +
				"<!--\n		" +
				"alert('" + JsString(strMessage) + "');\n" +
				"//-->\n	" +
				"</script>\n";

			// Writes at the current point in the response and lets the request keep running,
			// unlike the helpers below, which end it.
			HttpContext.Current.Response.Write(sHTML);
		}

		// 자바스크립트로 알람메시지를 출력하고, 창을 닫는 문장을 출력
		public static void PrintMsgAndClose(string strMessage)
		{
			string sHTML = "<script language=\"javascript\">\n	" +
				"<!--\n		" +
				"alert('" + JsString(strMessage) + "');\n" +
				"	self.close();\n" +
				"//-->\n	" +
				"</script>\n";

			HttpContext.Current.Response.Write(sHTML);
			// Response.End stops the rest of the page from running, so the client receives only
			// what was already written plus this script.
			HttpContext.Current.Response.End();
		}

		// 자바스크립트로 알람메시지를 출력하고, 창을 지정한 위치로 이동
		public static void PrintMsgAndRedir(string strMessage, string redirUri)
		{
			string sHTML = "<script language=\"javascript\">\n	" +
				"<!--\n		" +
				"alert('" + JsString(strMessage) + "');\n" +
				"	window.document.location.href='" + JsString(redirUri) + "';\n" +
				"//-->\n	" +
				"</script>\n";

			HttpContext.Current.Response.Write(sHTML);
			HttpContext.Current.Response.End();
		}

		// 자바스크립트로 알람메시지를 출력하고, 창을 닫으면서 오프너를 다른페이지로 이동
		public static void PrintMsgAndCloseAndOpenerRedir(string strMessage, string redirUri)
		{
			string sHTML = "<script language=\"javascript\">\n	" +
				"<!--\n		" +
				"alert('" + JsString(strMessage) + "');\n" +
				"	opener.document.location.href='" + JsString(redirUri) + "';\n" +
				"	self.close();\n" +
				"//-->\n	" +
				"</script>\n";

			HttpContext.Current.Response.Write(sHTML);
			HttpContext.Current.Response.End();
		}

		// 자바스크립트로 알람메시지를 출력하고, 창을 닫으면서 오프너를 새로고침
		public static void PrintMsgAndCloseAndOpenerReload(string strMessage)
		{
			string sHTML = "<script language=\"javascript\">\n" +
				"<!--\n		" +
				"alert('" + JsString(strMessage) + "');\n" +
				"	self.close();\n" +
				"	opener.document.location.reload();\n" +
				"//-->\n	" +
				"</script>\n";

			HttpContext.Current.Response.Write(sHTML);
			HttpContext.Current.Response.End();
		}

		// 자바스크립트로 알람메시지를 출력하고, 창을 뒤로감
		public static void PrintMsgBack(string strMessage)
		{
			string sHTML = "<script language=\"javascript\">\n" +
				"<!--\n" +
				"alert('" + JsString(strMessage) + "');\n" +
				"history.back();\n" +
				"//-->\n" +
				"</script>\n";

			HttpContext.Current.Response.Write(sHTML);
			HttpContext.Current.Response.End();
		}

		// 메세지 출한후 url로 target 창에 페이지 이동
		public static void PrintMsgRedirectTarget(string message, string url, string target)
		{
			// The message is escaped for the JavaScript literal first and then HTML-encoded,
			// because it sits inside a double-quoted onLoad attribute that the browser decodes
			// before running the script. Once the alert is dismissed, the form posts to url in the
			// target window.
			string sHTML = "<html>\n" + 
					"<body onLoad=\"alert('" + HttpUtility.HtmlEncode(JsString(message)) + "');document.redir.submit();\">\n" +
					"<form action=\"" + HttpUtility.HtmlEncode(url) + "\" target=\"" + HttpUtility.HtmlEncode(target) + "\" name=redir method=post>\n" +
					"<input type=hidden name=name value=''>\n" +
					"</form>\n" +
					"</body>\n" +
					"</html>\n";

			HttpContext.Current.Response.Write(sHTML);
			HttpContext.Current.Response.End();
		}

		// url로 target 창에 페이지 이동
		public static void RedirectTarget(string url, string target)
		{
			string sHTML = "<html>\n" + 
				"<body onLoad=\"document.redir.submit();\">\n" +
				"<form action=\"" + HttpUtility.HtmlEncode(url) + "\" target=\"" + HttpUtility.HtmlEncode(target) + "\" name=redir method=post>\n" +
				"<input type=hidden name=name value=''>\n" +
				"</form>\n" +
				"</body>\n" +
				"</html>\n";

			HttpContext.Current.Response.Write(sHTML);
			HttpContext.Current.Response.End();

		}


		/// <summary>
		/// Searches depth-first in control order, testing each child's ID before searching its
		/// subtree. Returns the first match in that order, or null when nothing matches.
		/// </summary>
		public static Control FindControlAll(Control o, string sName)
		{
			Control oChild;

			foreach (Control c in o.Controls)
			{	
				if(c.ID == sName)
					return c;
				if(c.HasControls())
				{
					oChild = FindControlAll(c, sName);
					if(oChild != null)
						return oChild;
				}
			}
			return null;
		}

		// 페이지에서 폼을 찾음
		public static HtmlForm GetForm(Page op)
		{
            // Only the page's direct children are checked, so a form nested inside another control
            // is not found and the exception is thrown.
            foreach (Control frm in op.Controls)
			{
				if (frm is HtmlForm)  return (HtmlForm)frm;
			}
			throw(new Exception("이상하다 왜 폼이없지??"));
		}

		//컨트롤에 포커스를 준다.
		public static bool SetFocus(Control oc)
		{

			if(null == oc.Page)
				throw(new Exception("SetFocus 메소드의 인자는 페이지에 추가된 컨트롤만 사용하실 수 있습니다."));

			// Braces are doubled so string.Format leaves single braces in the output. {0} and {1}
			// become the form and control client IDs, addressed as document.form.control.
			string sScript = 
				@"
<script language=""javascript"">
<!--
function _StartupFocus()
{{
	document.{0}.{1}.focus();
}}

-->
</script>
			";

			// Only the first call per page registers focus. Later calls return false, and the
			// earlier target keeps the focus.
			if (!oc.Page.IsStartupScriptRegistered("_ClientFocusScript"))
			{
				sScript = string.Format(sScript, GetForm(oc.Page).ClientID, oc.ClientID);
				oc.Page.RegisterStartupScript("_ClientFocusScript", sScript );
				RegisterOnloadFunction(oc.Page, "_StartupFocus()");
				return true;
			}

			return false;
		}

		public static void RegisterOnloadFunction(Page page, string functionName)
		{
			// The dispatcher block is added once per page and replaces window.onload. Each call
			// then appends one entry to __onloadFunctionArray, and the dispatcher evaluates the
			// entries in registration order when the page loads.
			if (!page.IsClientScriptBlockRegistered("_ClientOnloadOnScript"))
			{
				string sScript = 
					@"
<script language=""javascript"">
<!--
	function _OnloadExectionFunction()
	{
		for (var i=0; i<__onloadFunctionArray.length; i++)
		{
			eval(__onloadFunctionArray[i]);
		}
	}

	window.onload = _OnloadExectionFunction;
-->
</script>
			";
				page.RegisterClientScriptBlock("_ClientOnloadOnScript", sScript);
			}
			page.RegisterArrayDeclaration("__onloadFunctionArray", "'" + functionName + "'");
		}

		//캐싱
		public static void SetObjectToCache(string key, object toCache, int lifeMinute)
		{
			// Keys get the __Obj prefix shared with the get and remove helpers. The item expires
			// lifeMinute minutes after insertion with no sliding renewal, so a value of 30 drops
			// it half an hour later even if it was read in between.
			HttpContext.Current.Cache.Insert("__Obj" + key, toCache, 
				null, DateTime.Now.AddMinutes(lifeMinute), TimeSpan.Zero, CacheItemPriority.High, null);
		}

		public static object GetObjectFromCache(string key)
		{
			return HttpContext.Current.Cache["__Obj" + key];
		}

		public static void RemoveObjectCache(string key)
		{
			HttpContext.Current.Cache.Remove("__Obj"+key);
		}

		public static string RealImagePath(string imgPath)
		{
			// Blank or whitespace-only paths, and paths not starting with ~, are returned
			// unchanged.
			if(imgPath.Trim() == string.Empty)
				return imgPath;

			if(imgPath.Substring(0, 1) != "~")
				return imgPath;

			// For ~/img/a.gif, the tilde and one leading slash are removed, giving img/a.gif. With
			// ApplicationPath /shop the result is /shop/img/a.gif, and for the root application /
			// it is img/a.gif.
			string strRealImagePath = imgPath.Substring(1);
			strRealImagePath = (strRealImagePath.Substring(0, 1) == "/") ? strRealImagePath.Substring(1) : strRealImagePath;

			string strReplacedAppName = HttpContext.Current.Request.ApplicationPath;

			return ((strReplacedAppName.CompareTo("/") == 0) ? "": strReplacedAppName + "/") + strRealImagePath;
		}
	}
}
