namespace PelvoRa
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;

	/// <summary>
	/// 회원(Users 테이블) 읽기: 로그인 확인과 회원 한 명의 정보.
	/// </summary>
	public class UsersDB
	{
		/// <summary>
		/// ID와 비밀번호가 맞으면 회원의 ID를, 틀리면 빈 문자열을 돌려준다.
		/// </summary>
		public string Login(string userId, string password)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("UserLogin", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@Password", SqlDbType.VarChar, 20)).Value = password;

			myConnection.Open();
			object foundId = myCommand.ExecuteScalar();
			myConnection.Close();

			if (foundId == null)
				return String.Empty;
			return (string)foundId;
		}

		/// <summary>
		/// 회원 한 명의 정보 (Name, Email, Password, Joomin, Birthday, ZipNumber, Phone, Address1, Address2,
		/// UserDirectory). 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetSingleUser(string userId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetSingleUser", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}
	}
}
