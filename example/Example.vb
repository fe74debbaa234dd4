' Connects the library the way the application does, then runs a few of the jobs a user meets
' first and prints what they return from the database.
'   Example.exe [server]   (or SWGLOBALS_SERVER; default 127.0.0.1,14330)
Imports System.Data.SqlClient
Imports Melralin.Solutions.globals

Module Example

    Sub Main(ByVal args As String())
        ' The command-line argument wins over SWGLOBALS_SERVER, which wins over the default; the
        ' comma form names a host and port.
        swglobals.gsDBServer = If(args.Length > 0, args(0), If(Environment.GetEnvironmentVariable("SWGLOBALS_SERVER"), "127.0.0.1,14330"))
        Dim connectionString As String = "Data Source=" & swglobals.gsDBServer & ";Initial Catalog=" & swglobals.DBName &
                                          ";User ID=" & swglobals.DBUserId & ";Password=" & swglobals.DBPassword
        ' The library's routines use these shared connections, so each must be open before any
        ' call below.
        swglobals.gDBConnection1 = Open(connectionString)
        swglobals.gDBConnection2 = Open(connectionString)
        swglobals.gDBConnection3 = Open(connectionString)
        swglobals.gDBConnection4 = Open(connectionString)
        swglobals.gDBConnection5 = Open(connectionString)

        ' The lists must be loaded before ComboBoxValues is read; empty descriptions are skipped,
        ' as the picker dialog does.
        swglobals.LoadComboBoxValues()
        Console.WriteLine("Providers: " & String.Join("; ", swglobals.ComboBoxValues(5).Description.Where(Function(d) d <> "")))
        Console.WriteLine("Insurance: " & String.Join("; ", swglobals.ComboBoxValues(7).Description.Where(Function(d) d <> "")))

        Dim balance As Decimal, pastDue As String = ""
        swglobals.CalculateCurrentBalance(1, balance, pastDue)
        ' A negative balance is owed and a positive one is credit; pastDue stays empty when the
        ' balance is zero.
        Console.WriteLine("Patient 1 balance: " & balance.ToString("0.00") & If(pastDue <> "", " (since " & pastDue & ")", ""))

        For Each complaint As swglobals.structPatientCompliants In swglobals.PatientComplaintsPopulate(1, 1, 1)
            ' FullText's line breaks become semicolons so each complaint prints on one line.
            Console.WriteLine("Complaint, " & complaint.ComplaintArea & ": " & complaint.FullText.Replace(vbCrLf, "; "))
        Next
    End Sub

    Private Function Open(ByVal connectionString As String) As SqlConnection
        Dim connection As New SqlConnection(connectionString)
        connection.Open()
        Return connection
    End Function

End Module
