Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Dispose method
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkAllowEdit As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowDelete As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowNew As System.Windows.Forms.CheckBox
    Friend WithEvents dgAuthors As System.Windows.Forms.DataGrid
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkAllowEdit = New System.Windows.Forms.CheckBox()
        Me.chkAllowDelete = New System.Windows.Forms.CheckBox()
        Me.chkAllowNew = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.dgAuthors = New System.Windows.Forms.DataGrid()
        Me.Panel1.SuspendLayout()
        CType(Me.dgAuthors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 112)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Choose the DataView characteristics checking the check controls above and see the" & _
        " results."
        '
        'chkAllowEdit
        '
        Me.chkAllowEdit.Checked = True
        Me.chkAllowEdit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllowEdit.Location = New System.Drawing.Point(40, 152)
        Me.chkAllowEdit.Name = "chkAllowEdit"
        Me.chkAllowEdit.TabIndex = 1
        Me.chkAllowEdit.Text = "AllowEdit"
        '
        'chkAllowDelete
        '
        Me.chkAllowDelete.Checked = True
        Me.chkAllowDelete.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllowDelete.Location = New System.Drawing.Point(40, 192)
        Me.chkAllowDelete.Name = "chkAllowDelete"
        Me.chkAllowDelete.TabIndex = 1
        Me.chkAllowDelete.Text = "AllowDelete"
        '
        'chkAllowNew
        '
        Me.chkAllowNew.Checked = True
        Me.chkAllowNew.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllowNew.Location = New System.Drawing.Point(40, 232)
        Me.chkAllowNew.Name = "chkAllowNew"
        Me.chkAllowNew.TabIndex = 1
        Me.chkAllowNew.Text = "AllowNew"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkAllowNew, Me.chkAllowDelete, Me.chkAllowEdit, Me.Label1})
        Me.Panel1.Location = New System.Drawing.Point(328, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(168, 360)
        Me.Panel1.TabIndex = 1
        '
        'dgAuthors
        '
        Me.dgAuthors.CaptionText = "Authors"
        Me.dgAuthors.DataMember = ""
        Me.dgAuthors.Name = "dgAuthors"
        Me.dgAuthors.Size = New System.Drawing.Size(328, 360)
        Me.dgAuthors.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(494, 363)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.dgAuthors})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgAuthors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
