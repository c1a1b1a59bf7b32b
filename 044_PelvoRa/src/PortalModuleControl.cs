using System;
using System.Collections;
using System.Web.UI;

namespace PelvoRa
{
	/// <summary>
	/// 포탈 모듈의 기반 클래스. 템플릿이 PortalId와 ModuleConfiguration을 넣어 준다.
	/// </summary>
	public class PortalModuleControl : UserControl
	{
		private int				_portalId = 0;
		private ModuleSettings	_moduleConfiguration;
		private Hashtable		_settings;

		public int PortalId
		{
			get{return _portalId;}
			set{_portalId = value;}
		}

		public ModuleSettings ModuleConfiguration
		{
			get{return _moduleConfiguration;}
			set{_moduleConfiguration = value;}
		}

		public int ModuleId
		{
			get{return (_moduleConfiguration == null) ? -1 : _moduleConfiguration.ModuleId;}
		}

		/// <summary>
		/// 모듈의 편집 권한(AuthorizedEditRoles)을 가진 사용자이면 true.
		/// </summary>
		public bool IsEditable
		{
			get{return _moduleConfiguration != null && PortalSecurity.IsInRoles(_moduleConfiguration.AuthorizedEditRoles);}
		}

		/// <summary>
		/// 모듈의 설정(ModuleSettings 테이블의 이름/값).
		/// </summary>
		public Hashtable Settings
		{
			get
			{
				if (_settings == null)
					_settings = PortalSettings.GetModuleSettings(ModuleId);
				return _settings;
			}
		}

		/// <summary>
		/// 모듈 출력이 캐시되는 키 (CachedPortalModuleControl).
		/// </summary>
		public string CacheKey
		{
			get{return "__Module" + ModuleId;}
		}
	}
}
