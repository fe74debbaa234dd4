' SQL Server stand-in. SQL Server can't be had on these machines, so this small server speaks SQL
' Server's protocol (TDS 7.4, no encryption) to the library's SqlClient and hands the work to
' PostgreSQL: control flow runs here (Batch.vb), queries are translated (Translator.vb), and SQL
' Server's own built-ins that PostgreSQL lacks are created from builtins.sql at start.
' It covers what the library sends, no more.
'
'   mono SqlServer.exe [port] [PostgreSQL connection string]
'   (or SQLSERVER_PORT and SQLSERVER_PG; defaults 14330 and the swglobals database on this machine)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Npgsql

Module Program

    Private _pgConnection As String
    Private ReadOnly ServerName As String = Environment.MachineName.ToUpperInvariant()

    Sub Main(ByVal args As String())
        Dim port As Integer = CInt(If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), "14330")))
        _pgConnection = If(args.Length > 1, args(1), If(Environment.GetEnvironmentVariable("SQLSERVER_PG"), "Host=127.0.0.1;Username=swglobals;Password=swglobals;Database=swglobals"))
        Using pg As NpgsqlConnection = OpenPostgres()
            Using cmd As New NpgsqlCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "builtins.sql")), pg)
                cmd.ExecuteNonQuery()
            End Using
            pg.ReloadTypes()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Function OpenPostgres() As NpgsqlConnection
        Dim pg As New NpgsqlConnection(_pgConnection)
        pg.Open()
        Using cmd As New NpgsqlCommand("SET DateStyle = 'ISO, MDY'; SET search_path = public, dbo", pg)
            cmd.ExecuteNonQuery()
        End Using
        Return pg
    End Function

    ' One client connection, with its own PostgreSQL connection.
    Private Sub Serve(ByVal client As TcpClient)
        Dim pg As NpgsqlConnection = Nothing
        Dim database As String = ""
        Try
            Using client
                client.NoDelay = True
                Dim tds As New TdsStream(client.GetStream())
                Do
                    Dim type As Byte
                    Dim message As Byte() = tds.ReadMessage(type)
                    If message Is Nothing Then Exit Do
                    Dim out As New TokenWriter
                    Select Case type
                        Case &H12 ' PRELOGIN
                            tds.SendMessage(4, PreloginResponse())
                            Continue Do
                        Case &H10 ' LOGIN7
                            ' Any login is accepted here: the user name and password are not
                            ' checked. The database name is only echoed back, not opened or
                            ' checked for existence as SQL Server would.
                            Dim login As New TokenReader(message, 0)
                            login.Position = 68
                            Dim dbOffset As Integer = login.UShort16()
                            Dim dbLength As Integer = login.UShort16()
                            database = New TokenReader(message, dbOffset).Ucs2(dbLength)
                            pg = OpenPostgres()
                            out.EnvChange(1, database, "")
                            Dim ack As New TokenWriter
                            ack.Bytes(1, &H74, 0, 0, 4)
                            ack.BVarchar("SQL Server stand-in")
                            ack.Bytes(15, 0, 7, &HD0)
                            Dim collation As New TokenWriter
                            collation.Bytes(7, 5)
                            collation.Bytes(TokenWriter.Collation)
                            collation.Bytes(0)
                            out.Sized(&HE3, collation)
                            out.Sized(&HAD, ack)
                            out.EnvChange(4, tds.PacketSize.ToString(), tds.PacketSize.ToString())
                            out.Done(&HFD, 0, 0, 0)
                        Case &H1 ' SQL batch
                            Dim reader As New TokenReader(message, 0)
                            reader.Position = reader.Int32()
                            Dim text As String = Encoding.Unicode.GetString(message, reader.Position, message.Length - reader.Position)
                            Call New Batch(pg, out, False, ServerName, database).Run(text)
                            out.Done(&HFD, 0, 0, 0)
                        Case &H3 ' RPC: sp_executesql
                            RunRpc(message, pg, out, database)
                        Case &H6 ' attention
                            out.Done(&HFD, &H20, 0, 0)
                        Case Else
                            out.ErrorToken(50000, "Request type " & type & " is not supported by the stand-in.", ServerName)
                            out.Done(&HFD, 2, 0, 0)
                    End Select
                    tds.SendMessage(4, out.ToArray())
                Loop
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("Connection closed: " & ex.Message)
        Finally
            If pg IsNot Nothing Then pg.Dispose()
        End Try
    End Sub

    Private Sub RunRpc(ByVal message As Byte(), ByVal pg As NpgsqlConnection, ByVal out As TokenWriter, ByVal database As String)
        Dim reader As New TokenReader(message, 0)
        reader.Position = reader.Int32()
        Dim nameLength As Integer = reader.UShort16()
        Dim procId As Integer = If(nameLength = &HFFFF, reader.UShort16(), -1)
        Dim procName As String = If(nameLength = &HFFFF, "", reader.Ucs2(nameLength))
        reader.UShort16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While Not reader.AtEnd
            Dim name As String = reader.Ucs2(reader.Byte8())
            reader.Byte8()
            values.Add(New KeyValuePair(Of String, Object)(name, reader.TypedValue()))
        End While
        ' Only sp_executesql is run; any other procedure gets error 2812 here, even one SQL Server
        ' has.
        If procId <> 10 AndAlso Not procName.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            out.ErrorToken(2812, "Could not find stored procedure '" & procName & "'.", ServerName)
            out.Done(&HFD, 2, 0, 0)
            Return
        End If
        Dim batch As New Batch(pg, out, True, ServerName, database)
        ' The parameter list in the second argument is skipped, so each parameter takes the type
        ' of the value sent rather than its declared type as in SQL Server.
        For Each p As KeyValuePair(Of String, Object) In values.Skip(2)
            batch.AddParameter(p.Key, p.Value)
        Next
        batch.Run(CStr(values(0).Value))
        out.Bytes(&H79, 0, 0, 0, 0)
        out.Done(&HFE, 0, 0, 0)
    End Sub

    ' Version 15.0.2000, encryption not supported, no MARS.
    Private Function PreloginResponse() As Byte()
        Return New Byte() {
            0, 0, 26, 0, 6,
            1, 0, 32, 0, 1,
            2, 0, 33, 0, 1,
            3, 0, 34, 0, 0,
            4, 0, 34, 0, 1,
            &HFF,
            15, 0, 7, &HD0, 0, 0,
            2,
            0,
            0}
    End Function

End Module
