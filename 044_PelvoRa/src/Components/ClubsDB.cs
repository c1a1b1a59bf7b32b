/*
 * Wraps SQL Server access for clubs, their members, boards and classes; each public method opens
 * its own connection from the connectionString app setting and runs one stored procedure or ad hoc
 * query. Query methods return either an open SqlDataReader bound to its connection, which the
 * caller must close to release that connection, or a DataSet that SqlDataAdapter fills and that
 * stays usable with no connection. Update methods turn the outcome into an integer code.
 * CreateNewClub and RemoveClub run several commands in one transaction, create or delete a
 * per-club folder under /Clubs/ClubsDir on the web server, and derive five board table names from
 * a prefix stored with the club. The class has no fields, so calls share no state and may come in
 * any order.
 */
namespace PelvoRa.Components
{
    using System;
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web;
    using System.IO;

    /// <summary>
    /// Holds no fields and its constructor does nothing, so an instance can be created per use or
    /// shared between callers without any setup.
    /// </summary>
    public class ClubsDB
    {
        /// <summary>
        /// Club class builder
        /// </summary>
        public ClubsDB()
        {

        }

        /// <summary>
        /// Increases the visit count of the user in the club.
        /// </summary>
        public void UserVisitedCountIncrease(int clubid,string userId)
        {
            // Each call builds a new SqlConnection from the same app setting; SqlClient pooling
            // reuses physical connections that share a connection string, so opening per call does
            // not open a new server connection every time.
            SqlConnection   myConnection     = new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      myCommand        = new SqlCommand ("Club_UserVisitedCountIncrease", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            // A SqlParameter with a size sends at most that many characters for variable-length
            // types, so a userId longer than 12 characters reaches the procedure cut to its first
            // 12.
            myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            myCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubid ;
            // Nothing here is caught: an exception from Open or ExecuteNonQuery reaches the
            // caller, and the connection is closed only when the command finishes normally.
            myConnection.Open();
            myCommand.ExecuteNonQuery();
            myConnection.Close();
        }

        /// <summary>
        /// Returns the clubs of the specified user.
        /// </summary>
        public SqlDataReader GetUserClubs(string userId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand		myCommand			= new SqlCommand("Club_GetUserClubs", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            myConnection.Open();
            // CloseConnection ties the connection to the reader, so closing the returned reader
            // also closes the connection; until the caller closes it, the connection stays open
            // and out of the pool.
            SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Returns the board of the club at the specified sort order.
        /// </summary>
        public SqlDataReader GetBoardBySortOrder(int clubId, int sortOrder)
        {
            SqlConnection   connection	    = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand	    command		    = new SqlCommand("Club_GetBoardBySortOrder", connection);
            command.CommandType = CommandType.StoredProcedure;
            // Both values are typed Int parameters, so the procedure gets them as numbers and
            // neither is ever turned into SQL text.
            command.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            command.Parameters.Add(new SqlParameter("@SortOrder", SqlDbType.Int)).Value = sortOrder;
            
            connection.Open();
            
            // The connection stays open after return; the caller must close the reader, which
            // closes the connection through CloseConnection.
            SqlDataReader result = command.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Returns the newest rows of the specified board table.
        /// </summary>
        public SqlDataReader GetBoardListUsingTop(string tableName, int top)
        {
            // Appending an empty string turns a null tableName into an empty name, and doubling
            // every ] keeps the name inside its bracket quoting; for example top 10 and table a]b
            // give select top 10 * from [a]]b] order by linkid desc, so the highest linkid values
            // come first.
            string query = "select top " + top + " * from [" + (tableName + "").Replace("]", "]]") + "] order by linkid desc" ;
            SqlConnection   myConnection    = new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            // The text is run as a plain query, since CommandType keeps its default of Text.
            SqlCommand      myCommand       = new SqlCommand(query, myConnection);
            myConnection.Open();
            // Uses CloseConnection like the stored-procedure readers, so the caller releases the
            // connection by closing this reader.
            SqlDataReader   SqlDataReader   = myCommand.ExecuteReader  (CommandBehavior.CloseConnection);
            return SqlDataReader ;
        }

        /// <summary>
        /// Withdraws the user from the club; returns the database result, or -1 on failure.
        /// </summary>
        public int WithdrawalFromClub(int clubId, string userId)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand MyCommand        = new SqlCommand("Club_WithdrawalFromClub", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            // The ReturnValue parameter receives the integer from the procedure's RETURN
            // statement; the name RETURN_VALUE is only a local key used to read it back below.
            MyCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
            MyCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            MyCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            MyConnection.Open();
            try
            {
                MyCommand.ExecuteNonQuery();
                // Output and return parameters are filled only once the command has finished, so
                // the value is read after ExecuteNonQuery and not before.
                int returnArgument = Convert.ToInt32(MyCommand.Parameters["RETURN_VALUE"].Value);
                return returnArgument;
            }
            catch
            {
                // Any exception from the procedure or the conversion gives -1; Open sits outside
                // the try, so a failed connection throws to the caller instead.
                return -1;
            }
            finally
            {
                // Runs on both the return and the catch path, so the connection is closed
                // whichever value goes back.
                MyConnection.Close();
            }
        }

        /// <summary>
        /// Returns the boards of the club.
        /// </summary>
        public SqlDataReader GetBoardList(int clubId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand		myCommand			= new SqlCommand("Club_GetBoardList", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            myConnection.Open();
            // The caller must close the reader to close the connection.
            SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Approves the membership of the user; returns 1 on success, -1 on failure.
        /// </summary>
        public int UserAgreement(int clubId, string userId)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_UserAgreement", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            MyCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            MyCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            MyConnection.Open();
            // Success is assumed at the start and only an exception changes it to -1; the affected
            // row count is not checked, so a call that matches no membership row still returns 1.
            int returnArgument = 1;
            try
            {
                MyCommand.ExecuteNonQuery();
            }
            catch
            {
                returnArgument = -1;
            }
            finally
            {
                MyConnection.Close();
            }
            return returnArgument;
        }

        /// <summary>
        /// Updates the club; returns 1 on success, -1 on failure.
        /// </summary>
        public int UpdateClub(int clubId, string subject, int classId, byte publicType, string sysopId, string viceSysopIDs,
                             string introHtml, string mainHtml, byte skinType)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_UpdateClub", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            MyCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = clubId;
            // Subject and ViceSysopIDs are capped at 50 characters and IntroHtml at 500, while
            // MainHtml goes as NText with no size given.
            MyCommand.Parameters.Add(new SqlParameter("@Subject", SqlDbType.NVarChar, 50)).Value = subject;
            MyCommand.Parameters.Add(new SqlParameter("@ClassID", SqlDbType.Int)).Value = classId;
            MyCommand.Parameters.Add(new SqlParameter("@PublicType", SqlDbType.TinyInt)).Value = publicType;
            MyCommand.Parameters.Add(new SqlParameter("@SysopID", SqlDbType.VarChar, 12)).Value = sysopId;
            MyCommand.Parameters.Add(new SqlParameter("@ViceSysopIDs", SqlDbType.NVarChar, 50)).Value = viceSysopIDs;
            MyCommand.Parameters.Add(new SqlParameter("@IntroHtml", SqlDbType.NVarChar, 500)).Value = introHtml;
            MyCommand.Parameters.Add(new SqlParameter("@MainHtml", SqlDbType.NText)).Value = mainHtml;
            MyCommand.Parameters.Add(new SqlParameter("@SkinType", SqlDbType.TinyInt)).Value = skinType;
            // Starts at -1 and becomes 1 only after ExecuteNonQuery returns, so an exception from
            // the procedure leaves -1; Open is outside the try, so a connection failure throws to
            // the caller.
            int returnArgument = -1;
            MyConnection.Open();
            try
            {
                MyCommand.ExecuteNonQuery();
                returnArgument = 1;
            }
            catch (Exception e)
            {
                string s = e.Message;
                
            }
            finally
            {
                // Closes the connection on both the success and the exception path before the code
                // is returned.
                MyConnection.Close();
            }
            
            
            return returnArgument;
        }
        
        /// <summary>
        /// Returns the membership state code of the user in the club.
        /// </summary>
        public int CheckClubUser(int clubId, string userId)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_CheckClubUser", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            // The membership code comes from the procedure's RETURN value, not from a result set,
            // which is why ExecuteNonQuery is enough.
            MyCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
            MyCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            MyCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            MyConnection.Open();
            // No try block surrounds these calls: an exception from the procedure or the
            // conversion reaches the caller, and only a normal run reaches Close.
            MyCommand.ExecuteNonQuery();
            int returnArgument = Convert.ToInt32(MyCommand.Parameters["RETURN_VALUE"].Value);
            MyConnection.Close();
            return returnArgument;
        }
        
        /// <summary>
        /// Returns the club.
        /// </summary>
        public SqlDataReader GetClub(int clubId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand		myCommand			= new SqlCommand("Club_GetClub", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            
            // RemoveClub calls the same procedure and reads the FrontTableName column from its
            // first row.
            myCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            myConnection.Open();
            // The caller must close the reader to close the connection.
            SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Joins the user to the club; returns the database result, or -1 on failure.
        /// </summary>
        public int JoinClubUser(int clubId, string userId,
                                string selfIntroduction, string openInformations, byte publicType)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_JoinClubUser", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            MyCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
            MyCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            MyCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            // SelfIntroduction and OpenInformations are capped at 300 and 200 characters;
            // UpdateMemberInfo uses the same sizes.
            MyCommand.Parameters.Add(new SqlParameter("@SelfIntroduction", SqlDbType.VarChar, 300)).Value = selfIntroduction;
            MyCommand.Parameters.Add(new SqlParameter("@OpenInformations", SqlDbType.VarChar, 200)).Value = openInformations;
            // Agreement is false only when publicType is 2 and true for every other value, e.g. 0
            // or 1 give true, 2 gives false; CreateNewClub always passes true when it joins the
            // operator to the new club.
            MyCommand.Parameters.Add(new SqlParameter("@Agreement", SqlDbType.Bit)).Value = (!(publicType == 2));
            // Stays -1 if the procedure throws; otherwise it is whatever the procedure returns, so
            // -1 can also come from the procedure itself.
            int returnArgument = -1;
            MyConnection.Open();
            try
            {
                MyCommand.ExecuteNonQuery();
                returnArgument = Convert.ToInt32(MyCommand.Parameters["RETURN_VALUE"].Value);
            }
            catch (Exception e)
            {
                string s = e.Message;
                
            }
            finally
            {
                MyConnection.Close();
            }
            
            
            return returnArgument;
        }

        /// <summary>
        /// Returns the members of the club.
        /// </summary>
        public DataSet GetClubUserList(int clubId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            // SqlDataAdapter.Fill opens a closed connection itself and closes it when done, so
            // this method has no Open or Close and the DataSet outlives the connection.
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubUserList", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            myCommand.SelectCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            DataSet result = new DataSet();
            // The rows go into a table named ClubUserList, which is the name callers must use to
            // read them from the DataSet.
            myCommand.Fill(result,"ClubUserList");
            return result;
        }

        /// <summary>
        /// Returns the membership information of the user in the club.
        /// </summary>
        public SqlDataReader GetClubUserInfo(int clubId, string userId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand		myCommand			= new SqlCommand("Club_GetClubUserInfo", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            myConnection.Open();
            SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Returns the users waiting for approval in the club.
        /// </summary>
        public DataSet GetWaitingUsers(int clubId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetWaitingUsers", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            myCommand.SelectCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            DataSet result = new DataSet();
            // Uses the same table name, ClubUserList, as GetClubUserList, so code that reads one
            // list can read the other by the same name.
            myCommand.Fill(result,"ClubUserList");
            return result;
        }

        /// <summary>
        /// Returns the clubs matching the subject.
        /// </summary>
        public DataSet GetClubListWhereSubject(string subject)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubListWhereSubject", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            // Subject is sent as NVarChar(50), so a longer search term reaches the procedure cut
            // to 50 characters.
            myCommand.SelectCommand.Parameters.Add(new SqlParameter("@Subject", SqlDbType.NVarChar, 50)).Value = subject;
            DataSet result = new DataSet();
            // The search results also go into a table named ClubUserList, not ClubList as in
            // GetClubList.
            myCommand.Fill(result,"ClubUserList");
            return result;
        }

        /// <summary>
        /// Returns the clubs of the operator.
        /// </summary>
        public DataSet GetClubListWhereSysopId(string sysopId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubListWhereSysopId", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            myCommand.SelectCommand.Parameters.Add(new SqlParameter("@SysopID", SqlDbType.VarChar, 12)).Value = sysopId;
            DataSet result = new DataSet();
            // Results again use the table name ClubUserList.
            myCommand.Fill(result,"ClubUserList");
            return result;
        }

        /// <summary>
        /// Returns the clubs matching the introduction.
        /// </summary>
        public DataSet GetClubListWhereIntroHtml(string introHtml)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubListWhereIntroHtml", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            // IntroHtml is sent as NVarChar(50) here, although UpdateClub stores it with a size of
            // 500, so only the first 50 characters of a search term are passed.
            myCommand.SelectCommand.Parameters.Add(new SqlParameter("@IntroHtml", SqlDbType.NVarChar, 50)).Value = introHtml;
            DataSet result = new DataSet();
            // Results again use the table name ClubUserList.
            myCommand.Fill(result,"ClubUserList");
            return result;
        }

        /// <summary>
        /// Updates the member information; returns 1 on success, -1 on failure.
        /// </summary>
        public int UpdateMemberInfo(int clubId, string userId, string selfIntroduction, string openInformations)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_UpdateMemberInfo", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            MyCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            MyCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = userId;
            MyCommand.Parameters.Add(new SqlParameter("@SelfIntroduction", SqlDbType.VarChar, 300)).Value = selfIntroduction;
            MyCommand.Parameters.Add(new SqlParameter("@OpenInformations", SqlDbType.VarChar, 200)).Value = openInformations;
            MyConnection.Open();
            // Assigned on both the try and the catch path before it is read, so the method returns
            // only 1 or -1 unless Open throws before the try.
            int returnArgument;
            try
            {
                MyCommand.ExecuteNonQuery();
                returnArgument = 1;
            }
            catch(Exception e)
            {
                string s = e.Message;
                returnArgument = -1;
            }
            finally
            {
                MyConnection.Close();
            }
            return returnArgument;
        }

        /// <summary>
        /// Updates the board name and type; returns 1 on success, -1 on failure.
        /// </summary>
        public int UpdateBoardNameAndType(int boardId, string subject, byte type)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_UpdateBoardNameAndType", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            MyCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = boardId;
            MyCommand.Parameters.Add(new SqlParameter("@Subject", SqlDbType.NVarChar, 50)).Value = subject;
            // The byte is passed as a TinyInt, so it covers 0 to 255 with no conversion.
            MyCommand.Parameters.Add(new SqlParameter("@Type", SqlDbType.TinyInt)).Value = type;
            MyConnection.Open();
            int returnArgument;
            try
            {
                MyCommand.ExecuteNonQuery();
                returnArgument = 1;
            }
            catch(Exception e)
            {
                string s = e.Message;
                returnArgument = -1;
            }
            finally
            {
                MyConnection.Close();
            }
            return returnArgument;
        }

        /// <summary>
        /// Removes the club with its boards and files; returns 1 on success, -1 on failure.
        /// </summary>
        public int RemoveClub(int clubId)
        {
            SqlConnection MyConnection  = new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            // The first step reads the club row to get the prefix of its board tables before
            // anything is deleted.
            SqlCommand MyCommand        = new SqlCommand("Club_GetClub", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            MyCommand.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            MyConnection.Open();
            // No CloseConnection here, so closing the reader leaves the connection open for the
            // delete commands that follow.
            SqlDataReader dr = MyCommand.ExecuteReader();
            // The result of Read is not checked; if the club has no row, reading the column throws
            // before the transaction starts, and the exception reaches the caller.
            dr.Read();
            string frontTableName = dr["FrontTableName"].ToString();                //  Prefix of the club's board tables
            // The reader must be closed before other commands run on the same connection, since
            // SqlClient allows only one open reader per connection unless multiple active result
            // sets are enabled.
            dr.Close();
            SqlCommand MyCommand2 = new SqlCommand("Club_RemoveClubBoard", MyConnection);
            MyCommand2.CommandType = CommandType.StoredProcedure;
            // The loop below clears this parameter and adds a VarChar @TableName holding each
            // table name before every call.
            MyCommand2.Parameters.Add(new SqlParameter("@TableName", SqlDbType.Int)).Value = clubId;
            SqlCommand MyCommand3 = new SqlCommand("Club_DeleteClub", MyConnection);
            MyCommand3.CommandType = CommandType.StoredProcedure;
            MyCommand3.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = clubId;
            // The transaction starts only once the reader is closed; each command gets it
            // explicitly because SqlClient refuses to run a command on a connection with a pending
            // local transaction unless the command is enlisted in it.
            SqlTransaction objTrans = MyConnection.BeginTransaction();
            MyCommand2.Transaction = objTrans;
            MyCommand3.Transaction = objTrans;
            try
            {
                // The club row is deleted first and the five board tables after it, all in one
                // transaction, so any failure in the loop or the folder removal undoes the delete.
                MyCommand3.ExecuteNonQuery();
                for(int i = 0; i < 5; i++)
                {
                    // Builds a two-digit suffix from the last two characters of a zero and the
                    // board number: for i = 0 this is 01, for i = 4 it is 05, so prefix X gives
                    // tables X01 to X05, the same names CreateNewClub creates.
                    string index = "0" + (i + 1);
                    string tableName = frontTableName + index.Substring(index.Length - 2);
                    MyCommand2.Parameters.Clear();
                    MyCommand2.Parameters.Add(new SqlParameter("@TableName", SqlDbType.VarChar, 50)).Value = tableName;
                    MyCommand2.ExecuteNonQuery();
                }
                
                // MapPath needs the current ASP.NET request; outside one, HttpContext.Current is
                // null, the exception is caught below and the database work is rolled back.
                string strimagedir = HttpContext.Current.Server.MapPath("/Clubs/ClubsDir/clubId_" + clubId + "/");
                if(Directory.Exists(strimagedir))
                {
                    // Only the files directly in the folder are deleted, so that Directory.Delete,
                    // which is not recursive here, finds it empty; a subfolder makes it throw,
                    // which rolls the transaction back.
                    string[] objFiles = Directory.GetFiles(strimagedir);
                    foreach(string delfile in objFiles)
                        File.Delete(delfile);
                    Directory.Delete(strimagedir);
                }
                // The commit comes only after the folder is gone, so an error while deleting files
                // still rolls back the database changes.
                objTrans.Commit();
                return 1;
            }
            catch (Exception e)
            {
                // Undoes the club delete and any board tables already removed before returning -1.
                objTrans.Rollback();
                string s = e.Message;
                return -1;
            }
            finally
            {
                // Runs on every path once the connection is open, closing it after the commit or
                // the rollback.
                MyConnection.Close();
            }
        }

        /// <summary>
        /// Returns the clubs of the specified class.
        /// </summary>
        public DataSet GetClubList(int classId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubList", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            myCommand.SelectCommand.Parameters.Add(new SqlParameter("@ClassID", SqlDbType.Int)).Value = classId;
            DataSet result = new DataSet();
            // Rows go into a table named ClubList, the name callers must use to read them.
            myCommand.Fill(result,"ClubList");
            return result;
        }

        /// <summary>
        /// Returns the clubs ordered by member count.
        /// </summary>
        public DataSet GetClubListOrderByMemberCount()
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubListOrderByMemberCount", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            DataSet result = new DataSet();
            // Uses the ClubList table name, like GetClubList.
            myCommand.Fill(result,"ClubList");
            return result;
        }

        /// <summary>
        /// Returns the clubs ordered by creation date.
        /// </summary>
        public DataSet GetClubListOrderByCreatedDate()
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlDataAdapter	myCommand			= new SqlDataAdapter("Club_GetClubListOrderByCreatedDate", myConnection);
            myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
            DataSet result = new DataSet();
            // Uses the ClubList table name, like the other full club lists.
            myCommand.Fill(result,"ClubList");
            return result;
        }


        /// <summary>
        /// Returns the club classes.
        /// </summary>
        public SqlDataReader GetClubsClass()
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand		myCommand			= new SqlCommand("Club_GetClassList", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            myConnection.Open();
            // The caller must close the reader to close the connection.
            SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Returns the specified club class.
        /// </summary>
        public SqlDataReader GetClass(int classId)
        {
            SqlConnection	myConnection		= new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand		myCommand			= new SqlCommand("Club_GetClass", myConnection);
            myCommand.CommandType = CommandType.StoredProcedure;
            myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int)).Value = classId;
            myConnection.Open();
            // The caller must close the reader to close the connection.
            SqlDataReader result = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return result;
        }

        /// <summary>
        /// Returns the most recent club announcements.
        /// </summary>
        public SqlDataReader GetClubAnnouncementRecent(int topCount)
        {
            // The integer count is joined into the text, e.g. 5 gives select top 5 ... order by
            // [Order] desc; Order is in brackets because ORDER is a reserved word in T-SQL.
            string strSelect = "select top " + topCount + 
                                " ID, GroupID, Writer, Subject, RegDate from ClubMainAnnouncement01 order by [Order] desc";
            SqlConnection   myConnection    = new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      myCommand       = new SqlCommand(strSelect, myConnection);
            myConnection.Open();
            // As with the other readers, closing it closes the connection.
            SqlDataReader   SqlDataReader   = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
            return SqlDataReader ;
        }
        /// <summary>
        /// Creates a new club and returns its id, or -2 on failure.
        /// </summary>
        public int CreateNewClub(string subject, int classId, byte publicType, string sysopId, string IntroHtml)
        {
            SqlConnection   MyConnection= new SqlConnection((string) ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand      MyCommand   = new SqlCommand("Club_NewClubInfoAdd", MyConnection);
            MyCommand.CommandType       = CommandType.StoredProcedure;
            // The procedure's RETURN value is the new club's id, which every later step of this
            // method uses.
            MyCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
            MyCommand.Parameters.Add(new SqlParameter("@Subject", SqlDbType.NVarChar, 50)).Value = subject;
            MyCommand.Parameters.Add(new SqlParameter("@ClassID", SqlDbType.Int)).Value = classId;
            MyCommand.Parameters.Add(new SqlParameter("@PublicType", SqlDbType.TinyInt)).Value = publicType;
            MyCommand.Parameters.Add(new SqlParameter("@SysopID", SqlDbType.VarChar, 12)).Value = sysopId;
            MyCommand.Parameters.Add(new SqlParameter("@IntroHtml", SqlDbType.VarChar, 500)).Value = IntroHtml;

            // An output parameter returns the table-name prefix the procedure assigned to the
            // club, up to 30 characters.
            SqlParameter spoutPut = new SqlParameter("@FrontTableName", SqlDbType.VarChar, 30);
            spoutPut.Direction=ParameterDirection.Output;
            MyCommand.Parameters.Add(spoutPut);
            SqlCommand MyCommand2   = new SqlCommand("Club_BoardInfoAdd", MyConnection);
            MyCommand2.CommandType  = CommandType.StoredProcedure;		
            SqlCommand MyCommand3   = new SqlCommand("Club_CreateBoardTable", MyConnection);
            MyCommand3.CommandType  = CommandType.StoredProcedure;		
            SqlCommand MyCommand4   = new SqlCommand("Club_UserJoin", MyConnection);
            MyCommand4.CommandType  = CommandType.StoredProcedure;
            // Open must come before BeginTransaction, and all four commands are enlisted in the
            // one transaction so the club, its boards, its tables and its first member are kept or
            // discarded together.
            MyConnection.Open();
            SqlTransaction objTrans = MyConnection.BeginTransaction();
            MyCommand.Transaction   = objTrans;
            MyCommand2.Transaction  = objTrans;
            MyCommand3.Transaction  = objTrans;
            MyCommand4.Transaction  = objTrans;
            int returnArgument = -1;
            try
            {
                MyCommand.ExecuteNonQuery();
                // Output and return parameters are read only after the command has run; the id is
                // stored in returnArgument at once and reused for the boards and the membership
                // row.
                returnArgument = Convert.ToInt32(MyCommand.Parameters["RETURN_VALUE"].Value);
                string frontTableName = spoutPut.Value.ToString();
                // The five page names come from app settings and are the same for every board this
                // club gets.
                string pageNameList     = ConfigurationSettings.AppSettings["ClubPageNameList"];
                string pageNameWrite    = ConfigurationSettings.AppSettings["ClubPageNameWrite"];
                string pageNameEdit     = ConfigurationSettings.AppSettings["ClubPageNameEdit"];
                string pageNameReply    = ConfigurationSettings.AppSettings["ClubPageNameReply"];
                string pageNameContent  = ConfigurationSettings.AppSettings["ClubPageNameContent"];
                // Creates exactly five boards, each registered in the board list and then given
                // its own table.
                for(int i = 0; i < 5; i++)
                {
                    // Same naming as in RemoveClub: i = 0 gives suffix 01 and i = 4 gives 05, so
                    // prefix X yields tables X01 to X05.
                    string index = "0" + (i + 1);
                    string tableName = frontTableName + index.Substring(index.Length - 2);
                    MyCommand2.Parameters.Clear();
                    // The new club id is passed here although the parameter is declared
                    // VarChar(50).
                    MyCommand2.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.VarChar, 50)).Value = returnArgument;
                    // Each board's default subject is the same fixed text followed by its number,
                    // 1 to 5.
                    MyCommand2.Parameters.Add(new SqlParameter("@Subject", SqlDbType.NVarChar, 12)).Value = "게시판" + (i + 1);
                    MyCommand2.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;
                    // New boards start with empty html and images and with 0 for both display type
                    // and type.
                    MyCommand2.Parameters.Add(new SqlParameter("@Html", SqlDbType.NText)).Value = "";
                    MyCommand2.Parameters.Add(new SqlParameter("@DisplayType", SqlDbType.TinyInt)).Value = 0;
                    MyCommand2.Parameters.Add(new SqlParameter("@Image", SqlDbType.VarChar, 80)).Value = "";
                    MyCommand2.Parameters.Add(new SqlParameter("@ImageHeadName", SqlDbType.VarChar, 40)).Value = "";
                    MyCommand2.Parameters.Add(new SqlParameter("@CssClassHead", SqlDbType.VarChar, 20)).Value = "";
                    MyCommand2.Parameters.Add(new SqlParameter("@Type", SqlDbType.TinyInt)).Value = 0;
                    MyCommand2.Parameters.Add(new SqlParameter("@PageNameList", SqlDbType.NVarChar, 50)).Value = pageNameList;
                    MyCommand2.Parameters.Add(new SqlParameter("@PageNameWrite", SqlDbType.NVarChar, 50)).Value = pageNameWrite;
                    MyCommand2.Parameters.Add(new SqlParameter("@PageNameEdit", SqlDbType.NVarChar, 50)).Value = pageNameEdit;
                    MyCommand2.Parameters.Add(new SqlParameter("@PageNameReply", SqlDbType.NVarChar, 50)).Value = pageNameReply;
                    MyCommand2.Parameters.Add(new SqlParameter("@PageNameContent", SqlDbType.NVarChar, 50)).Value = pageNameContent;
                    // Sort order runs from 0 to 4, one value per board in creation order.
                    MyCommand2.Parameters.Add(new SqlParameter("@SortOrder", SqlDbType.Int)).Value = i;
                    MyCommand2.ExecuteNonQuery();
                    // The board row is added before its table is created, both inside the same
                    // transaction.
                    MyCommand3.Parameters.Clear();
                    MyCommand3.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;
                    MyCommand3.ExecuteNonQuery();
                }
                MyCommand4.Parameters.Add(new SqlParameter("@ClubID", SqlDbType.Int)).Value = returnArgument;
                MyCommand4.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 12)).Value = sysopId;
                MyCommand4.Parameters.Add(new SqlParameter("@SelfIntroduction", SqlDbType.VarChar, 300)).Value = "";
                MyCommand4.Parameters.Add(new SqlParameter("@OpenInformations", SqlDbType.VarChar, 200)).Value = "";
                // The operator joins with Agreement set to true, so the membership is approved
                // whatever publicType is.
                MyCommand4.Parameters.Add(new SqlParameter("@Agreement", SqlDbType.Bit)).Value = 1;
                MyCommand4.ExecuteNonQuery();
                // MapPath needs the current ASP.NET request; the folder is named after the new id,
                // e.g. clubId_42 for id 42, the path RemoveClub deletes.
                string strimagedir = HttpContext.Current.Server.MapPath("/Clubs/ClubsDir/clubId_" + returnArgument + "/");
                if(!Directory.Exists(strimagedir))
                    Directory.CreateDirectory(strimagedir);
                // The commit comes only after the folder exists, so an error there rolls back
                // every database step.
                objTrans.Commit();
            }
            catch (Exception e)
            {
                
                string s = e.Message;
                objTrans.Rollback();
                // Replaces any id already read in the first step, so after a rollback the caller
                // gets -2 and never the id of a club that was not kept.
                returnArgument = -2;
            }
            finally
            {
                // Closes the connection after either the commit or the rollback.
                MyConnection.Close();
            }
            return returnArgument;
        }
    }
}
