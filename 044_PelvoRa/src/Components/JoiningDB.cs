/*
 * Calls the member procedures for sign-up: an ID availability check, a zip-code search by
 * neighborhood name, adding a member and changing a member's details. AddUser and ModifyUserInfo
 * share AddUserInfoParameters for the common fields. Both read the procedure's RETURN value as
 * their status code, turn any exception into -3, and close the connection in a finally block. A
 * successful AddUser also creates the member's folder tree on disk.
 */
namespace PelvoRa.Components
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;
	using System.IO;

	/// <summary>
	/// 회원 가입과 정보 변경, 가입 화면의 ID 검사와 우편번호 찾기.
	/// </summary>
	public class JoiningDB
	{
		/// <summary>
		/// ID 검사: 아직 아무도 쓰지 않는 ID이면 true (가입할 수 있다), 이미 있는 ID이면 false.
		/// </summary>
		public bool CheckUserIDDup(string userId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("JoiningCountUserID", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;

			myConnection.Open();
			// ExecuteScalar's result is cast straight to int, so the procedure has to return the
			// count as an int in the first column.
			int count = (int)myCommand.ExecuteScalar();
			myConnection.Close();

			return count == 0;
		}

		/// <summary>
		/// 동 이름으로 시작하는 주소들: 0 우편번호("nnn-nnn"), 1 주소. 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetZipAddress(string dongName)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("JoiningGetZipAddress", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@Dong", SqlDbType.NVarChar, 50)).Value = dongName;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}

		/// <summary>
		/// 회원을 더하고 그의 폴더(userDirRootPath/userDirectory/userId)와 메일 첨부 폴더(mail_file)를 만든다.
		/// -1 이미 있는 ID, -2 이미 있는 주민번호, -3 처리 중 오류, 0 가입됨.
		/// </summary>
		public int AddUser(string userId, string name, string email, string password, string joomin, DateTime birthday,
			string zipNumber, string phone, string address1, string address2, string userDirectory, string userDirRootPath)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("JoiningAddUser", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			AddUserInfoParameters(myCommand, name, email, password, joomin, birthday, zipNumber, phone, address1, address2);
			myCommand.Parameters.Add(new SqlParameter("@UserDirectory", SqlDbType.VarChar, 50)).Value = userDirectory;

			// Starting at -3 means a failure before the return value is read still reports a
			// processing error.
			int returnValue = -3;
			try
			{
				myConnection.Open();
				myCommand.ExecuteNonQuery();
				returnValue = (int)myCommand.Parameters["RETURN_VALUE"].Value;
				// Folders are made only for a 0 result. With root R, directory D and ID U, the
				// path is R\D\U\mail_file, and CreateDirectory makes every missing level. If that
				// throws, the catch turns the result into -3 even though the procedure returned 0.
				if (returnValue == 0)
					Directory.CreateDirectory(Path.Combine(Path.Combine(Path.Combine(userDirRootPath, userDirectory), userId), "mail_file"));
			}
			catch (Exception)
			{
				returnValue = -3;
			}
			finally
			{
				// The connection is closed on success and on error alike.
				myConnection.Close();
			}

			return returnValue;
		}

		/// <summary>
		/// 회원 정보를 바꾼다. joominChanged이면 새 주민번호를 다른 회원이 쓰는지 검사한다.
		/// -2 이미 있는 주민번호, -3 처리 중 오류, 0 바뀜.
		/// </summary>
		public int ModifyUserInfo(string userId, string name, string email, string password, string joomin, DateTime birthday,
			string zipNumber, string phone, string address1, string address2, bool joominChanged)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("JoiningModifyUserInfo", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			AddUserInfoParameters(myCommand, name, email, password, joomin, birthday, zipNumber, phone, address1, address2);
			myCommand.Parameters.Add(new SqlParameter("@JoominChanged", SqlDbType.Bit)).Value = joominChanged;

			int returnValue = -3;
			try
			{
				myConnection.Open();
				myCommand.ExecuteNonQuery();
				// Any exception, including a failed Open, reaches the catch and leaves -3 as the
				// result.
				returnValue = (int)myCommand.Parameters["RETURN_VALUE"].Value;
			}
			catch (Exception)
			{
				returnValue = -3;
			}
			finally
			{
				myConnection.Close();
			}

			return returnValue;
		}

		/// <summary>
		/// Adds the nine fields that both procedures take, with the same names, types and sizes, so
		/// the two commands stay in step. Stored procedure parameters bind by name, so the order
		/// they are added in does not matter.
		/// </summary>
		private void AddUserInfoParameters(SqlCommand myCommand, string name, string email, string password, string joomin,
			DateTime birthday, string zipNumber, string phone, string address1, string address2)
		{
			myCommand.Parameters.Add(new SqlParameter("@Name", SqlDbType.NVarChar, 20)).Value = name;
			myCommand.Parameters.Add(new SqlParameter("@Email", SqlDbType.VarChar, 100)).Value = email;
			myCommand.Parameters.Add(new SqlParameter("@Password", SqlDbType.VarChar, 20)).Value = password;
			myCommand.Parameters.Add(new SqlParameter("@Joomin", SqlDbType.Char, 14)).Value = joomin;
			myCommand.Parameters.Add(new SqlParameter("@Birthday", SqlDbType.DateTime)).Value = birthday;
			// Char(7) fits a zip code in the "nnn-nnn" form that GetZipAddress returns: three
			// digits, a dash and three digits.
			myCommand.Parameters.Add(new SqlParameter("@ZipNumber", SqlDbType.Char, 7)).Value = zipNumber;
			myCommand.Parameters.Add(new SqlParameter("@Phone", SqlDbType.VarChar, 20)).Value = phone;
			myCommand.Parameters.Add(new SqlParameter("@Address1", SqlDbType.NVarChar, 100)).Value = address1;
			myCommand.Parameters.Add(new SqlParameter("@Address2", SqlDbType.NVarChar, 100)).Value = address2;
		}
	}
}
