/*
 * Loads the portal's tabs, its pages and the modules of one active page through three stored
 * procedures on one SQL connection, and reads a module's name/value settings on demand. The
 * constructor must read the tabs first, because each page's TabIndex is its tab's position in
 * DesktopTabs. The page read then settles ActivePage, whose PageID is the parameter of the module
 * read, so the three reads must stay in this order. Pages are also kept by name, so GetPageLink
 * can turn a page name into a link without going back to the database.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;

namespace PelvoRa
{
	/// <summary>
	/// 탭 하나의 정보. DesktopTabs의 마지막 탭은 관리자 탭이다.
	/// </summary>
	public class TabStripDetails
	{
		public int		TabId;
		public string	AuthorizedRoles;
	}

	/// <summary>
	/// 모듈 하나의 설정 (Modules 테이블의 한 행).
	/// </summary>
	public class ModuleSettings
	{
		public int		ModuleId;
		public string	PaneName;
		public int		CacheTime;
		public string	DesktopSrc;
		public string	AuthorizedEditRoles;
	}

	/// <summary>
	/// 페이지 하나의 설정: 템플릿, 권한, 모듈들.
	/// </summary>
	public class PageSettings
	{
		public int			PageID;
		public int			TabId;
		public int			TabIndex;
		public string		PageTemplateName;
		public string		AuthorizedRoles;
		public ArrayList	Modules = new ArrayList();
	}

	/// <summary>
	/// 요청된 페이지의 포탈 설정. Global이 요청마다 만들어 Context.Items["PortalSettings"]에 넣는다.
	/// </summary>
	public class PortalSettings
	{
		public int			PortalId;
		public PageSettings	ActivePage;
		public ArrayList	DesktopTabs = new ArrayList();
		// 페이지 이름 -> PageSettings (GetLink가 쓴다)
		private Hashtable	_pages = new Hashtable();

		/// <summary>
		/// pageId의 페이지를 활성 페이지로 읽는다. 없는 페이지이면 첫 페이지(메인)가 활성 페이지가 된다.
		/// </summary>
		public PortalSettings(int pageId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			try
			{
				myConnection.Open();

				SqlCommand myCommand = new SqlCommand("PortalGetTabs", myConnection);
				myCommand.CommandType = CommandType.StoredProcedure;
				SqlDataReader dr = myCommand.ExecuteReader();
				while (dr.Read())
				{
					// Every tab row overwrites PortalId, so the last row read sets it; with no tab
					// rows it stays 0.
					PortalId = (int)dr["PortalID"];
					TabStripDetails tab = new TabStripDetails();
					tab.TabId = (int)dr["TabID"];
					tab.AuthorizedRoles = (string)dr["AuthorizedRoles"];
					DesktopTabs.Add(tab);
				}
				dr.Close();

				myCommand = new SqlCommand("PortalGetPages", myConnection);
				myCommand.CommandType = CommandType.StoredProcedure;
				dr = myCommand.ExecuteReader();
				while (dr.Read())
				{
					PageSettings page = new PageSettings();
					page.PageID = (int)dr["PageID"];
					page.TabId = (int)dr["TabID"];
					page.PageTemplateName = (string)dr["TemplateSrc"];
					page.AuthorizedRoles = (string)dr["AuthorizedRoles"];
					// TabIndex is the position of the last tab whose TabId matches, and stays 0
					// (the first tab) when none does. For example, tabs with ids 5, 7 and 9 and a
					// page with TabID 9 give TabIndex 2.
					for (int i = 0; i < DesktopTabs.Count; i++)
						if (((TabStripDetails)DesktopTabs[i]).TabId == page.TabId)
							page.TabIndex = i;
					// A later row with the same PageName replaces the earlier one, so GetPageLink
					// finds only the last.
					_pages[(string)dr["PageName"]] = page;
					// The first page read becomes active and is replaced only by the page whose
					// PageID matches. The module read below needs ActivePage, so PortalGetPages
					// must return at least one row.
					if (ActivePage == null || page.PageID == pageId)
						ActivePage = page;
				}
				dr.Close();

				myCommand = new SqlCommand("PortalGetPageModules", myConnection);
				myCommand.CommandType = CommandType.StoredProcedure;
				myCommand.Parameters.Add("@PageID", SqlDbType.Int).Value = ActivePage.PageID;
				dr = myCommand.ExecuteReader();
				while (dr.Read())
				{
					ModuleSettings module = new ModuleSettings();
					module.ModuleId = (int)dr["ModuleID"];
					module.PaneName = (string)dr["PaneName"];
					module.CacheTime = (int)dr["CacheTime"];
					module.DesktopSrc = (string)dr["DesktopSrc"];
					module.AuthorizedEditRoles = (string)dr["AuthorizedEditRoles"];
					ActivePage.Modules.Add(module);
				}
				dr.Close();
			}
			finally
			{
				// Closing the connection here also ends any reader still open when a read throws.
				myConnection.Close();
			}
		}

		/// <summary>
		/// 이름으로 페이지의 주소를 얻는다. 주소는 이미 '?'를 포함하므로 "&amp;키=값"을 이어 붙일 수 있다.
		/// </summary>
		public string GetPageLink(string pageName)
		{
			PageSettings page = (PageSettings)_pages[pageName];
			// An unknown name gives pageid=0. The constructor then keeps the first page as active,
			// unless some page really has PageID 0.
			return "/DesktopDefault.aspx?pageid=" + (page == null ? 0 : page.PageID);
		}

		/// <summary>
		/// 모듈의 설정(이름/값)을 읽는다.
		/// </summary>
		public static Hashtable GetModuleSettings(int moduleId)
		{
			Hashtable settings = new Hashtable();

			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("PortalGetModuleSettings", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add("@ModuleID", SqlDbType.Int).Value = moduleId;

			myConnection.Open();
			// CloseConnection ties the connection to the reader, so the dr.Close below also closes
			// the connection. A repeated SettingName keeps its last value.
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			while (dr.Read())
				settings[(string)dr["SettingName"]] = (string)dr["SettingValue"];
			dr.Close();

			return settings;
		}
	}
}
