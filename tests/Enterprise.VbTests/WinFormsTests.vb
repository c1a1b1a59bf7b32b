Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' The Visual Basic WinForms programs 022, 025, 027, 031, 032, 038 and 049: each form created here (Mono needs a
' display: run under xvfb-run), its wired events raised and its grids and controls checked. Message boxes are
' closed as soon as they show; their "caption: text" is what a test reads.
Public Class WinFormsTests

    Const All As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    ' A designer field (a WithEvents property in VB) or a plain field of the form.
    Shared Function [Get](Of T)(ByVal o As Object, ByVal name As String) As T
        Dim p As PropertyInfo = o.GetType().GetProperty(name, All)
        If p IsNot Nothing Then Return CType(p.GetValue(o, Nothing), T)
        Return CType(o.GetType().GetField(name, All).GetValue(o), T)
    End Function

    ' Calls a protected On... or Process... method of a control, as the user's click or key would.
    Shared Function Raise(ByVal c As Control, ByVal method As String, ByVal arg As Object) As Object
        Try
            Return c.GetType().GetMethod(method, All, Nothing, New Type() {arg.GetType()}, Nothing).Invoke(c, New Object() {arg})
        Catch e As TargetInvocationException
            Throw e.InnerException
        End Try
    End Function

    Shared Sub Click(ByVal c As Control)
        Raise(c, "OnClick", EventArgs.Empty)
    End Sub

    ' The Del key on the grid's selected row, as the user deletes it.
    Shared Sub DeleteRow(ByVal grid As DataGrid, ByVal row As Integer)
        grid.CurrentRowIndex = row
        grid.Select(row)
        Raise(grid, "ProcessGridKey", New KeyEventArgs(Keys.Delete))
    End Sub

    ' Runs the action; every message box it shows is closed at once and recorded as "caption: text".
    Shared Function Boxes(ByVal action As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New System.Windows.Forms.Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
                                       shown.Add(box.Text & ": " & [Get](Of String)(box, "msgbox_text"))
                                       box.DialogResult = DialogResult.OK
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return shown
    End Function

    Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        Dim [end] As DateTime = DateTime.Now.AddSeconds(30)
        While Not done() AndAlso DateTime.Now < [end]
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Shared Function AuIds(ByVal view As DataView) As List(Of String)
        Return view.Cast(Of DataRowView)().Select(Function(r) CStr(r("au_id"))).ToList()
    End Function

    ' One value read from (or a statement run on) the stand-in's database; values go in as @p0, @p1, ...
    Shared Function Scalar(ByVal db As String, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cn As New SqlConnection("server=localhost;uid=sa;pwd=;database=" & db)
            cn.Open()
            Return Example2VBTests.Execute(cn, sql, values)
        End Using
    End Function

    <Fact>
    Public Sub DeleteExample022_DeletedRowIsMirroredInTheTempTable_ButNot172_32_1176()
        Using form As New DeleteExample.Form1()
            Dim grid = [Get](Of DataGrid)(form, "dgAuthors")
            Dim handle As IntPtr = grid.Handle ' the grid's current row can only be set on a created window
            Dim view = [Get](Of DataView)(form, "dvAuthors")
            Dim temp = [Get](Of DataView)(form, "dvAuthorsTemp")
            Assert.Same(view, grid.DataSource)
            Dim ids = AuIds(view)
            Assert.Equal(ids, AuIds(temp))
            Assert.False(view.AllowEdit)
            Assert.False(view.AllowNew)

            Dim all As New List(Of String)(ids)
            DeleteRow(grid, 2)
            ids.RemoveAt(2)
            Assert.Equal(ids, AuIds(view))
            Assert.Equal(ids, AuIds(temp))
            Assert.Null(temp.Table.GetChanges())

            ' Deleting 172-32-1176 (the first row) rejects every deletion of the grid's table; the temp table keeps its own.
            Assert.Equal("172-32-1176", ids(0))
            DeleteRow(grid, 0)
            Assert.Equal(all, AuIds(view))
            Assert.Null(view.Table.GetChanges())
            Assert.Equal(ids, AuIds(temp))
        End Using
    End Sub

    <Fact>
    Public Sub ItemExample025_AuthorsThroughTheDataView()
        Using form As New ItemExample.Form1()
            Dim grid = [Get](Of DataGrid)(form, "dgAuthors")
            Dim view = [Get](Of DataView)(form, "dvAuthors")
            Assert.Same(view, grid.DataSource)
            Assert.Equal(CInt(Scalar("pubs", "SELECT COUNT(*) FROM authors")), view.Count)
            Assert.Contains("172-32-1176", AuIds(view))
        End Using
    End Sub

    <Fact>
    Public Sub VbAsync027_OpenReportsFromTheWorkerThread_CloseCloses()
        Using form As New vbAsync.Form1()
            Dim handle As IntPtr = form.Handle ' BeginInvoke from the worker thread needs the window
            Dim open = [Get](Of Button)(form, "m_btnOpen")
            Dim close = [Get](Of Button)(form, "m_btnClose")
            Dim conn = [Get](Of SqlConnection)(form, "m_sqlConn")

            ' Integrated Security=SSPI: NTLM_USER_FILE (set by start.sh) gives Mono's client its credentials.
            Dim shown = Boxes(Sub()
                                  Click(open)
                                  Assert.False(open.Enabled)
                                  PumpUntil(Function() open.Enabled OrElse close.Enabled)
                              End Sub)
            Assert.Equal(New String() {"OnNotifyConnection: Connected"}, shown)
            Assert.Equal(ConnectionState.Open, conn.State)
            Assert.True(close.Enabled)
            Assert.False(open.Enabled)

            Click(close)
            Assert.Equal(ConnectionState.Closed, conn.State)
            Assert.True(open.Enabled)
            Assert.False(close.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AllowEditNewDelete031_CheckBoxesSwitchTheViewsPermissions()
        Using form As New AllowEditNewDeleteExample.Form1()
            Dim view = [Get](Of DataView)(form, "dvAuthors")
            Assert.Same(view, [Get](Of DataGrid)(form, "dgAuthors").DataSource)
            Assert.True(view.Count > 0)

            For Each name As String In New String() {"chkAllowEdit", "chkAllowNew", "chkAllowDelete"}
                Dim box = [Get](Of CheckBox)(form, name)
                Dim allowed As PropertyInfo = GetType(DataView).GetProperty(name.Substring(3))
                Assert.True(box.Checked)
                Assert.True(CBool(allowed.GetValue(view, Nothing)))
                box.Checked = False
                Assert.False(CBool(allowed.GetValue(view, Nothing)))
                box.Checked = True
                Assert.True(CBool(allowed.GetValue(view, Nothing)))
            Next
            [Get](Of CheckBox)(form, "chkAllowDelete").Checked = False
            Assert.Throws(Of DataException)(Sub() view.Delete(0))
        End Using
    End Sub

    <Fact>
    Public Sub WindowsApplication16_032_Countries_RelatedData_Filtered_UpdateStoredBack()
        Using form As New WindowsApplication16.Form1()
            Dim countries = [Get](Of ComboBox)(form, "cboCountries")
            Dim grid = [Get](Of DataGrid)(form, "DataGrid1")
            Dim distinct As Integer = CInt(Scalar("Northwind", "SELECT COUNT(DISTINCT Country) FROM Suppliers"))

            ' Load Countries appends the distinct countries on every click.
            Click([Get](Of Button)(form, "Button1"))
            Assert.Equal(distinct, countries.Items.Count)
            Assert.Contains("Norway", countries.Items.Cast(Of String)())
            Click([Get](Of Button)(form, "Button1"))
            Assert.Equal(2 * distinct, countries.Items.Count)

            ' Load Related Data: both tables and the relation between them.
            Click([Get](Of Button)(form, "Button2"))
            Dim ds = CType(grid.DataSource, DataSet)
            Dim japan As DataRow = ds.Tables("Suppliers").Select("Country = 'Japan'")(0)
            Assert.Equal(New String() {"Matcha Shortbread", "Yuzu Jelly Drops"},
                         japan.GetChildRows("SuppliersToProducts").Select(Function(r) CStr(r("ProductName"))).OrderBy(Function(n) n))

            ' Update Related Data writes the edited product back.
            Dim product As DataRow = ds.Tables("Products").Select("ProductID = 1")(0)
            Dim name As String = CStr(product("ProductName"))
            product("ProductName") = "Cloudberry Light"
            Try
                Click([Get](Of Button)(form, "btnUpdate"))
                Assert.Equal("Cloudberry Light", Scalar("Northwind", "SELECT ProductName FROM Products WHERE ProductID = @p0", 1))
            Finally
                Scalar("Northwind", "UPDATE Products SET ProductName = @p0 WHERE ProductID = @p1", name, 1)
            End Try

            ' Load Filtered Data: suppliers whose country starts with the combo's text, by company name.
            countries.Text = "Nor"
            Click([Get](Of Button)(form, "btnDataView"))
            Dim view = CType(grid.DataSource, DataView)
            Assert.Equal(New String() {"Fjordlys Drikker", "Nordkap Saft"}, view.Cast(Of DataRowView)().Select(Function(r) CStr(r("CompanyName"))))
            countries.Text = "O'Ne"
            Click([Get](Of Button)(form, "btnDataView"))
            Assert.Equal(0, CType(grid.DataSource, DataView).Count)

            ' A grid holding a view is no DataSet: Update writes nothing.
            view(0)("CompanyName") = "Changed"
            grid.DataSource = view
            Click([Get](Of Button)(form, "btnUpdate"))
            Assert.Equal("Fjordlys Drikker", Scalar("Northwind", "SELECT CompanyName FROM Suppliers WHERE SupplierID = @p0", 1))
        End Using
    End Sub

    <Fact>
    Public Sub WindowsApplication21_038_FillShowsTheViewSortedByContactAndTheTable()
        Using form As New WindowsApplication21.Form1()
            Dim grid1 = [Get](Of DataGrid)(form, "DataGrid1")
            Dim table = [Get](Of DataTable)(form, "m_userTable")
            Assert.Null(grid1.DataSource)

            Click([Get](Of Button)(form, "Button1"))
            Dim view = CType(grid1.DataSource, DataView)
            Assert.Same([Get](Of DataView)(form, "m_userView"), view)
            Assert.Same(table, [Get](Of DataGrid)(form, "DataGrid2").DataSource)
            Assert.Equal(New String() {"contactname"}, table.PrimaryKey.Select(Function(c) c.ColumnName))
            Dim names = view.Cast(Of DataRowView)().Select(Function(r) CStr(r("contactname"))).ToList()
            Assert.Equal(table.Rows.Count, names.Count)
            Assert.Equal(names.OrderBy(Function(n) n, StringComparer.CurrentCulture), names)
        End Using
    End Sub

    <Fact>
    Public Sub RowStateFilter049_RowsDeletedInTheGridShowInTheRemovedView()
        Using form As New RowStateFilterExample.Form1()
            Dim grid = [Get](Of DataGrid)(form, "dgAuthors")
            Dim handle As IntPtr = grid.Handle ' the grid's current row can only be set on a created window
            Dim view = [Get](Of DataView)(form, "dvAuthors")
            Dim removed = [Get](Of DataView)(form, "dvAuthorsRemoved")
            Assert.Same(view, grid.DataSource)
            Assert.Same(removed, [Get](Of DataGrid)(form, "dgAuthorsRemoved").DataSource)
            Assert.Equal(0, removed.Count)

            Dim ids = AuIds(view)
            DeleteRow(grid, 1)
            DeleteRow(grid, 2)
            Assert.Equal(New String() {ids(1), ids(3)}, AuIds(removed))
            Assert.Equal(ids.Count - 2, view.Count)
        End Using
    End Sub

End Class
