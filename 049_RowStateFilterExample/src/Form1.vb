Option Explicit On 

Imports System.Data.SqlClient

Namespace RowStateFilterExample
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents dvAuthors As System.Data.DataView
    Friend WithEvents dvAuthorsRemoved As System.Data.DataView

    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        'this example uses a SqlDataAdapter and the Pubs database
        Dim conn As New SqlConnection("server=localhost;uid=sa;pwd=;database=pubs")
        Dim da As New SqlDataAdapter("SELECT au_id,au_fname,au_lname,contract FROM authors", conn)
        Dim dt As New DataTable("Authors")
        ' Fill opens and closes the connection itself and leaves loaded rows Unchanged, so the
        ' removed grid starts empty.
        da.Fill(dt)
        'We create two DataViews, one for all the authors 
        'and another one to show removed authors (to illustrate the RowStateFilter).
        dvAuthors = New DataView(dt)
        dvAuthorsRemoved = New DataView(dt)

        dgAuthors.DataSource = dvAuthors
        ' Deleted rows stay in the shared table until AcceptChanges, so this view lists the rows
        ' removed in dgAuthors.
        dvAuthorsRemoved.RowStateFilter = DataViewRowState.Deleted
        dgAuthorsRemoved.DataSource = dvAuthorsRemoved
    End Sub

End Class
End Namespace
