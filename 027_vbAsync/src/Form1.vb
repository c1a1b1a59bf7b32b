' Opens a SQL Server connection on a worker thread and reports the result back to the form's UI
' thread. The Open click sets the callback, disables Open and starts the worker. The worker opens
' the shared connection under a lock. It then passes "Connected" or the exception message to
' OnNotifyConnection, which enables a button based on the connection state.
Imports System.Threading
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private m_sqlConn As SqlConnection = New SqlConnection
    Private m_NotifyParent As NotifyConnectionEventHandler = Nothing

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ' Open runs on a worker thread, which reports back through m_NotifyParent.
    Private Sub m_btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnOpen.Click
        ' The delegate must be set before the thread starts, because the worker invokes it
        ' unconditionally.
        m_NotifyParent = New NotifyConnectionEventHandler(AddressOf OnNotifyConnection)
        ' Stays disabled so a second open can't start while one is pending.
        m_btnOpen.Enabled = False
        Dim t As New Thread(AddressOf OnThreadStart)
        t.Start()
    End Sub

    Private Sub m_btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnClose.Click

        ' Locking the same object as the worker keeps Close from overlapping an in-progress Open.
        SyncLock m_sqlConn
            m_sqlConn.Close()
        End SyncLock

        m_btnOpen.Enabled = True
        m_btnClose.Enabled = False

    End Sub

    Public Delegate Sub NotifyConnectionEventHandler(ByVal sMessage As String)

    Private Sub OnNotifyConnection(ByVal sMessage As String)
        MessageBox.Show(sMessage, "OnNotifyConnection")

        ' A failed Open leaves the state Closed, so Open is re-enabled for a retry.
        If m_sqlConn.State = ConnectionState.Open Then
            m_btnClose.Enabled = True
        Else
            If m_sqlConn.State = ConnectionState.Closed Then
                m_btnOpen.Enabled = True
            Else
                MessageBox.Show("ERROR: Unexpected connection state!")
            End If
        End If
    End Sub

    Public Sub OnThreadStart()

        Dim sMessage As String

        Try
            SyncLock m_sqlConn
                m_sqlConn.ConnectionString = "data source=localhost;initial catalog=Northwind;" & _
                                              "integrated security=SSPI;"
                m_sqlConn.Open()
            End SyncLock

            sMessage = "Connected"
        Catch e As Exception
            sMessage = e.Message
        End Try

        ' BeginInvoke posts the callback to the form's thread without blocking the worker.
        If InvokeRequired Then
            BeginInvoke(m_NotifyParent, New String() {sMessage})
        Else
            m_NotifyParent.Invoke(sMessage)
        End If

    End Sub

End Class
