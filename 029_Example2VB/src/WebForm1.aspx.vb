Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class WebForm1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ds = New DataSet()
        CType(Me.ds, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ds.DataSetName = "dsAuthors"
        Me.ds.Locale = New System.Globalization.CultureInfo("en-US")
        CType(Me.ds, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not Me.Page.IsPostBack Then
            Dim Connection As New SqlConnection("server=localhost;uid=sa;pwd=;database=DorbevelDB")
            da = New SqlDataAdapter("SELECT AuthorID, Author_FirstName, Author_LastName FROM tabAuthors", Connection)
            ' Generates the insert, update and delete commands that da.Update needs; this works
            ' only if the SELECT returns a primary key column.
            Dim cb As New SqlCommandBuilder(da)
            da.Fill(ds)
            Session("ds") = ds
            Session("da") = da
            Me.dgAuthors.DataSource = ds
        Else
            ' Postbacks bind to the session copy, which keeps the pending row states; the DataSet
            ' created in InitializeComponent is empty here.
            Me.dgAuthors.DataSource = CType(Session("ds"), DataSet)
        End If
        Me.dgAuthors.DataBind()

    End Sub
    Private Sub btnAddRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRow.Click
        Dim ds As DataSet = CType(Session("ds"), DataSet)
        ' Adds the sample row only while fewer than six rows exist, counting rows already added
        ' earlier in the session.
        If ds.Tables(0).Rows.Count < 6 Then
            Dim r As DataRow = ds.Tables(0).NewRow()
            r("AuthorID") = 6
            r("Author_FirstName") = "Jane"
            r("Author_LastName") = "Sample"
            ds.Tables(0).Rows.Add(r)
            Me.dgAuthors.DataBind()
        End If
    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        'create the reference to the DataSet
        Dim ds As DataSet = CType(Session("ds"), DataSet)
        'roll back all the changes
        ds.RejectChanges()
        'bind
        Me.dgAuthors.DataBind()
    End Sub

    ''' <summary>
    ''' AcceptChanges marks every row unchanged, so the next click reports no new records; if Update
    ''' throws, rows not yet written keep their pending state.
    ''' </summary>
    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click
        'create the reference to the DataSet
        Dim ds As DataSet = CType(Session("ds"), DataSet)
        'create the reference to the DataAdapter
        Dim da As SqlDataAdapter = CType(Session("da"), SqlDataAdapter)
        'get the changed rows
        Dim changes As DataSet = ds.GetChanges()
        'if there is no changes, then return a notice
        If changes Is Nothing Then
            Response.Write("No new records found!")
            Return
        End If
        'update the database
        da.Update(ds)
        'if successful, commit all the changes in the DataSet
        ds.AcceptChanges()
        'display the notice
        Response.Write("Added a records to the database")
    End Sub

End Class
