namespace PelvoRa
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;

	/// <summary>
	/// 관리 설정: 사이트 전체 설정(GlobalSettings), 포탈의 역할, 모듈 설정.
	/// </summary>
	public class AdminDB
	{
		/// <summary>
		/// 이름이 key인 전체 설정 값 ("hotNewsContent", "MailLimitSize"). 없으면 null.
		/// </summary>
		public string GetGlobalSetting(string key)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetGlobalSetting", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@SettingName", SqlDbType.VarChar, 50)).Value = key;

			myConnection.Open();
			string value = (string)myCommand.ExecuteScalar();
			myConnection.Close();

			return value;
		}

		/// <summary>
		/// 전체 설정 값을 저장한다 (없으면 더한다).
		/// </summary>
		public void SaveGlobalSetting(string key, string value)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("SaveGlobalSetting", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@SettingName", SqlDbType.VarChar, 50)).Value = key;
			myCommand.Parameters.Add(new SqlParameter("@SettingValue", SqlDbType.NText)).Value = value;

			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// 포탈의 역할들 (RoleID, RoleName). 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetPortalRoles(int portalId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetPortalRoles", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@PortalID", SqlDbType.Int)).Value = portalId;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}

		/// <summary>
		/// 모듈 설정 하나를 저장한다 (없으면 더한다).
		/// </summary>
		public void UpdateModuleSetting(int moduleId, string settingName, string settingValue)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("UpdateModuleSetting", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@ModuleID", SqlDbType.Int)).Value = moduleId;
			myCommand.Parameters.Add(new SqlParameter("@SettingName", SqlDbType.VarChar, 50)).Value = settingName;
			myCommand.Parameters.Add(new SqlParameter("@SettingValue", SqlDbType.VarChar, 1500)).Value = settingValue;

			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}
	}
}
