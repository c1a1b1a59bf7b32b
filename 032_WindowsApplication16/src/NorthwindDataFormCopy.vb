Option Explicit On 

Imports System.Data.SqlClient

Public Class NorthwindDataFormCopy
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ' Connection string for SQL Server
    Const SQL_CONNECTION As String = "Data Source=localhost;" & _
                                         "Initial Catalog=Northwind;User ID=sa;"
    Const SQL_COUNTRIES As String = "SELECT DISTINCT Suppliers.Country " & _
                                              "FROM Suppliers"
    Const SQL_PRODUCTS As String = "SELECT * FROM Products"
    Const SQL_SUPPLIERS As String = "SELECT * FROM Suppliers"
#End Region

    Private Sub FillComboBoxFromDataSet()
        Dim ds As DataSet = ListCountriesInDataSet()

        ' Data bind the combo control
        cboCountries.DataSource = ds.Tables("Countries")
        ' Must match the column name the countries query returns.
        cboCountries.DisplayMember = "Country"
    End Sub

    Private Sub FillComboBoxFromDataReader()
        Dim connection As New SqlConnection(SQL_CONNECTION)
        Dim cmd As New SqlCommand(SQL_COUNTRIES, connection)

        ' Open the connection
        connection.Open()
        Try
            ' Execute the command
            Dim reader As SqlDataReader = cmd.ExecuteReader()

            ' Iterate results
            Do While reader.Read() = True
                ' Items are appended and never cleared, so a second call lists every country again.
                cboCountries.Items.Add(reader.GetString(0))
            Loop

        Finally
            ' Closing the connection also releases the reader
            connection.Close()
        End Try
    End Sub

    ' Fill dataset with countries from the SQL database
    Public Function ListCountriesInDataSet() As DataSet
        ''ADO.NET
        Dim ds As New DataSet("ListOfCountries")
        Dim connection As SqlConnection

        Try
            ' Create, open and fill dataset
            connection = New SqlConnection(SQL_CONNECTION)
            Dim cmd As New SqlCommand(SQL_COUNTRIES, connection)
            connection.Open()
            ' The connection is already open, so Fill leaves it open; the Finally block is what
            ' closes it.
            Dim adapter As New SqlDataAdapter(cmd)
            ' Fill creates the "Countries" table named here, with columns taken from the query;
            ' FillComboBoxFromDataSet looks the table up by this name.
            adapter.Fill(ds, "Countries")
        Catch exp As SqlException
            MsgBox("Error " & exp.Number & ": " & exp.Message & _
                                " [" & exp.Source & "]")
        Finally
            ' Always close the connection
            connection.Close()
        End Try

        ' After a SqlException the returned data set may lack the Countries table.
        Return ds
    End Function

    Public Function ListSuppliersAndProducts() As DataSet
        Dim data As New DataSet
        Dim connection As SqlConnection
        Try
            'Populate the data set
            connection = New SqlConnection(SQL_CONNECTION)

            'Create the Command
            Dim cmdProducts As New SqlCommand(SQL_PRODUCTS, connection)
            Dim cmdSuppliers As New SqlCommand(SQL_SUPPLIERS, connection)
            connection.Open()

            ' Create an object of the SQLDataAdapter to retrieve the data from the table
            Dim adpSuppliers As New SqlDataAdapter(cmdSuppliers)
            Dim adpProducts As New SqlDataAdapter(cmdProducts)

            ''Fill the data set
            adpSuppliers.Fill(data, "Suppliers")
            ' Both tables must be filled before the relation below reads their SupplierID columns.
            ' Adding the relation also adds constraints, so a product whose SupplierID has no
            ' matching supplier makes Add throw.
            adpProducts.Fill(data, "Products")

            'Create the relation
            Dim relationSuppliersToProducts As DataRelation = _
                New DataRelation("SuppliersToProducts", _
                    data.Tables("Suppliers").Columns("SupplierID"), _
                      data.Tables("Products").Columns("SupplierID"))

            ' Add the relation to the dataset
            data.Relations.Add(relationSuppliersToProducts)
        Catch exp As SqlException
            MsgBox("Error " & exp.Number & ": " & exp.Message & _
                                    " [" & exp.Source & "]")
        Finally
            connection.Close()
        End Try

        Return data
    End Function

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

End Class
