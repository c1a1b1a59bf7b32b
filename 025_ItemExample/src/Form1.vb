' Loads author rows from a SQL Server database when the form is built and shows them in a grid
' through a DataView; Main runs the form.
Option Strict On

Imports System.Data.SqlClient

Namespace ItemExample
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim cn As New SqlConnection("server=localhost;uid=sa;pwd=;database=pubs")
        Dim dt As New DataTable("Authors")
        Dim da As New SqlDataAdapter("SELECT au_id,au_fname,au_lname,contract FROM authors", cn)
        ' Fill opens and closes the connection itself.
        da.Fill(dt)

        dvAuthors = New DataView(dt)
        dgAuthors.DataSource = dvAuthors

    End Sub

    Friend WithEvents dvAuthors As System.Data.DataView

    Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub


End Class
End Namespace
