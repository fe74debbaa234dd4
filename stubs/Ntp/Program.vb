' NTP time server stand-in: the public time server the library's clock check asks can't be reached
' from here, so this one answers on this machine as an NTP server does (mode 4; the client's
' transmit time echoed as the originate time; its own receive and transmit times).
'
'   mono Ntp.exe [port] [offset file]
'   (defaults 123 and none). While the offset file exists, its number of seconds is added to this
'   server's clock, so a test can set the clock off.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Module Program

    Private ReadOnly NtpEpoch As New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Sub Main(ByVal args As String())
        Dim port As Integer = CInt(If(args.Length > 0, args(0), "123"))
        Dim offsetFile As String = If(args.Length > 1, args(1), Nothing)
        Using server As New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
            Console.WriteLine("NTP stand-in listening on 127.0.0.1:" & port)
            Do
                Dim client As New IPEndPoint(IPAddress.Any, 0)
                Dim request As Byte() = server.Receive(client)
                If request.Length < 48 Then Continue Do
                Dim now As DateTime = DateTime.UtcNow
                If offsetFile IsNot Nothing AndAlso File.Exists(offsetFile) Then now = now.AddSeconds(CDbl(File.ReadAllText(offsetFile).Trim()))
                Dim reply(47) As Byte
                reply(0) = CByte((request(0) And &H38) Or 4) ' leap 0, the client's version, mode 4 (server)
                reply(1) = 1                                  ' stratum 1
                Array.Copy(request, 40, reply, 24, 8)         ' originate = the client's transmit time
                WriteTimestamp(reply, 32, now)                ' receive time
                WriteTimestamp(reply, 40, now)                ' transmit time
                server.Send(reply, reply.Length, client)
            Loop
        End Using
    End Sub

    ' Seconds since 1900 and a fraction of 2^32, big-endian.
    Private Sub WriteTimestamp(ByVal packet As Byte(), ByVal offset As Integer, ByVal time As DateTime)
        Dim ticks As Long = (time - NtpEpoch).Ticks
        Dim seconds As UInteger = CUInt(ticks \ TimeSpan.TicksPerSecond)
        Dim fraction As UInteger = CUInt((ticks Mod TimeSpan.TicksPerSecond) * 4294967296L \ TimeSpan.TicksPerSecond)
        For i As Integer = 0 To 3
            packet(offset + i) = CByte((seconds >> (24 - 8 * i)) And &HFF)
            packet(offset + 4 + i) = CByte((fraction >> (24 - 8 * i)) And &HFF)
        Next
    End Sub

End Module
