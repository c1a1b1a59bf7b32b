Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents m_btnOpen As System.Windows.Forms.Button
    Friend WithEvents m_btnClose As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.m_btnOpen = New System.Windows.Forms.Button
        Me.m_btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'm_btnOpen
        '
        Me.m_btnOpen.Location = New System.Drawing.Point(24, 16)
        Me.m_btnOpen.Name = "m_btnOpen"
        Me.m_btnOpen.TabIndex = 0
        Me.m_btnOpen.Text = "Open"
        '
        'm_btnClose
        '
        Me.m_btnClose.Enabled = False
        Me.m_btnClose.Location = New System.Drawing.Point(112, 16)
        Me.m_btnClose.Name = "m_btnClose"
        Me.m_btnClose.TabIndex = 1
        Me.m_btnClose.Text = "Close"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(224, 53)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.m_btnClose, Me.m_btnOpen})
        Me.Name = "Form1"
        Me.Text = "Acynchronous Connection"
        Me.ResumeLayout(False)

    End Sub

End Class
