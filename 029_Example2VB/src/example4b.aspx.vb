Imports System.Data.SqlClient

Public Class AuthorsRowPage
    Inherits System.Web.UI.Page
    Protected WithEvents btnAddRow As System.Web.UI.WebControls.Button
    Protected WithEvents btnUndo As System.Web.UI.WebControls.Button
    Protected WithEvents btnConfirm As System.Web.UI.WebControls.Button
    Protected WithEvents ds As System.Data.DataSet
    Protected WithEvents da As System.Data.SqlClient.SqlDataAdapter
    Protected dr As System.Data.DataRow

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Protected WithEvents dgAuthors As System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Check for postback
        If Not IsPostBack Then

            Dim cnNW As New SqlConnection("server=localhost;database=NORTHWIND;Integrated Security=SSPI")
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

            ' Without restoring these from session, ds and da would be Nothing in the button
            ' handlers.
            da = session("da")
            ds = session("ds")
            Me.dgAuthors.DataSource = ds.Tables(0)
        End If

    End Sub

    Private Sub btnAddRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRow.Click
        'Add new row
        Dim drAuthor As DataRow = Me.ds.Tables("Authors").NewRow()
        drAuthor.Item("au_lname") = "DUMP VALUE, ENOUGH FILLER"
        drAuthor.Item("au_fname") = "DUMP FNAME, ENOUGH FILLER"

        ds.Tables("Authors").Rows.Add(drAuthor)
        session("ds") = ds
        session("da") = da

        'Immediately mark the newly added row as being edited
        Me.dgAuthors.EditItemIndex = ds.Tables("Authors").DefaultView.Count - 1

        Me.dgAuthors.DataBind()

        ' The row just added is the table's last row.
        dr = ds.Tables("Authors").Rows(ds.Tables("Authors").Rows.Count - 1)

    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        da = session("da")

        ' This takes the last row as the new one. With an empty table the index is -1 and Rows
        ' throws.
        dr = ds.Tables("Authors").Rows(ds.Tables("Authors").Rows.Count - 1)
        ' Only a row that is still Added is dropped; Delete removes it from the table and the
        ' database is not touched.
        If dr.RowState = DataRowState.Added Then
            dr.Delete()
        End If


        session("ds") = ds
        session("da") = da

        Me.dgAuthors.EditItemIndex = -1

        Me.dgAuthors.DataBind()


    End Sub

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click

        Me.dgAuthors.EditItemIndex = -1

        ' This sends all pending rows.
        da.Update(ds, "Authors")
        Me.dgAuthors.DataBind()
    End Sub

End Class
