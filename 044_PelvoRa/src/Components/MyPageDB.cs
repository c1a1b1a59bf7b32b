/*
 * Wraps the My Page procedures for a member's day notes and the short messages members send each
 * other. Each method opens its own connection from the connectionString setting, and no state is
 * kept between calls. Returned readers close the connection when the caller closes them, and the
 * adapter manages it during Fill. The other methods close it after running. Day-based methods send
 * only the date part of the given DateTime, while the month list passes the value unchanged.
 */
namespace PelvoRa.Components
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;

	/// <summary>
	/// 마이페이지: 날짜별 일정(DailyPlans)과 사용자끼리 주고받는 짧은 메세지(UserMessages).
	/// </summary>
	public class MyPageDB
	{
		/// <summary>
		/// month가 속한 달의 일정 (rtUserID, rtDate, rtNote), 날짜 순. 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader ReadMonthList(string userId, DateTime month)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageReadMonthList", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			// Unlike the day methods, the full DateTime is sent here, time included.
			myCommand.Parameters.Add(new SqlParameter("@Month", SqlDbType.DateTime)).Value = month;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}

		/// <summary>
		/// 그 날의 일정 (rtNote), 없으면 빈 리더. 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetDateContent(string userId, DateTime date)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageGetDateContent", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			// .Date sets the time to midnight, so 14:30 on a given day is sent as 00:00 of that
			// same day.
			myCommand.Parameters.Add(new SqlParameter("@Date", SqlDbType.DateTime)).Value = date.Date;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}

		/// <summary>
		/// 새 메세지 수: 오늘 받은 메세지의 수.
		/// </summary>
		public int GetDateContent(string userId)
		{
			// This overload takes only the user ID, runs a different procedure and returns a count
			// rather than a reader.
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageGetNewMessageCount", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;

			myConnection.Open();
			// The procedure has to return an int in the first column, or the cast throws. The
			// connection is closed before the count is returned.
			int count = (int)myCommand.ExecuteScalar();
			myConnection.Close();

			return count;
		}

		/// <summary>
		/// 그 날의 일정을 저장한다 (있으면 고친다).
		/// </summary>
		public void EnterContent(string userId, DateTime date, string note)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageEnterContent", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			// Only the date part is sent, so two calls at different times on one day pass the same
			// @Date value.
			myCommand.Parameters.Add(new SqlParameter("@Date", SqlDbType.DateTime)).Value = date.Date;
			myCommand.Parameters.Add(new SqlParameter("@Note", SqlDbType.NText)).Value = note;

			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// 그 날의 일정을 지운다. 지운 행의 수를 돌려준다.
		/// </summary>
		public int DeleteDate(string userId, DateTime date)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageDeleteDate", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@Date", SqlDbType.DateTime)).Value = date.Date;

			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();

			// The return value is read after the connection closes, since return values are filled
			// in when execution ends.
			return (int)myCommand.Parameters["RETURN_VALUE"].Value;
		}

		/// <summary>
		/// 받은 메세지들 (ID, SendUserID, RecivedDate, Message, 보낸 사람의 Name, Email), 최근 것부터.
		/// </summary>
		public DataSet GetUserMessageList(string userId)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlDataAdapter myCommand = new SqlDataAdapter("MyPageGetUserMessageList", myConnection);
			myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;

			myCommand.SelectCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;

			DataSet ds = new DataSet();
			// The adapter opens and closes the connection during Fill, and the rows go into a
			// table named UserMessages.
			myCommand.Fill(ds, "UserMessages");

			return ds;
		}

		/// <summary>
		/// 메세지를 보낸다. 받을 ID가 없으면 -1.
		/// </summary>
		public int SendUserMessage(string toUserId, string fromUserId, string message)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageSendUserMessage", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			// The recipient and the sender are both sent as VarChar(12), the same size used for
			// user IDs in the other methods.
			myCommand.Parameters.Add(new SqlParameter("@ReciveUserID", SqlDbType.VarChar, 12)).Value = toUserId;
			myCommand.Parameters.Add(new SqlParameter("@SendUserID", SqlDbType.VarChar, 12)).Value = fromUserId;
			myCommand.Parameters.Add(new SqlParameter("@Message", SqlDbType.NText)).Value = message;

			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();

			return (int)myCommand.Parameters["RETURN_VALUE"].Value;
		}

		/// <summary>
		/// 메세지 하나를 지운다.
		/// </summary>
		public void DeleteMessage(int id)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("MyPageDeleteMessage", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;

			// The connection is open only for this single delete and is closed right after. No
			// result is reported back.
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}
	}
}
