/*
 * Reads every memo row into a DataSet from a pooled COM+ component that runs outside any
 * transaction. Construct stores the construction string, Activate creates a connection per
 * activation, and GetList fills and returns the data. Deactivate then closes and disposes the
 * connection before the object goes back to the pool.
 */
using System.Data;
using System.Data.SqlClient;
using System.EnterpriseServices;

namespace MemoDb
{
    [ConstructionEnabled(
    Enabled=true,Default="server=localhost;database=AspDotNetBook;uid=memouser;pwd=<password>")]
    [ObjectPooling(MinPoolSize=1, MaxPoolSize=5)]
    [JustInTimeActivation(true)]
    [Transaction(TransactionOption.NotSupported)] 
    public class MemoDB_nTx : ServicedComponent
    {
        private SqlConnection conn;
        private string connStr;

        public MemoDB_nTx()
        {
        }

        protected override void Construct(string constructString)
        {
            connStr = constructString; 
        }

        protected override void Activate()
        {
            conn = new SqlConnection(connStr);
        }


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
        public DataSet GetList()
        {
            string sql="select * from tbMemo";

            // create a command object and set its properties
            SqlCommand cmd= new SqlCommand(sql, conn);
            cmd.CommandType= CommandType.Text;

            // create an adapter using the command object as a parameter
            SqlDataAdapter myAdapter=new SqlDataAdapter(cmd);

            // Fill the dataset and return it to the caller
            DataSet ds=new DataSet();
            // Fill opens the closed connection itself and closes it again afterward. Rows land in
            // a DataTable named tbMemo, which has zero rows when the table is empty.
            myAdapter.Fill(ds,"tbMemo");

            return ds;
        }
    }
}
