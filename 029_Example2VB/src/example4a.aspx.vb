' Loads the Authors table into a DataSet on the first request, binds it to the grid, and keeps the
' DataSet and adapter in session so postbacks reuse the same in-memory copy. Add appends a
' fixed-name author and puts the grid in edit mode on it. Undo drops the newest row only while it
' is unsaved. Confirm writes pending changes to the database.
Imports System.Data.SqlClient

Public Class AuthorsGridPage
    Inherits System.Web.UI.Page
    Protected WithEvents btnAddRow As System.Web.UI.WebControls.Button
    Protected WithEvents btnUndo As System.Web.UI.WebControls.Button
    Protected WithEvents btnConfirm As System.Web.UI.WebControls.Button
    Protected WithEvents ds As System.Data.DataSet
    Protected WithEvents da As System.Data.SqlClient.SqlDataAdapter

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents dgAuthors As System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Check for postback
        If Not IsPostBack Then

            Dim cnNW As New SqlConnection("server=localhost;database=NORTHWIND;Integrated Security=SSPI")
            ' The SqlCommandBuilder created below derives from this SELECT the insert, update and
            ' delete commands that da.Update needs.
            da = New SqlDataAdapter("SELECT * FROM Authors", cnNW)

            'Use the commandbuilder
            Dim cmdBuilder As New SqlCommandBuilder(da)

            'Use the dataset
            ds = New DataSet()

            da.Fill(ds, "Authors")
            Me.dgAuthors.DataSource = ds.Tables(0)
            session("ds") = ds
            session("da") = da

            Me.dgAuthors.DataBind()

        Else

            ' Postbacks rely on the objects stored on the first request; DataSource is reset so
            ' handlers can rebind.
            da = session("da")
            ds = session("ds")
            Me.dgAuthors.DataSource = ds.Tables(0)
        End If

    End Sub

    Private Sub btnAddRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRow.Click
        'Add new row

        Dim drAuthor As DataRow = Me.ds.Tables("Authors").NewRow
        drAuthor.Item("au_lname") = "Hemingway"
        drAuthor.Item("au_fname") = "Ernest"

        ' Read before Rows.Add, the count equals the new row's index: with 5 rows the new row
        ' lands at index 5.
        Me.dgAuthors.EditItemIndex = ds.Tables("Authors").Rows.Count

        ds.Tables("Authors").Rows.Add(drAuthor)
        session("ds") = ds

        Me.dgAuthors.DataBind()

    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click

        'Delete newly added row.
        Dim lastIndex As Integer = ds.Tables("Authors").Rows.Count - 1
        ' Delete on an Added row removes it from the table outright, so repeated clicks drop
        ' unsaved rows one at a time.
        If lastIndex >= 0 AndAlso ds.Tables("Authors").Rows(lastIndex).RowState = DataRowState.Added Then
            ds.Tables("Authors").Rows(lastIndex).Delete()
        End If

        session("ds") = ds

        Me.dgAuthors.EditItemIndex = -1

        Me.dgAuthors.DataBind()

    End Sub

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click

        Me.dgAuthors.EditItemIndex = -1

        da.Update(ds, "Authors")

        session("da") = da
        session("ds") = ds

        Me.dgAuthors.DataBind()
    End Sub

End Class
