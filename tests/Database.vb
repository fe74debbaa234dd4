' Opens the library's connections the way the application does, against the SQL Server stand-in
' that the test command starts (SQLSERVER_PORT, default 14330, on this machine), and empties the
' tables a test names.
Imports System.Data.SqlClient

Public Module Database

    Public ReadOnly Property ConnectionString As String
        Get
            Dim server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "14330")
            Return "Data Source=" & server & ";Initial Catalog=" & swglobals.DBName & ";User ID=" & swglobals.DBUserId & ";Password=" & swglobals.DBPassword & ";Pooling=false"
        End Get
    End Property

    Public Sub Connect()
        If swglobals.gDBConnection1 IsNot Nothing AndAlso swglobals.gDBConnection1.State = ConnectionState.Open Then Return
        swglobals.gDBConnection1 = Open()
        swglobals.gDBConnection2 = Open()
        swglobals.gDBConnection3 = Open()
        swglobals.gDBConnection4 = Open()
        swglobals.gDBConnection5 = Open()
    End Sub

    Private Function Open() As SqlConnection
        Dim connection As New SqlConnection(ConnectionString)
        connection.Open()
        Return connection
    End Function

    ' Runs test set-up SQL on its own connection.
    Public Sub Exec(ByVal sql As String)
        Using connection As SqlConnection = Open(), cmd As New SqlCommand(sql, connection)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(ByVal sql As String) As Object
        Using connection As SqlConnection = Open(), cmd As New SqlCommand(sql, connection)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Clear(ByVal ParamArray tables As String())
        Connect()
        For Each table As String In tables
            Exec("delete from " & table)
        Next
    End Sub

End Module
