using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;

// Asynchronous Programming Sample

namespace csAsync
{
	public partial class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button m_btnOpen;
		private System.Windows.Forms.Button m_btnClose;
	
		private System.ComponentModel.Container components = null;	// Required designer variable.

		private SqlConnection m_sqlConn = new SqlConnection();
		private NotifyConnectionEventHandler m_NotifyParent = null;

		private delegate void NotifyConnectionEventHandler( string sMessage );

		public Form1()
		{
			InitializeComponent();	// Required for Windows Form Designer support.
		}

		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null) 
				components.Dispose();
			base.Dispose(disposing);
		}

		[STAThread]
		static void Main() 
		{
			Application.Run(new Form1());
		}

		// User clicked the Open button; open the connection on a worker thread, which reports
		// back through m_NotifyParent.
		private void m_btnOpen_Click(object sender, System.EventArgs e)
		{
			m_NotifyParent = new NotifyConnectionEventHandler( OnNotifyConnection );
			m_btnOpen.Enabled = false;
			new System.Threading.Thread( new System.Threading.ThreadStart( OnThreadStart ) ).Start();
		}

		// User clicked the Close button; close the connection (if it's not already closed).
		private void m_btnClose_Click(object sender, System.EventArgs e)
		{
			// Waits while the worker thread is still opening; Close on an already closed
			// connection does nothing.
			lock ( m_sqlConn )
				m_sqlConn.Close();

			// Update the buttons.
			m_btnOpen.Enabled = true;
			m_btnClose.Enabled = false;
		}

		// This is the delegate which is executed by a call to BeginInvoke or Invoke.
		private void OnNotifyConnection( string sMessage )
		{
			MessageBox.Show( sMessage, "OnNotifyConnection" );

			// According to the MessageBox, the state has been changed so based upon
			// the current state we can now enable the buttons. This state check is
			// single threaded and invoked due to BeginInvoke so we don't need to lock
			// on the SqlConnection member variable.

			switch ( m_sqlConn.State )
			{
				case ConnectionState.Open :
					m_btnClose.Enabled = true;
					break;
				// Reached after a failed Open, so Open becomes available again.
				case ConnectionState.Closed :
					m_btnOpen.Enabled = true;
					break;
				default :
					MessageBox.Show( "ERROR: Unexpected connection state!" );
					break;
			}
		}

		// This is the thread method that performs the real work.
		public void OnThreadStart()
		{
			string sMessage;

			// Open the connection.

			try
			{
				// Held across both the ConnectionString assignment and Open, so a Close cannot
				// land between them; ConnectionString can only be set while the connection is
				// closed.
				lock ( m_sqlConn ) {
					m_sqlConn.ConnectionString = "data source=localhost;" +
						"initial catalog=Northwind;integrated security=SSPI;";
					m_sqlConn.Open();
				}

				sMessage = "Connected";
			}
			catch ( System.Exception ex )
			{
				// A failed Open still sends a notification, carrying the exception text, so the
				// interface thread re-checks the state and can re-enable Open.
				sMessage = ex.Message;
			}

			// Notify the main thread.

			if ( InvokeRequired )
				BeginInvoke( m_NotifyParent, new object[1] { sMessage } );
			else
				m_NotifyParent( sMessage );
		}
	}
}
