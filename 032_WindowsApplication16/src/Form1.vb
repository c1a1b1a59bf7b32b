Imports System.Data.SqlClient

Public Class Form1

    '-----------------------------------
    ' create a constant to store the SQL to return the countries from the Suppliers table
    Private Const SQL_CONNECTION As String = "Data Source=localhost;Initial Catalog=Northwind;User ID=sa;"
    Private Const SQL_COUNTRIES As String = "SELECT DISTINCT Suppliers.Country FROM Suppliers"
    Private Const SQL_PRODUCTS As String = "SELECT * FROM Products"
    Private Const SQL_SUPPLIERS As String = "SELECT * FROM Suppliers"

    '---------------------
    Private Sub FillComboBoxFromDataSet()


        '// **** listing 10_3
        Dim ds As DataSet

        '// create a DataSet, then execute the function that returns a DataSet of the countries from Suppliers table
        ds = Me.ListCountriesInDataSet
        ' '' bind the dataset to the combo box: here set the data source as the Countries DataTable object
        cboCountries.DataSource = ds.Tables("Countries")
        '' set the DisplayMember property to the column in the table to be used as text items in the combo box
        cboCountries.DisplayMember = "Country"


    End Sub


    '---------------------
    Private Sub FillComboBoxFromDataReader()

        Dim cnNwind As New SqlConnection(SQL_CONNECTION)
        Dim drNwind As SqlDataReader
        Dim cmd As New SqlCommand(SQL_COUNTRIES, cnNwind)

        cnNwind.Open()
        Try
            drNwind = cmd.ExecuteReader
            While drNwind.Read
                ' Items are appended, so each run adds all the countries again. GetString needs a
                ' non-NULL value.
                cboCountries.Items.Add(drNwind.GetString(0))
            End While
        Finally
            cnNwind.Close()
        End Try

    End Sub

    '// *** listing 10_3
    '// function that returns a DataSet of countries from Suppliers table
    Public Function ListCountriesInDataSet() As DataSet

        Dim dsNwind As New DataSet("ListOfCountries")
        Dim cnNwind As SqlConnection

        Try
            '// necessary to connect and create data adapter
            cnNwind = New SqlConnection(SQL_CONNECTION)
            Dim cmd As New SqlCommand(SQL_COUNTRIES, cnNwind)
            ' Fill leaves an already open connection open, so the Finally block has to close it.
            cnNwind.Open()
            Dim da As New SqlDataAdapter(cmd)

            '// from a DataAdapter, add data to a DataSet
            '// add the data in DataAdapter to the table "Countries" in the DataSet
            da.Fill(dsNwind, "Countries")

            '// generic error reporting
        Catch ex As SqlException
            MsgBox(("Error " & ex.Number & ": " & ex.Message + " [" + ex.Source + "]"))
        Finally
            '// always close the connection
            cnNwind.Close()
        End Try
        ' After a caught SqlException the DataSet has no Countries table, so callers get Nothing
        ' from Tables("Countries").
        Return dsNwind
    End Function

    '// *** listing 10_4
    '// function that returns a DataSet
    '// containing the Products and Suppliers tables
    Public Function ListSuppliersAndProducts() As DataSet
        Dim dsNwind As New DataSet
        Dim cnNwind As SqlConnection

        ' Adding the relation also adds a constraint, so every non-null Products.SupplierID must
        ' match a Suppliers row. That failure is not a SqlException and is not caught here.
        Try
            cnNwind = New SqlConnection(SQL_CONNECTION)
            ' The variable names are crossed with their queries. cmdSuppliers holds SQL_PRODUCTS
            ' and cmdProducts holds SQL_SUPPLIERS, and the adapters below pair them crosswise, so
            ' each table still gets its own rows.
            Dim cmdSuppliers As New SqlCommand(SQL_PRODUCTS, _
                                                    cnNwind)
            Dim cmdProducts As New SqlCommand(SQL_SUPPLIERS, _
                                                    cnNwind)

            cnNwind.Open()

            '' with DataAdapter
            Dim daSuppliers As New SqlDataAdapter(cmdProducts)
            Dim daProducts As New SqlDataAdapter(cmdSuppliers)


            '// fill the DataSet with the Suppliers table
            daSuppliers.Fill(dsNwind, "Suppliers")
            '// fill the DataSet with the Products table
            daProducts.Fill(dsNwind, "Products")

            '// add a relation to the DataSet
            Dim dRelSuppPdc As New DataRelation("SuppliersToProducts", _
                                                dsNwind.Tables("Suppliers").Columns("SupplierID"), _
                                                dsNwind.Tables("Products").Columns("SupplierID") _
                                               )
            '// add the relation to the DataSet
            dsNwind.Relations.Add(dRelSuppPdc)

            '// generic error reporting
        Catch ex As SqlException
            MsgBox(("Error " & ex.Number & ": " & ex.Message + " [" + ex.Source + "]"))
        Finally
            '// always close the connection
            cnNwind.Close()
        End Try
        '// return the DataSet
        Return dsNwind

    End Function

    '// *** listing 10_3
    '// handler for a button click
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.FillComboBoxFromDataReader()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '// bind the DataGrid to the DataSet returned by the function
        DataGrid1.DataSource = ListSuppliersAndProducts
    End Sub

    '// *** listing 10_5
    '// fill a DataView using a filter on a DataTable in a DataSet
    Private Sub btnDataView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDataView.Click
        ' The filter matches countries that start with the typed text. Quotes are doubled, so O'Ne
        ' gives "Country Like 'O''Ne*'". Empty text matches every non-null country.
        Dim dvSuppliers As DataView
        Dim dsSuppliers As DataSet
        Dim strCountry As String

        '// get a String with the name of the selected country
        strCountry = cboCountries.Text.ToString
        ' '' create a DataSet with a Load function
        dsSuppliers = Me.ListSuppliersAndProducts

        '// create a DataView with the suppliers in the dataset
        dvSuppliers = New DataView(dsSuppliers.Tables("Suppliers"))
        '// with a filter with the selected country
        dvSuppliers.RowFilter = "Country Like '" + strCountry.Replace("'", "''") + "*'"
        '// sort to improve the look
        dvSuppliers.Sort = "CompanyName ASC"
        '// bind the datagrid to the dataview
        DataGrid1.DataSource = dvSuppliers
    End Sub

    '// ==============================================
    '// *** listing 10_6a
    '// update the data in the DataSet into the database 
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim cmdNwnd As SqlCommandBuilder    '// Declare a SqlCommandBuilder

        '// Declare a Connection to the database
        Dim cnNwnd As SqlConnection
        cnNwnd = New SqlConnection(SQL_CONNECTION)
        '// grab the DataSet from the DataGrid
        Dim dsNwnd As DataSet
        dsNwnd = TryCast(DataGrid1.DataSource, DataSet)
        ' After btnDataView the grid holds a DataView, not a DataSet, so the cast gives Nothing
        ' and no changes are written.
        If dsNwnd Is Nothing Then Exit Sub

        '// Create SqlCommand objects for each SQL statement
        Dim cmdPdct As New SqlCommand(SQL_PRODUCTS, cnNwnd)
        Dim cmdSupp As New SqlCommand(SQL_SUPPLIERS, cnNwnd)

        '// create SqlDataAdapter objects
        Dim daProducts As New SqlDataAdapter
        Dim daSuppliers As New SqlDataAdapter

        '// Assign each SqlCommand to the SelectCommand property of its DataAdapter
        daProducts.SelectCommand = cmdPdct
        daSuppliers.SelectCommand = cmdSupp

        '// Create a SqlCommandBuilders and for each dataset table needing updates
        cmdNwnd = New SqlCommandBuilder(daProducts)
        ' Each builder derives insert, update and delete commands from its adapter's SELECT, which
        ' must return the table's primary key.
        Dim cmdNwnd2 As New SqlCommandBuilder(daSuppliers)


        '// update changes in the DataSet to the data base
        daProducts.Update(dsNwnd, "Products")
        daSuppliers.Update(dsNwnd, "Suppliers")
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
