/*
 * Fetches one module's announcements through the GetAnnouncements stored procedure and returns an
 * open data reader over them.
 */
namespace PelvoRa
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;

	public class AnnouncementsDB
	{
		/// <summary>
		/// 공지사항 모듈의 글들 (Title, Description, CreatedDate). 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetAnnouncements(int moduleId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetAnnouncements", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@ModuleID", SqlDbType.Int)).Value = moduleId;

			// The connection has to stay open while the reader is in use. CloseConnection closes
			// it when the caller closes the reader.
			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}
	}
}
