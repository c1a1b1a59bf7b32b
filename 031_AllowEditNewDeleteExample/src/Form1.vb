Imports System.Data.SqlClient

Public Class Form1

    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Dim myAuthorsConnection As SqlConnection
        Dim myAuthorsAdapter As SqlDataAdapter
        Dim myAuthorsDataSet As DataTable

        myAuthorsConnection = New SqlConnection("server=localhost;" & _
            "uid=sa;pwd=;database=pubs")
        myAuthorsDataSet = New DataTable("Authors")
        myAuthorsAdapter = New SqlDataAdapter("SELECT au_id,au_fname,au_lname,contract FROM authors", _
        myAuthorsConnection)

        'Fill the dataset
        myAuthorsAdapter.Fill(myAuthorsDataSet)
        'Use DataView as data source for the DataGrid
        dvAuthors = New DataView(myAuthorsDataSet)
        ' Binding the view rather than the table lets its AllowEdit, AllowNew and AllowDelete
        ' flags limit the grid; all three start True, matching the checked boxes.
        dgAuthors.DataSource = dvAuthors

    End Sub

    Friend WithEvents dvAuthors As DataView

    'Just set the corresponding property as indicated
    Private Sub OnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAllowEdit.CheckedChanged, chkAllowDelete.CheckedChanged, chkAllowNew.CheckedChanged
        ' This matches on the control's Name string, so renaming a check box in the designer
        ' silently leaves its flag unchanged.
        If CType(sender, CheckBox).Name = "chkAllowDelete" Then
            dvAuthors.AllowDelete = CType(sender, CheckBox).Checked
        End If
        If CType(sender, CheckBox).Name = "chkAllowNew" Then
            dvAuthors.AllowNew = CType(sender, CheckBox).Checked
        End If
        If CType(sender, CheckBox).Name = "chkAllowEdit" Then
            dvAuthors.AllowEdit = CType(sender, CheckBox).Checked
        End If
    End Sub
End Class
