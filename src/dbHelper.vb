' The application's data helper: runs one statement on the connection it is given.
Imports System.Data.SqlClient

Namespace Global.Melralin.Solutions.swdbhelper

    Public Class dbHelper

        ' Returns the open reader; the caller reads and closes it.
        Public Shared Function ExecuteReader(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As SqlDataReader
            Return CreateCommand(connection, commandType, commandText, commandParameters).ExecuteReader()
        End Function

        ' Returns the number of rows affected.
        Public Shared Function ExecuteNonQuery(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As Integer
            Using cmd As SqlCommand = CreateCommand(connection, commandType, commandText, commandParameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Shared Function CreateCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters As SqlParameter()) As SqlCommand
            Dim cmd As New SqlCommand(commandText, connection)
            cmd.CommandType = commandType
            If commandParameters IsNot Nothing Then cmd.Parameters.AddRange(commandParameters)
            Return cmd
        End Function

    End Class

End Namespace
