Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' 029_Example2VB: three pages that keep a DataSet and its adapter in the session; Add Row, Undo and Confirm on
' DorbevelDB's tabAuthors (WebForm1) and NORTHWIND's Authors (example4a, example4b). Each test puts the rows back.
Public Class Example2VBTests

    ''' <summary>
    ''' Drives the three pages over HTTP with a small cookie-keeping browser and checks both the
    ''' returned HTML and the database tables directly. Browser fetches its page once when built,
    ''' and each Click posts the page's hidden fields back and replaces Page with the reply. Execute
    ''' runs one parameterized statement; Northwind opens a connection that the caller disposes;
    ''' Stored counts authors by last name. Each test deletes its added author in Finally, even when
    ''' an assertion fails.
    ''' </summary>
    Const Part As String = "http://127.0.0.1:8080/029_Example2VB/"

    ' A browser on one page: it keeps its cookies and posts the page's hidden fields back with the button clicked.
    Private Class Browser
        ''' <summary>
        ''' One container for every request, so the session cookie, and with it the session's
        ''' DataSet, carries from click to click.
        ''' </summary>
        ReadOnly Cookies As New CookieContainer()
        ReadOnly Url As String
        Public Page As String

        Public Sub New(ByVal page As String)
            Url = Part & page
            ' A GET with no body, so Page holds the first page before any Click.
            Send(Nothing)
        End Sub

        Public Function Click(ByVal button As String) As String
            ' The button's name=value pair goes first. The pattern only finds hidden inputs whose
            ' attributes come in the order type, name, id, value. Each value is HTML-decoded and
            ' then URL-encoded: "&amp;" becomes "&" and then "%26".
            Dim form As New StringBuilder(button & "=" & button)
            For Each m As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
                form.Append("&" & m.Groups(1).Value & "=" & WebUtility.UrlEncode(WebUtility.HtmlDecode(m.Groups(2).Value)))
            Next
            Return Send(form.ToString())
        End Function

        ''' <summary>
        ''' A Nothing form sends a GET; any other form is POSTed as form-urlencoded ASCII. The reply
        ''' is read as UTF-8 and stored in Page before it is returned.
        ''' </summary>
        Function Send(ByVal form As String) As String
            Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
            request.CookieContainer = Cookies
            If form IsNot Nothing Then
                request.Method = "POST"
                request.ContentType = "application/x-www-form-urlencoded"
                Dim body As Byte() = Encoding.ASCII.GetBytes(form)
                Using s As Stream = request.GetRequestStream()
                    s.Write(body, 0, body.Length)
                End Using
            End If
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Page = reader.ReadToEnd()
            End Using
            Return Page
        End Function
    End Class

    ''' <summary>
    ''' cells is a regular expression, not literal text, so "&lt;td&gt;6&lt;/td&gt;" counts every
    ''' occurrence of that cell on the page.
    ''' </summary>
    Shared Function Rows(ByVal page As String, ByVal cells As String) As Integer
        Return Regex.Matches(page, cells).Count
    End Function

    Shared Function Execute(ByVal cn As SqlConnection, ByVal sql As String, ByVal ParamArray values As Object()) As Object
        Dim command As New SqlCommand(sql, cn)
        For i As Integer = 0 To values.Length - 1
            command.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return command.ExecuteScalar()
    End Function

    Shared Function Northwind() As SqlConnection
        ' The connection comes back open; the caller's Using closes it.
        Dim cn As New SqlConnection("server=localhost;uid=sa;pwd=;database=NORTHWIND;Pooling=false")
        cn.Open()
        Return cn
    End Function

    Shared Function Stored(ByVal cn As SqlConnection, ByVal lastName As String) As Integer
        Return CInt(Execute(cn, "SELECT COUNT(*) FROM Authors WHERE au_lname = @p0", lastName))
    End Function

    <Fact>
    Public Sub WebForm1_AddRow_Undo_Confirm_StoresTheNewAuthor()
        ' 017 adds AuthorID 6 to the same table: the lock keeps the two tests apart.
        Using cn As New SqlConnection("server=localhost;uid=sa;pwd=;database=DorbevelDB;Pooling=false")
            cn.Open()
            ' Waits up to 120 seconds for the named lock, which is held until RELEASE_LOCK in
            ' Finally.
            Execute(cn, "SELECT GET_LOCK('tabAuthors', 120)")
            Try
                Dim b As New Browser("WebForm1.aspx")
                Assert.Equal(1, Rows(b.Page, "<td>5</td><td>Alice</td><td>Brown</td>"))
                Assert.StartsWith("No new records found!", b.Click("btnConfirm"))

                ' The first click's page is not checked; after the second click, row 6 Jane Sample
                ' must show once, and Undo must leave no cell of AuthorID 6.
                b.Click("btnAddRow")
                Assert.Equal(1, Rows(b.Click("btnAddRow"), "<td>6</td><td>Jane</td><td>Sample</td>"))
                Assert.Equal(0, Rows(b.Click("btnUndo"), "<td>6</td>"))

                b.Click("btnAddRow")
                ' The author is then read from tabAuthors itself. A later Undo still shows the
                ' row, and a second Confirm finds nothing new.
                Assert.StartsWith("Added a records to the database", b.Click("btnConfirm"))
                Assert.Equal("Jane", Execute(cn, "SELECT RTRIM(Author_FirstName) FROM tabAuthors WHERE AuthorID = @p0", 6))
                Assert.Equal(1, Rows(b.Click("btnUndo"), "<td>6</td><td>Jane</td><td>Sample</td>"))
                Assert.StartsWith("No new records found!", b.Click("btnConfirm"))
            Finally
                Execute(cn, "DELETE FROM tabAuthors WHERE AuthorID = @p0", 6)
                ' Released here: the stand-in keeps a closed connection's session, with its lock, for reuse.
                Execute(cn, "SELECT RELEASE_LOCK('tabAuthors')")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Example4a_AddRowInEditMode_UndoDropsIt_ConfirmStoresIt()
        Using cn As SqlConnection = Northwind()
            Try
                Dim b As New Browser("example4a.aspx")
                Assert.Equal(1, Rows(b.Page, "<td>3</td><td>Novak</td><td>Petra</td>"))

                ' In edit mode the added row shows as input boxes, so the last name appears in an
                ' input's value.
                Assert.Equal(1, Rows(b.Click("btnAddRow"), "<input [^>]*value=""Hemingway"""))
                Assert.Equal(0, Rows(b.Click("btnUndo"), "Hemingway"))
                ' Undo with no row added leaves the rows as they are.
                Assert.Equal(1, Rows(b.Click("btnUndo"), "<td>3</td><td>Novak</td>"))

                b.Click("btnAddRow")
                ' After Confirm the names render as plain cells, and the row is in Authors.
                Assert.Equal(1, Rows(b.Click("btnConfirm"), "<td>Hemingway</td><td>Ernest</td>"))
                Assert.Equal(1, Stored(cn, "Hemingway"))
            Finally
                Execute(cn, "DELETE FROM Authors WHERE au_lname = @p0", "Hemingway")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Example4b_AddRowInEditMode_UndoStoresNothing_ConfirmStoresIt()
        ' Serves both as the stored last name and as a regex pattern; it has no regex special
        ' characters, so it matches as written.
        Const Dump As String = "DUMP VALUE, ENOUGH FILLER"
        Using cn As SqlConnection = Northwind()
            Try
                Dim b As New Browser("example4b.aspx")
                Assert.Equal(1, Rows(b.Click("btnAddRow"), "<input [^>]*value=""" & Dump & """"))
                Assert.Equal(0, Rows(b.Click("btnUndo"), Dump))
                Assert.Equal(0, Stored(cn, Dump))
                ' Undo with no row added, then Confirm, keeps the authors stored.
                Dim authors As Object = Execute(cn, "SELECT COUNT(*) FROM Authors")
                b.Click("btnUndo")
                Assert.Equal(1, Rows(b.Click("btnConfirm"), "<td>3</td><td>Novak</td>"))
                ' Both counts come back boxed, and Assert.Equal compares them by value.
                Assert.Equal(authors, Execute(cn, "SELECT COUNT(*) FROM Authors"))

                b.Click("btnAddRow")
                ' Only this Confirm, after Add Row, stores the Dump author.
                Assert.Equal(1, Rows(b.Click("btnConfirm"), Dump))
                Assert.Equal(1, Stored(cn, Dump))
            Finally
                Execute(cn, "DELETE FROM Authors WHERE au_lname = @p0", Dump)
            End Try
        End Using
    End Sub

End Class
