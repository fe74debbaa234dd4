' Exercise-portal web API stand-in: the portal's HTTPS API can't be reached from here, so this
' server answers the calls the library makes, on this machine: the login (a plain sign-in stand-in
' that issues a token), then AddUser, GetUsers, AddClient and LogUserLink, which need that token as
' the bearer. It keeps the users and clients it is given and answers LogUserLink with a link for
' that user and client.
'
'   mono ExercisePortal.exe certificate.pfx [port]     (default port 443)
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

''' <summary>
''' Serves each TLS 1.2 connection on the loopback address on its own thread, reads one HTTP request
''' and answers it from in-memory dictionaries; any body naming a username and password gets a token
''' without the values being checked, and tokens are never removed, whatever expires_in says.
''' </summary>
Module Program

    Private _certificate As X509Certificate2
    Private ReadOnly Tokens As New ConcurrentDictionary(Of String, Boolean)
    Private ReadOnly Users As New ConcurrentDictionary(Of String, String)
    Private ReadOnly Clients As New ConcurrentDictionary(Of String, String)

    Sub Main(ByVal args As String())
        _certificate = New X509Certificate2(args(0), "")
        Dim port As Integer = CInt(If(args.Length > 1, args(1), "443"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Exercise-portal stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ' One request a connection (the reply closes it).
    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using tls As New SslStream(client.GetStream())
                tls.AuthenticateAsServer(_certificate, False, SslProtocols.Tls12, False)
                Dim requestLine As String = ReadLine(tls)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Do
                    Dim line As String = ReadLine(tls)
                    If line = "" Then Exit Do
                    Dim colon As Integer = line.IndexOf(":"c)
                    headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Loop
                If headers.ContainsKey("Expect") Then Send(tls, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim length As Integer = If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0)
                Dim body(length - 1) As Byte
                Dim done As Integer = 0
                While done < length
                    done += tls.Read(body, done, length - done)
                End While
                Dim status As Integer = 200
                Dim reply As String = Answer(requestLine.Split(" "c)(1), headers, Encoding.UTF8.GetString(body), status)
                Dim payload As Byte() = Encoding.UTF8.GetBytes(reply)
                Send(tls, "HTTP/1.1 " & status & " " & If(status = 200, "OK", "Error") & vbCrLf &
                          "Content-Type: application/json" & vbCrLf & "Content-Length: " & payload.Length & vbCrLf &
                          "Connection: close" & vbCrLf & vbCrLf)
                tls.Write(payload, 0, payload.Length)
            End Using
            client.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    Private Function Answer(ByVal target As String, ByVal headers As Dictionary(Of String, String), ByVal body As String, ByRef status As Integer) As String
        If target.StartsWith("/api/v4/Authentication/Login", StringComparison.OrdinalIgnoreCase) Then
            If Not body.Contains("""username""") OrElse Not body.Contains("""password""") Then
                status = 400
                Return "{""error"": ""username and password are required""}"
            End If
            Dim token As String = Guid.NewGuid().ToString("N")
            Tokens(token) = True
            Return "{""token"": """ & token & """, ""expires_in"": 3600}"
        End If
        Dim auth As String = Nothing
        headers.TryGetValue("Authorization", auth)
        If auth Is Nothing OrElse Not auth.StartsWith("Bearer ") OrElse Not Tokens.ContainsKey(auth.Substring(7)) Then
            status = 401
            Return "{""error"": ""a valid bearer token is required""}"
        End If
        Dim query As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If target.Contains("?") Then
            For Each pair As String In target.Substring(target.IndexOf("?"c) + 1).Split("&"c)
                Dim eq As Integer = pair.IndexOf("="c)
                If eq > 0 Then query(pair.Substring(0, eq)) = Uri.UnescapeDataString(pair.Substring(eq + 1))
            Next
        End If
        Dim value As Func(Of String, String) = Function(name) If(query.ContainsKey(name), query(name), "")
        Select Case value("action")
            Case "AddUser"
                Users(value("user_id")) = value("firstname") & " " & value("lastname")
                Return "{""status"": ""ok"", ""user_id"": """ & value("user_id") & """}"
            Case "GetUsers"
                Return "{""users"": [" & String.Join(", ", Users.Select(Function(u) "{""user_id"": """ & u.Key & """, ""name"": """ & u.Value & """}")) & "]}"
            Case "AddClient"
                If Not Users.ContainsKey(value("user_id")) Then
                    status = 404
                    Return "{""error"": ""unknown user""}"
                End If
                Clients(value("client_id")) = value("user_id")
                Return "{""status"": ""ok"", ""client_id"": """ & value("client_id") & """}"
            Case "LogUserLink"
                Dim owner As String = Nothing
                If Not Users.ContainsKey(value("user_id")) OrElse Not Clients.TryGetValue(value("client_id"), owner) Then
                    status = 404
                    Return "{""error"": ""unknown user or client""}"
                End If
                Return "{""url"": ""https://v4.api.physiotec.ca/link/" & value("user_id") & "/" & value("client_id") & "?page=" & value("page") & "&key=" & Guid.NewGuid().ToString("N") & """}"
            Case Else
                status = 400
                Return "{""error"": ""unknown action""}"
        End Select
    End Function

    Private Function ReadLine(ByVal stream As Stream) As String
        Dim line As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 OrElse b = 10 Then Exit Do
            If b <> 13 Then line.Append(ChrW(b))
        Loop
        Return line.ToString()
    End Function

    Private Sub Send(ByVal stream As Stream, ByVal text As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(data, 0, data.Length)
    End Sub

End Module
