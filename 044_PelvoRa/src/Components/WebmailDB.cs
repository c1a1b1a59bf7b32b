/*
 * Provides the data access for webmail messages, reception checks and a per-user address book,
 * with each method opening its own connection from the connectionString app setting and running
 * one stored procedure, or one inline query for the address book list. Results come back as
 * DataSets, open SqlDataReaders, scalar counts or procedure return values. AddReceptionCheck,
 * DeleteMail, MoveMailBox and AddMail turn any exception into a -1 result, DeleteReception drops
 * exceptions silently, and the other methods let errors reach the caller. AddMail and DeleteMail
 * also work on the file system, copying attachments into a destination directory under generated
 * names or deleting the saved files listed for a mail. The class keeps no state between calls, so
 * its methods can be called in any order.
 */
namespace PelvoRa.Components 
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Text.RegularExpressions;

	/// <summary>
	/// Has no fields, so one instance can serve any number of calls.
	/// </summary>
	public class WebmailDB {
		public WebmailDB()
		{

		}

		/// <summary>
		/// Runs WebmailAddReceptionCheck with the user, subject and recipient list and returns the
		/// procedure's return value; if executing it or reading that value throws, the exception is
		/// dropped and the initial -1 is returned.
		/// </summary>
		public int AddReceptionCheck(
			string userId,
			string subject,
			string to)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailAddReceptionCheck", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			
			// The return value parameter is registered before execution so ADO.NET fills it once
			// ExecuteNonQuery completes; it is read back by the name RETURN_VALUE.
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@Subject", SqlDbType.VarChar, 200)).Value = subject;
			myCommand.Parameters.Add(new SqlParameter("@To", SqlDbType.VarChar, 2000)).Value = to;

			// Open sits outside the try, so a failure to connect reaches the caller as an
			// exception instead of a -1 result.
			myConnection.Open();

			int ReturnValue = -1;

			try 
			{
				myCommand.ExecuteNonQuery();
				ReturnValue = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
			} 
			catch (Exception) 
			{
			}
			finally
			{	
				myConnection.Close();
			}

			return ReturnValue;
		}

		/// <summary>
		/// Inserts an address book entry and returns the procedure's return value, which the code
		/// treats as the new entry's id; unlike AddReceptionCheck, database errors are not caught
		/// here.
		/// </summary>
		public int AddAddressBook(
			string userId,
			string name,
			string email,
			string friendUserId,
			string phone)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("AddAddressBook", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@Name", SqlDbType.NVarChar, 20)).Value = name;
			myCommand.Parameters.Add(new SqlParameter("@Email", SqlDbType.VarChar, 100)).Value = email;
			myCommand.Parameters.Add(new SqlParameter("@FriendUserID", SqlDbType.Char, 12)).Value = friendUserId;
			myCommand.Parameters.Add(new SqlParameter("@Phone", SqlDbType.VarChar, 20)).Value = phone;

			myConnection.Open();
			myCommand.ExecuteNonQuery(); 
			int newID = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
			myConnection.Close();

			return newID;
		}

		/// <summary>
		/// Removes the entry with the given id and returns nothing, so the caller gets no signal of
		/// whether a row matched.
		/// </summary>
		public void DeleteAddressBook(int id)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("DeleteAddressBook", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;

			myConnection.Open();
			myCommand.ExecuteNonQuery(); 
			myConnection.Close();
		}

		/// <summary>
		/// Selects every AddressBook column for one user into a DataSet table named AddressBook,
		/// with the user id sent as a parameter and an optional ORDER BY appended as text.
		/// </summary>
		public DataSet GetUserAddressBook(string userId, string sortMethod) 
		{
  			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			string sql = "select * from AddressBook where UserID=@UserID";
			// sortMethod is appended only when it is non-null and made entirely of letters,
			// digits, underscores, square brackets, dots, commas and spaces: "Name desc, Email"
			// passes and yields "order by Name desc, Email", while "Name;x" fails on the semicolon
			// and an empty string fails because the pattern needs at least one character, leaving
			// the list unsorted.
			if (sortMethod != null && Regex.IsMatch(sortMethod, @"^[A-Za-z0-9_\[\]\., ]+$"))
				sql += " order by " + sortMethod;

			SqlDataAdapter myCommand = new SqlDataAdapter(sql, myConnection);
			myCommand.SelectCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;

			DataSet ds = new DataSet();
			// Fill opens and closes the connection itself when it starts out closed, which is why
			// no Open or Close call appears here.
			myCommand.Fill(ds, "AddressBook");

			return ds;
		}


		/// <summary>
		/// Hands back an open reader over one entry; CloseConnection ties the connection to the
		/// reader, so the caller must close or dispose the reader to release it.
		/// </summary>
		public SqlDataReader GetOneAddressBook(int id)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("GetOneAddressBook", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;
			myConnection.Open();
			SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return result;
		}

		/// <summary>
		/// Overwrites name, email, phone and friend user id of one entry; the parameter order
		/// differs from AddAddressBook, with phone before friendUserId here, so callers must follow
		/// this signature.
		/// </summary>
		public void UpdateOneAddressBook(int id, string name, string email, string phone, string friendUserId)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("UpdateOneAddressBook", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;
			myCommand.Parameters.Add(new SqlParameter("@Name", SqlDbType.NVarChar, 20)).Value = name;
			myCommand.Parameters.Add(new SqlParameter("@Email", SqlDbType.VarChar, 100)).Value = email;
			myCommand.Parameters.Add(new SqlParameter("@Phone", SqlDbType.VarChar, 20)).Value = phone;
			myCommand.Parameters.Add(new SqlParameter("@FriendUserID", SqlDbType.VarChar, 12)).Value = friendUserId;

			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// Runs WebmailSetReception for one id and returns nothing; any database error propagates.
		/// </summary>
		public void SetReception(int id)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailSetReception", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// Loads a user's reception check rows into a table named ReceptionCheckList; as in
		/// GetUserAddressBook, Fill manages the connection.
		/// </summary>
		public DataSet GetReceptionCheckList(string userId)
		{
  			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);

			SqlDataAdapter myCommand = new SqlDataAdapter("WebmailGetReceptionCheckList", myConnection);
			myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
			myCommand.SelectCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;

			DataSet ds = new DataSet();
			myCommand.Fill(ds, "ReceptionCheckList");

			return ds;
		}

		/// <summary>
		/// Runs WebmailDeleteReception for one id; an exception during execution is swallowed, so
		/// the call returns normally whether or not the delete ran.
		/// </summary>
		public void DeleteReception(int id)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailDeleteReception", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;

			myConnection.Open();
			
			try 
			{ 
				myCommand.ExecuteNonQuery(); 
			} 
			catch (Exception) 
			{
			}
			finally
			{	
				myConnection.Close();
			}
		}

		/// <summary>
		/// Lists a user's mail for one mailbox type; the rows land in a table named AvatarItems,
		/// and callers look the table up by that name.
		/// </summary>
		public DataSet GetUserMailList(
			string userId,
			byte mailBoxType) 
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);

			SqlDataAdapter myCommand = new SqlDataAdapter("WebmailGetUserMailList", myConnection);
			myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
			myCommand.SelectCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.SelectCommand.Parameters.Add(new SqlParameter("@MailBoxType", SqlDbType.TinyInt)).Value = mailBoxType;

			DataSet ds = new DataSet();
			myCommand.Fill(ds, "AvatarItems");

			return ds;
		}

		/// <summary>
		/// Returns the first column of the first row the procedure produces; the (int) cast is an
		/// unboxing, so the procedure must return a non-null SQL int for the call to succeed.
		/// </summary>
		public int GetUserNetYetReadMailCount(
			string userId,
			byte mailBoxType)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailGetUserNetYetReadMailCount", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@MailBoxType", SqlDbType.TinyInt)).Value = mailBoxType;
			myConnection.Open();
			int ReturnValue = (int) myCommand.ExecuteScalar();
			myConnection.Close();
			
			return ReturnValue;
		}

		/// <summary>
		/// Same scalar pattern as the unread count, counting all messages of one mailbox type for
		/// the user.
		/// </summary>
		public int GetUserMailCount(
			string userId,
			byte mailBoxType)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailGetUserMailCount", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@MailBoxType", SqlDbType.TinyInt)).Value = mailBoxType;
			myConnection.Open();
			int ReturnValue = (int) myCommand.ExecuteScalar();
			myConnection.Close();
			
			return ReturnValue;
		}

		/// <summary>
		/// Same scalar pattern across all of the user's mail with no mailbox filter, so the result
		/// is bounded by int.MaxValue.
		/// </summary>
		public int GetUserMailTotalSize(
			string userId)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailUserMailTotalSize", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			
			myConnection.Open();
			int ReturnValue = (int) myCommand.ExecuteScalar();
			myConnection.Close();
			
			return ReturnValue;
		}

		/// <summary>
		/// Hands back an open reader over one mail; as with GetOneAddressBook, the caller closes
		/// the reader to free the connection.
		/// </summary>
		public SqlDataReader GetMailContent(int id)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailGetMailContent", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.VarChar, 12)).Value = id;
			myConnection.Open();
			SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return result;
		}

		/// <summary>
		/// Runs WebmailUserMailViewed for one mail id and returns nothing.
		/// </summary>
		public void UserMailViewed(int id)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
		  	SqlCommand myCommand = new SqlCommand("WebmailUserMailViewed", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.VarChar, 12)).Value = id;
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// Deletes a mail, then reads the attachment rows for that id through a second command on
		/// the same connection and deletes each saved file from dir; returns the delete procedure's
		/// return value, or -1 if any step throws.
		/// </summary>
		public int DeleteMail(int id, string dir)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailDeleteMail", myConnection);
			SqlCommand myCommand2 = new SqlCommand("WebmailGetMailAttachedInfo", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;

			myCommand2.CommandType = CommandType.StoredProcedure;
			myCommand2.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;

			// Overwritten by the procedure's return value on success or by -1 on failure.
			int ReturnValue = 1;

			myConnection.Open();

			try 
			{
				myCommand.ExecuteNonQuery();

				SqlDataReader sdr = myCommand2.ExecuteReader();
				while (sdr.Read())
				{
					// dir is joined by plain concatenation, so it must end with a path separator,
					// e.g. "d:\att\" plus "mailAtt42_a.txt" gives "d:\att\mailAtt42_a.txt".
					string fileName = dir + sdr["SavedFileName"].ToString();
					// Files already missing from disk are skipped, so a row without a file does
					// not raise.
					if (System.IO.File.Exists(fileName))
						System.IO.File.Delete(fileName);
				}

				ReturnValue = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
			} 
			catch (Exception) 
			{
				ReturnValue = -1;
			}
			finally
			{	
				myConnection.Close();
			}

			return ReturnValue;
		}

		/// <summary>
		/// Moves one mail to the given mailbox type; returns 1 when the procedure runs without
		/// throwing and -1 otherwise, since no return value parameter is read.
		/// </summary>
		public int MoveMailBox(int id, byte mailBoxType)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailMailBoxMove", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = id;
			myCommand.Parameters.Add(new SqlParameter("@MailBoxType", SqlDbType.TinyInt)).Value = mailBoxType;

			int ReturnValue = 1;

			myConnection.Open();

			try 
			{
				myCommand.ExecuteNonQuery();
			} 
			catch (Exception) 
			{
				ReturnValue = -1;
			}
			finally
			{	
				myConnection.Close();
			}

			return ReturnValue;
		}

		/// <summary>
		/// Inserts a message and then one attachment row plus one file copy per attachment, all
		/// database work inside one transaction; the message's return value becomes the id that
		/// names and links each attachment. Returns 1 on success, not the new id, and -1 after a
		/// rollback if anything throws.
		/// </summary>
		public int AddMail(
			string userId,
			string subject,
			string textBody,
			string htmlBody,
			string to,
			string from,
			string cc,
			string bcc,
			int mailSize,
			string sentOn,
			byte mailBoxType,
			string attachedFiles,
			string sourceDir,
			string destDir)
		{
			SqlConnection myConnection = new SqlConnection(System.Configuration.ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("WebmailInsertMessage", myConnection);
			SqlCommand myCommand2 = new SqlCommand("WebmailAddAttachFile", myConnection);
	
			myCommand.CommandType = CommandType.StoredProcedure;	
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;			
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
			myCommand.Parameters.Add(new SqlParameter("@Subject", SqlDbType.VarChar, 200)).Value = subject;
			myCommand.Parameters.Add(new SqlParameter("@TextBody", SqlDbType.Text)).Value = textBody;
			myCommand.Parameters.Add(new SqlParameter("@HtmlBody", SqlDbType.Text)).Value = htmlBody;
			myCommand.Parameters.Add(new SqlParameter("@From", SqlDbType.VarChar, 100)).Value = from;
			myCommand.Parameters.Add(new SqlParameter("@To", SqlDbType.VarChar, 2000)).Value = to;
			myCommand.Parameters.Add(new SqlParameter("@Cc", SqlDbType.VarChar, 2000)).Value = cc;
			myCommand.Parameters.Add(new SqlParameter("@Bcc", SqlDbType.VarChar, 2000)).Value = bcc;
			// Set whenever attachedFiles is non-empty, even if every entry is later skipped as
			// malformed.
			myCommand.Parameters.Add(new SqlParameter("@FileAttach", SqlDbType.Bit)).Value = (attachedFiles != string.Empty);
			myCommand.Parameters.Add(new SqlParameter("@MailSize", SqlDbType.Int)).Value = mailSize;
			myCommand.Parameters.Add(new SqlParameter("@SentOn", SqlDbType.VarChar, 50)).Value = sentOn;
			myCommand.Parameters.Add(new SqlParameter("@MailBoxType", SqlDbType.TinyInt)).Value = mailBoxType;

			int ReturnValue = 1;

			myConnection.Open();

			// Both commands share one local transaction; SqlClient refuses to execute a command on
			// a connection with a pending transaction unless the command is enlisted, so both are
			// assigned before either runs.
			SqlTransaction myTransaction = myConnection.BeginTransaction();
			myCommand.Transaction = myTransaction;
			myCommand2.Transaction = myTransaction;
			
			try 
			{
				myCommand.ExecuteNonQuery();
				
				int newID = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);

				// attachedFiles is a semicolon-separated list of name,size pairs:
				// "a.txt,120;b.pdf,4096" yields two entries, and a trailing semicolon leaves an
				// empty entry that the length check skips; a null value throws here and the call
				// returns -1.
				string[] attchedFilesArr = attachedFiles.Split(';');

				foreach ( string str in attchedFilesArr )
				{
					string[] arrInfo = str.Split(',');
					if (arrInfo.Length < 2)
						continue;

					// Skips an empty name, any name carrying a directory part (it then differs
					// from its own Path.GetFileName, e.g. "sub\a.txt" reduces to "a.txt"), and "."
					// or "..".
					if (arrInfo[0].Length == 0 || arrInfo[0] != System.IO.Path.GetFileName(arrInfo[0]) || arrInfo[0] == "." || arrInfo[0] == "..")
						continue;

					// The new mail id prefixes the stored name: id 42 and "a.txt" give
					// "mailAtt42_a.txt".
					string savedFileName = "mailAtt" + newID.ToString() + "_" + arrInfo[0].ToString();
					// When that name is taken, a counter starting at 0 is appended after the
					// extension, trying "mailAtt42_a.txt0", then "mailAtt42_a.txt1", until a free
					// name is found.
					if (System.IO.File.Exists(destDir + savedFileName))
					{
						int i = 0;
						while (System.IO.File.Exists(destDir + savedFileName + i.ToString()))
							i++;
						savedFileName = savedFileName + i.ToString();
					}

					// The same command object is reused for every attachment, so its parameters
					// are cleared on each pass.
					myCommand2.Parameters.Clear();
					myCommand2.CommandType = CommandType.StoredProcedure;
					
					myCommand2.Parameters.Add(new SqlParameter("@MailID", SqlDbType.Int)).Value = newID;
					myCommand2.Parameters.Add(new SqlParameter("@FileName", SqlDbType.VarChar)).Value = arrInfo[0];
					myCommand2.Parameters.Add(new SqlParameter("@SavedFileName", SqlDbType.VarChar)).Value = savedFileName;
					// The size text is passed as it is and converted to int only when the command
					// executes, so a non-numeric size throws there and rolls back the whole mail.
					myCommand2.Parameters.Add(new SqlParameter("@Size", SqlDbType.Int)).Value = arrInfo[1];
						
					myCommand2.ExecuteNonQuery();	//update AttachFiles table	

					// Runs after the row insert and throws if the source is missing or the target
					// already exists, either of which sends control to the rollback.
					System.IO.File.Copy(sourceDir + arrInfo[0], destDir + savedFileName);
				}

				// Reached only after every entry has been handled without an exception.
				myTransaction.Commit();
			} 
			catch (Exception) 
			{
				ReturnValue = -1;
				
				myTransaction.Rollback();
			}
			finally
			{	
				myConnection.Close();
			}

			return ReturnValue;
		}
	}
}
