namespace csEventsInfoState
{
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Data;
	using System.Data.SqlClient;

	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public partial class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button m_btnConnect;
		private System.Windows.Forms.Button m_btnDisconnect;

		private SqlConnection m_sqlConn;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		private void m_btnConnect_Click(object sender, System.EventArgs e)
		{
			// Disabled before Open so it cannot be clicked twice; it comes back only on failure
			// here or when the state returns to Closed.
			m_btnConnect.Enabled = false;
			try
			{
				m_sqlConn.Open();
			}
			catch (Exception ex)
			{ 
				MessageBox.Show(ex.Message, "Open Error");				
				m_btnConnect.Enabled = true;		
			}
		}

		private void m_btnDisconnect_Click(object sender, System.EventArgs e)
		{
			// Disconnect stays disabled until the state is next reported as Open.
			m_btnDisconnect.Enabled = false;
			m_sqlConn.Close();
		}

		/// <summary>
		/// The buttons get re-enabled only here, so each follows the connection's actual state, not
		/// the click.
		/// </summary>
		private void OnStateChangeEvent(object sender, System.Data.StateChangeEventArgs e)
		{ 

			MessageBox.Show(e.CurrentState.ToString());
			if (e.CurrentState == System.Data.ConnectionState.Closed)			
			{
				m_btnConnect.Enabled = true; //We are now allowed to allow reconnection
			}
			if (e.CurrentState == System.Data.ConnectionState.Open)				
			{
				m_btnDisconnect.Enabled = true; //We are now allowed to disconect
			}
		}

		private void m_sqlConn_InfoMessage(object sender, System.Data.SqlClient.SqlInfoMessageEventArgs e)
		{
			// One message can carry several errors, so each gets its own box.
			foreach(SqlError err in e.Errors)
				MessageBox.Show(err.Message, err.Server);
		}

	}
}
