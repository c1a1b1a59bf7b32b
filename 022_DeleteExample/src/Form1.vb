Imports System.Data.SqlClient

Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents dtAuthors As System.Data.DataTable
    Friend WithEvents dtAuthorsTemp As System.Data.DataTable

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' ADO.NET is very disconnected from the database. We use a connection
        ' to the database to get the data then let it go. There are no 
        ' long-running connections that need to be maintained as with ADO.

        ' We need a connection object to the database.
        Dim apubsConn As New SqlConnection( _
        "server=localhost;uid=sa;pwd=;database=pubs")

        ' Add any initialization after the InitializeComponent() call

        ' We need to create a couple of DataTable objects
        dtAuthors = New DataTable("Authors")
        dtAuthorsTemp = New DataTable("AuthorsTemp")

        ' We need a DataAdapter object to load the tables containing
        ' data from the selected tables.
        Dim daAuthors As New SqlDataAdapter( _
        "SELECT au_id,au_fname,au_lname,contract " & _
        "FROM authors", apubsConn)

        daAuthors.Fill(dtAuthors)
        ' Filled separately so the temp copy holds its own rows; each Fill opens and closes the
        ' closed connection by itself.
        daAuthors.Fill(dtAuthorsTemp)

        ' We attach the DataTable to the DataView
        dvAuthors.Table = dtAuthors
        dvAuthorsTemp.Table = dtAuthorsTemp

        ' We tell the DataView if it can be edited
        dvAuthors.AllowEdit = False

        ' Disallow adding from grid
        dvAuthors.AllowNew = False

        ' Now we set the datasource to the DataView
        dgAuthors.DataSource = dvAuthors

    End Sub

    ' This is the Main procedure that loads the form (Form1) and allows 
    ' Windows to process the form.
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Private Sub OnListChanged(ByVal sender As Object, ByVal e As ComponentModel.ListChangedEventArgs) Handles dvAuthors.ListChanged
        ' Only a row deleted in the grid is mirrored; setting up the view and RejectChanges raise other changes.
        If e.ListChangedType <> ComponentModel.ListChangedType.ItemDeleted Then Exit Sub
        ' The grid shows dvAuthors, so its current row index matches dvAuthorsTemp only while both
        ' hold the same rows in the same order.
        If dvAuthorsTemp(dgAuthors.CurrentRowIndex).Row("au_id").ToString = "172-32-1176" Then
            ' Cancel the changes.
            dtAuthors.RejectChanges()
            Exit Sub
        End If
        dvAuthorsTemp(dgAuthors.CurrentRowIndex).Delete()
        ' Accepting removes the deleted row outright, so later rows shift up one index; nothing is
        ' written to the database.
        dtAuthorsTemp.AcceptChanges()
    End Sub
End Class
