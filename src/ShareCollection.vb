' The folders this machine shares, read from the Samba configuration, and the mapping of a local
' path under one of them to its \\server\share\... form.
Imports System.IO

Namespace Global.Melralin.Solutions.sharplibrary

    Public Class ShareCollection

        ' The configuration that names the shares ([share] sections with a "path =" line).
        Public Shared ConfigFile As String = "/etc/samba/smb.conf"

        ' A path under no share comes back unchanged; under several, the deepest share wins.
        Public Shared Function PathToUnc(ByVal localPath As String) As String
            Dim bestShare As String = Nothing
            Dim bestPath As String = ""
            Dim normalised As String = localPath.Replace("\"c, "/"c)
            For Each share As KeyValuePair(Of String, String) In ReadShares()
                Dim root As String = share.Value.TrimEnd("/"c, "\"c)
                If root.Length > bestPath.Length AndAlso (String.Equals(normalised, root, StringComparison.OrdinalIgnoreCase) OrElse normalised.StartsWith(root & "/", StringComparison.OrdinalIgnoreCase)) Then
                    bestShare = share.Key
                    bestPath = root
                End If
            Next
            If bestShare Is Nothing Then Return localPath
            Return "\\" & Environment.MachineName & "\" & bestShare & localPath.Substring(bestPath.Length).Replace("/"c, "\"c)
        End Function

        Private Shared Function ReadShares() As List(Of KeyValuePair(Of String, String))
            Dim shares As New List(Of KeyValuePair(Of String, String))
            If Not File.Exists(ConfigFile) Then Return shares
            Dim section As String = ""
            For Each rawLine As String In File.ReadAllLines(ConfigFile)
                Dim line As String = rawLine.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    section = line.Substring(1, line.Length - 2).Trim()
                ElseIf line.StartsWith("path", StringComparison.OrdinalIgnoreCase) AndAlso line.Contains("=") AndAlso section <> "" AndAlso Not String.Equals(section, "global", StringComparison.OrdinalIgnoreCase) Then
                    shares.Add(New KeyValuePair(Of String, String)(section, line.Substring(line.IndexOf("="c) + 1).Trim()))
                End If
            Next
            Return shares
        End Function

    End Class

End Namespace
