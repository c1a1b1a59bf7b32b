' Stand-in for System.Data.OleDb, the OLE DB .NET provider, in the Visual Basic parts (032_WindowsApplication16): Mono's
' throws NotImplementedException (and the finalizer of a half-built object ends the process), and the OLE DB providers
' are Windows DLLs. Compiled as source into the part (<Compile Include="../../stubs/OleDb/OleDb.vb" />), where a type
' of the project's own sources takes precedence over System.Data's. Only the members the code calls: 032's designer
' builds an adapter with its four commands and never runs them. OleDb.cs is the same stand-in for the C# parts.
Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Public Property InsertCommand As OleDbCommand
        Public Property UpdateCommand As OleDbCommand
        Public Property DeleteCommand As OleDbCommand
    End Class

End Namespace
