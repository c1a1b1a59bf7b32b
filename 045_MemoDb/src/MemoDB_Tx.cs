/*
 * Runs memo updates, deletes and inserts against tbMemo as a pooled COM+ component, and each call
 * joins a required transaction. Construct stores the construction string once. Activate builds a
 * fresh connection per activation, and a data method opens it and runs one statement. AutoComplete
 * then commits or aborts and deactivates the object, and Deactivate closes the connection before
 * the instance returns to a pool of one to five.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.EnterpriseServices;

namespace MemoDb
{
    [JustInTimeActivation(true)]
    [Transaction (TransactionOption.Required)]
    [ConstructionEnabled(
         Enabled=true,Default="server=localhost;database=AspDotNetBook;uid=memouser;pwd=<password>")]
    [ObjectPooling(MinPoolSize=1, MaxPoolSize=5)]
    public class MemoDB_Tx : ServicedComponent
    {
        private SqlConnection conn;
        private string connStr;

        public MemoDB_Tx()
        {
        }

        /// <summary>
        /// Receives the construction string configured in the COM+ catalog, or the Default above
        /// when none is set. Every later activation reuses it.
        /// </summary>
        protected override void Construct(string constructString)
        {
            connStr = constructString; 
        }

        protected override void Activate()
        {
            conn = new SqlConnection(connStr);
        }


        /// <summary>
        /// The data methods open the connection but never close it, so this is where it is
        /// released. That lets each activation run its one method and return to the pool without an
        /// open connection.
        /// </summary>
        protected override void Deactivate()
        {
            if (conn != null) 
            { 
                if (conn.State != ConnectionState.Closed)
                    conn.Close();

                conn.Dispose(); 
                conn = null; 
            }
        }

        protected override bool CanBePooled()
        { 
            return true; 
        }    

        [AutoComplete]
        public int UpdateMemo(int id,string content)
        {
            string strSQL="UPDATE tbMemo ";
            strSQL += "SET memo = @memo ";
            // Because id is an int, UpdateMemo(7, "x") builds "UPDATE tbMemo SET memo = @memo
            // WHERE id = 7". An id that matches no row returns 0.
            strSQL +="WHERE id = " + id;
            
            SqlCommand cmd= new SqlCommand(strSQL,conn);
            cmd.CommandType=CommandType.Text;
            // A null content is sent as DBNull, so the column is set to SQL NULL.
            cmd.Parameters.Add("@memo", SqlDbType.NVarChar).Value = (object)content ?? DBNull.Value;

            // The connection is opened inside the transactional context, so it enlists in the COM+
            // transaction and the statement commits or rolls back with it.
            conn.Open(); 
            int nRowsAffected=0; 

            try
            {
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            catch(Exception ex)
            {
                throw ex;
            }
            
            return nRowsAffected;
        }

  
          [AutoComplete]
        public int DeleteMemo(int id)
        {
            string strSQL="DELETE  from tbMemo ";
            strSQL +="WHERE id = " + id;
            
            SqlCommand cmd= new SqlCommand(strSQL,conn);
            cmd.CommandType=CommandType.Text;

            conn.Open(); 
            int nRowsAffected=0; 

            try
            {
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            catch(Exception ex)
            {
                throw ex;
            }
            
            return nRowsAffected;
        }

          [AutoComplete]
        public int InsertMemo(string memo)
        {
            string strSQL="INSERT into tbMemo ";
            strSQL += "(memo) ";
            strSQL +="values (@memo) ";
            
            SqlCommand cmd= new SqlCommand(strSQL,conn);
            cmd.CommandType=CommandType.Text;
            cmd.Parameters.Add("@memo", SqlDbType.NVarChar).Value = (object)memo ?? DBNull.Value;

            conn.Open(); 
            int nRowsAffected=0; 

            try
            {
                nRowsAffected = cmd.ExecuteNonQuery();
            }
            catch(Exception ex)
            {
                throw ex;
            }
            
            return nRowsAffected;
        }

    }
}
