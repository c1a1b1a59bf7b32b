Imports System.Data.SqlClient

Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_userTable = New DataTable("USERS")
        BuildTable()
        ' BuildTable replaces m_userTable, so the view must be made after it.
        m_userView = New DataView(m_userTable)
        CustomizeView()
        ' Mono's DataGrid throws when it loses the focus before it has a data source, so Fill holds it first.
        ActiveControl = Button1

    End Sub

	Dim m_userTable As DataTable
	Dim m_userView As DataView

	Private Sub BuildTable()

		Dim dbConn As New SqlConnection("server=localhost;uid=sa;pwd=;database=northwind")
		Dim Cmd As New SqlCommand("select customerid, companyname, contactname, city from customers", dbConn)
		Dim Da As New SqlDataAdapter(Cmd)

		m_userTable = New DataTable("USERS")

		dbConn.Open()

		Try
			Da.Fill(m_userTable)
		Finally
			dbConn.Close()
		End Try
		Dim pk(1) As DataColumn
		' Lookup ignores case; setting the key throws if a contact name repeats or is null.
		pk(0) = m_userTable.Columns("contactName")
		m_userTable.PrimaryKey = pk

	End Sub

	Private Function CustomizeView()
		' Sorts rows by the primary key, contact name.
		m_userView.ApplyDefaultSort = True
	End Function

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		DataGrid1.SetDataBinding(m_userView, "")
		DataGrid2.SetDataBinding(m_userTable, "")
	End Sub

	Public Shared Sub Main()
		Application.Run(New Form1())
	End Sub

End Class
