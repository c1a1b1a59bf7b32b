Namespace ItemExample
Partial Class Form1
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents dgAuthors As System.Windows.Forms.DataGrid
    Private Sub InitializeComponent()
        Me.dgAuthors = New System.Windows.Forms.DataGrid
        CType(Me.dgAuthors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgAuthors
        '
        Me.dgAuthors.DataMember = ""
        Me.dgAuthors.Location = New System.Drawing.Point(8, 8)
        Me.dgAuthors.Name = "dgAuthors"
        Me.dgAuthors.Size = New System.Drawing.Size(272, 256)
        Me.dgAuthors.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(288, 273)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgAuthors})
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.dgAuthors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
