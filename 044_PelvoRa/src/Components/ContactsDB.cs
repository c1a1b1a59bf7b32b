namespace PelvoRa
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;

	public class ContactsDB
	{
		/// <summary>
		/// 연락처 모듈의 연락처들 (Name, Role, Email, Contact1, Contact2). 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetContacts(int moduleId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetContacts", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@ModuleID", SqlDbType.Int)).Value = moduleId;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}
	}
}
