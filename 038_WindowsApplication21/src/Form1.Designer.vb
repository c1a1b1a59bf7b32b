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

	Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
	Friend WithEvents DataGrid2 As System.Windows.Forms.DataGrid
	Friend WithEvents Button1 As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
		Me.Button1 = New System.Windows.Forms.Button
		Me.DataGrid2 = New System.Windows.Forms.DataGrid
		Me.DataGrid1 = New System.Windows.Forms.DataGrid
		CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Button1
		'
		Me.Button1.Location = New System.Drawing.Point(528, 472)
		Me.Button1.Name = "Button1"
		Me.Button1.TabIndex = 2
		Me.Button1.Text = "Fill"
		'
		'DataGrid2
		'
		Me.DataGrid2.DataMember = ""
		Me.DataGrid2.Location = New System.Drawing.Point(8, 240)
		Me.DataGrid2.Name = "DataGrid2"
		Me.DataGrid2.Size = New System.Drawing.Size(592, 224)
		Me.DataGrid2.TabIndex = 1
		'
		'DataGrid1
		'
		Me.DataGrid1.DataMember = ""
		Me.DataGrid1.Location = New System.Drawing.Point(8, 8)
		Me.DataGrid1.Name = "DataGrid1"
		Me.DataGrid1.Size = New System.Drawing.Size(592, 224)
		Me.DataGrid1.TabIndex = 0
		'
		'Form1
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(608, 501)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.DataGrid2, Me.DataGrid1})
		Me.Name = "Form1"
		Me.Text = "Form1"
		CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
