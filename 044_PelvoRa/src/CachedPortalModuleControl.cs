using System;
using System.IO;
using System.Web.Caching;
using System.Web.UI;

namespace PelvoRa
{
	/// <summary>
	/// CacheTime(초)이 있는 모듈을 감싼다. 캐시에 출력이 없으면 DesktopSrc의 모듈을 읽어 그리고,
	/// 그 출력을 CacheTime 동안 캐시해 두었다가 그대로 내보낸다.
	/// </summary>
	public class CachedPortalModuleControl : PortalModuleControl
	{
		private string _cachedOutput = null;

		protected override void OnInit(EventArgs e)
		{
			// 모듈은 Init 때 만들어야 뷰 상태와 포스트백 이벤트를 받는다.
			EnsureChildControls();
			base.OnInit(e);
		}

		protected override void CreateChildControls()
		{
			_cachedOutput = (string)Context.Cache[CacheKey];

			if (_cachedOutput == null)
			{
				PortalModuleControl module = (PortalModuleControl)Page.LoadControl(ModuleConfiguration.DesktopSrc);
				module.PortalId = PortalId;
				module.ModuleConfiguration = ModuleConfiguration;
				Controls.Add(module);
			}
		}

		protected override void Render(HtmlTextWriter output)
		{
			if (_cachedOutput == null)
			{
				StringWriter writer = new StringWriter();
				base.Render(new HtmlTextWriter(writer));
				_cachedOutput = writer.ToString();
				Context.Cache.Insert(CacheKey, _cachedOutput, null,
					DateTime.Now.AddSeconds(ModuleConfiguration.CacheTime), Cache.NoSlidingExpiration);
			}
			output.Write(_cachedOutput);
		}
	}
}
