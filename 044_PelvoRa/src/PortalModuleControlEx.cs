using System;
using System.Web;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;

namespace PelvoRa
{
	/// <summary>
	/// 페이지 링크, 객체 캐시, 폼을 더한 포탈 모듈.
	/// </summary>
	public class PortalModuleControlEx : PortalModuleControl
	{
		/// <summary>
		/// 이름이 pageName인 페이지의 주소. '?'를 포함하므로 "&amp;키=값"을 이어 붙인다.
		/// </summary>
		public string GetLink(string pageName)
		{
			return ((PortalSettings)HttpContext.Current.Items["PortalSettings"]).GetPageLink(pageName);
		}

		// 캐시 키에는 "__Obj"가 앞에 붙는다 (CommonMethods와 같은 키).
		public object GetObjectFromCache(string key)
		{
			return CommonMethods.GetObjectFromCache(key);
		}

		public void SetObjectToCache(string key, object value, int minutes)
		{
			CommonMethods.SetObjectToCache(key, value, minutes);
		}

		public void RemoveObjectCache(string key)
		{
			CommonMethods.RemoveObjectCache(key);
		}

		public HtmlForm Form
		{
			get{return Page.Form;}
		}
	}
}
