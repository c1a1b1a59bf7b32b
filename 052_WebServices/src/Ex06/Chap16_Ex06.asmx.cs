namespace WebServices.Ex06
{
	/// <summary>
	/// Chap16_Ex06에 대한 요약 설명입니다.
	/// </summary>
	public class Chap16_Ex06 : System.Web.Services.WebService
	{
		private System.ComponentModel.IContainer components = null;

		public Chap16_Ex06()
		{
			//디자인된 구성 요소를 사용하는 데 필요합니다.
			InitializeComponent();
		}

		#region 구성 요소 디자이너에서 생성한 코드 
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다. 이 메서드의 내용을 
		/// 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion

		/// <summary>
		/// 사용 중인 모든 리소스를 정리합니다.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}
		
		/// <summary>
		/// Required makes this method the root of a new COM+ transaction. The connection opened
		/// inside it takes part in that transaction, so both inserts commit or roll back together.
		/// </summary>
		[System.Web.Services.WebMethodAttribute(TransactionOption=System.EnterpriseServices.TransactionOption.Required)]
		public int InsertRecord()
		{
			string	strConn		= System.Configuration.ConfigurationSettings.AppSettings["SqlConnectionString"];
			string	strSql1		= "insert into tbDataPresentation1 (item,price) values('String 1', 100)";
			// When this insert throws, SetAbort also undoes the first insert. The table stays
			// unchanged and the method returns -1.
			string	strSql2		= "insert into tbDataPresentation1 (item,price) values('String 2', 'Bad Value')";

			System.Data.SqlClient.SqlConnection			conn  = new System.Data.SqlClient.SqlConnection(strConn);
			System.Data.SqlClient.SqlCommand			cmd = new System.Data.SqlClient.SqlCommand();

			cmd.Connection	= conn;
			// Open sits outside the try, so a failure to connect is not turned into -1 and
			// propagates to the caller.
			conn.Open();
			try
			{
				cmd.CommandText = strSql1;
				cmd.ExecuteNonQuery();	// 올바른 값으로 작업을 실행하여 성공.

				cmd.CommandText = strSql2;
				cmd.ExecuteNonQuery();	// 잘못된 값으로 의도적으로 실패.

				System.EnterpriseServices.ContextUtil.SetComplete();	// 위 작업이 모두 실행되어야 하지만 실패.
				return (1);
			}
			catch (System.Exception)
			{
				System.EnterpriseServices.ContextUtil.SetAbort();	// 위 코드가 실행되는 중 하나라도 실패하면 트랜잭션 중지.
				return (-1);
			}
			finally
			{
				// This runs on both paths. The commit or rollback is decided by SetComplete or
				// SetAbort, not by closing the connection.
				conn.Close();
			}
		}
	}
}
