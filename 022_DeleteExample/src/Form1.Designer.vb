Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    Friend WithEvents dgAuthors As System.Windows.Forms.DataGrid
    Friend WithEvents dvAuthors As System.Data.DataView
    Friend WithEvents dvAuthorsTemp As System.Data.DataView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.dgAuthors = New System.Windows.Forms.DataGrid
        Me.dvAuthors = New System.Data.DataView
        Me.dvAuthorsTemp = New System.Data.DataView
        CType(Me.dgAuthors, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvAuthors, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvAuthorsTemp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgAuthors
        '
        Me.dgAuthors.CaptionText = "Authors"
        Me.dgAuthors.DataMember = ""
        Me.dgAuthors.Location = New System.Drawing.Point(8, 8)
        Me.dgAuthors.Name = "dgAuthors"
        Me.dgAuthors.Size = New System.Drawing.Size(272, 256)
        Me.dgAuthors.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgAuthors})
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.dgAuthors, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvAuthors, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvAuthorsTemp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
