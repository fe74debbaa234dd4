' Refreshes three cached lookup lists for lab orders, order items and allergy medications, opens
' an external education web page for the selected grid row and logs that launch, puts an info icon
' in grids, and checks the local clock against an NTP time server. Each reload sub empties one
' slot of the shared ComboBoxValues table and then refills it through SelectComboBoxValuesWhere.
' The clock check runs CheckIfSync, then getTime, which builds its request with MakePacket and
' decodes the reply with RawToDateTime. Every call in that chain must get the same tickspersecond
' and epoch, or the encoded and decoded times will disagree.
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Net


Imports melralin.solutions.swdbhelper.dbHelper


Partial Public Class swglobals

    ''' <summary>
    ''' Fills slot 41 from patient_orders rows whose patient_id is 0, newest create_dt first, with
    ''' numeric codes taken from patient_order_id.
    ''' </summary>
    Public Shared Sub ReLoadPatientLabs()
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        Dim sTableName As String

        nKey = 41
        sCodeColumn = "patient_order_id"
        sDescriptionColumn = "order_type"
        AlternateName = "order_type"
        sTableName = "patient_orders"

        ' Array.Clear resets every element to Nothing or zero but keeps the array's length, so
        ' entries from an earlier, longer load cannot outlive a reload that returns fewer rows.
        ComboBoxValues(nKey).Description.Clear(ComboBoxValues(nKey).Description, 0, ComboBoxValues(nKey).Description.Length)
        ComboBoxValues(nKey).nCodeValue.Clear(ComboBoxValues(nKey).nCodeValue, 0, ComboBoxValues(nKey).nCodeValue.Length)
        ComboBoxValues(nKey).sCodeValue.Clear(ComboBoxValues(nKey).sCodeValue, 0, ComboBoxValues(nKey).sCodeValue.Length)

        SelectComboBoxValuesWhere(nKey, sTableName, sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " patient_id = 0 ", "create_dt desc")
    End Sub

    ''' <summary>
    ''' Fills slot 42 with the items of a single order, sorted by description.
    ''' </summary>
    Public Shared Sub ReLoadPatientLabsItems(ByVal PatientOrderId As String)
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        Dim sTableName As String
        Dim nOrderId As Long


        ' Assigning the number 0 to the String parameter turns an empty id into "0".
        If PatientOrderId = "" Then
            ' Pass a numeric value
            PatientOrderId = 0
        End If

        ' Any text that Long.TryParse rejects, such as "12a", is replaced with "0", so only
        ' parseable numbers reach the concatenated filter below.
        If Not Long.TryParse(PatientOrderId, nOrderId) Then
            PatientOrderId = "0"
        End If

        nKey = 42

        sCodeColumn = "order_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        sTableName = "patient_orders"

        ComboBoxValues(nKey).Description.Clear(ComboBoxValues(nKey).Description, 0, ComboBoxValues(nKey).Description.Length)
        ComboBoxValues(nKey).nCodeValue.Clear(ComboBoxValues(nKey).nCodeValue, 0, ComboBoxValues(nKey).nCodeValue.Length)
        ComboBoxValues(nKey).sCodeValue.Clear(ComboBoxValues(nKey).sCodeValue, 0, ComboBoxValues(nKey).sCodeValue.Length)

        SelectComboBoxValuesWhere(nKey, sTableName, sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " and patient_order_id = " & PatientOrderId, "description")
    End Sub

    ''' <summary>
    ''' Fills slot 43 with string codes, using medication as both code and description, with no
    ''' filter and sorted by medication.
    ''' </summary>
    Public Shared Sub ReLoadAllergyCategories()
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        Dim sTableName As String

        nKey = 43
        sCodeColumn = "medication"
        sDescriptionColumn = "medication"
        AlternateName = "medication"
        sTableName = "patient_medication_allergy"

        ComboBoxValues(nKey).Description.Clear(ComboBoxValues(nKey).Description, 0, ComboBoxValues(nKey).Description.Length)
        ComboBoxValues(nKey).nCodeValue.Clear(ComboBoxValues(nKey).nCodeValue, 0, ComboBoxValues(nKey).nCodeValue.Length)
        ComboBoxValues(nKey).sCodeValue.Clear(ComboBoxValues(nKey).sCodeValue, 0, ComboBoxValues(nKey).sCodeValue.Length)

        SelectComboBoxValuesWhere(nKey, sTableName, sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "", "medication")
    End Sub

    ''' <summary>
    ''' Opens the education link for the selected row of fg, where type 0 means diagnosis, 1 means
    ''' medication and 2 means lab, and writes a patient_education history row.
    ''' </summary>
    Public Shared Sub LaunchMedline(ByVal type As Integer, fg As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim sICD As String = ""
        Dim sPage As String
        Dim rdr As SqlDataReader
        Dim sSQL As String
        Dim arLaunchPath As ArrayList
        Dim arAppendToURL As ArrayList
        Dim arEduId As ArrayList
        Dim nEducId As Integer
        Dim sAppendToUrl As String = ""
        Dim sLoincCode As String = ""
        Dim sHistorySQL As String
        Dim sDescr As String = ""
        Dim nKey As Integer

        arLaunchPath = New ArrayList
        arAppendToURL = New ArrayList
        arEduId = New ArrayList

        sPage = ""

        arLaunchPath.Clear()
        arAppendToURL.Clear()

        ' Several active external rows may come back, but only the first one read is used.
        sSQL = "select launch_path, append_to_url, education_id from education where status='Active' and external_source='Y' "

        rdr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While rdr.Read()
            arLaunchPath.Add(sNullToEmpty(rdr.Item("launch_path")))
            arAppendToURL.Add(sNullToEmpty(rdr.Item("append_to_url")))
            arEduId.Add(intNullToEmpty(rdr.Item("education_id")))
        Loop
        rdr.Close()

        ' With no matching row, Item(0) throws, so at least one active external education row must
        ' exist.
        sPage = arLaunchPath.Item(0)

        sAppendToUrl = arAppendToURL.Item(0)
        nEducId = arEduId.Item(0)


        If sPage <> "" Then
            ' diagnoses icd
            If type = 0 Then
                ' Row 0 is the header. If no data row is selected, the bare launch path still
                ' opens and the history row is written with an empty description.
                If fg.Row > 0 Then
                    sPage = sPage + "?mainSearchCriteria.v.cs=2.16.840.1.113883.6.103&mainSearchCriteria.v.c="
                    ' The code is read from RowSel, not from Row, so with a range selection it
                    ' comes from the selection's end row.
                    sICD = fg(fg.RowSel, "code")
                    sPage = sPage + sICD
                    sDescr = "ICD: " & sICD

                End If
                ' medications -- RXNORM or NDC
            ElseIf type = 1 Then
                If fg.Row > 0 Then
                    sPage = sPage + "?mainSearchCriteria.v.cs=2.16.840.1.113883.6.69&mainSearchCriteria.v.c="

                    ' A grid without an "ndc" column throws when indexed and falls back to "code".
                    ' An empty ndc cell uses rxcui instead.
                    Try
                        If fg(fg.RowSel, "ndc") <> "" Then
                            sICD = fg(fg.RowSel, "ndc")
                        Else
                            sICD = fg(fg.RowSel, "rxcui")
                        End If
                    Catch
                        sICD = fg(fg.RowSel, "code")
                    End Try
                    sPage = sPage + sICD

                    ' The label reads "NDC Code" even when the value came from rxcui or code.
                    sDescr = "NDC Code: " & sICD
                End If
                ' Labs -- LOINC
            ElseIf type = 2 Then
                If fg.Row > 0 Then
                    sPage = sPage + "?mainSearchCriteria.v.cs=2.16.840.1.113883.6.1&mainSearchCriteria.v.c="

                    ' Grids without a loinc_code column use their "code" column instead.
                    Try
                        sLoincCode = fg(fg.RowSel, "loinc_code")
                    Catch
                        sLoincCode = fg(fg.RowSel, "code")

                    End Try
                    sPage = sPage + sLoincCode
                    sDescr = "LOINC: " & sLoincCode
                End If
            End If

            If sAppendToUrl <> "" Then
                sPage = sPage + sAppendToUrl
            End If
            ' Process.Start hands the URL to the shell, which opens the default browser.
            System.Diagnostics.Process.Start(sPage)

            nKey = GetKey("patient_education", "patient_education_id")


            ' Single quotes in the description are doubled so they stay inside the SQL literal.
            ' create_dt comes from the database's dbo.offsetdate with gTimeOffset.
            sHistorySQL = "insert into patient_education " & _
                            "(patient_id, patient_education_id, education_id, description, create_dt) " & _
                            "values (" & gnCurrentPatientId.ToString & ", " & nKey.ToString & ", " & nEducId.ToString & ",'" & sDescr.Replace("'", "''") & "', dbo.offsetdate(" & gTimeOffset.ToString & "))"

            swdbhelper.dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sHistorySQL)

        End If

        sPage = ""
        sAppendToUrl = ""
    End Sub 'LaunchMedline

    ''' <summary>
    ''' Same as the overload below, but it uses the shared gInfoIcon and a 43-pixel column instead
    ''' of 49.
    ''' </summary>
    Public Shared Sub GetImagesForInfoIcon(ByRef fg As C1.Win.C1FlexGrid.C1FlexGrid)

        Dim fgcolInfo As C1.Win.C1FlexGrid.Column = fg.Cols("info")

        fgcolInfo.Width = 43

        fgcolInfo.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.Scale
        fgcolInfo.UserData = ""

        ' Any error while setting images is swallowed, and rows already done keep their icon.
        Try
            For Each Row As C1.Win.C1FlexGrid.Row In fg.Rows
                ' Skips index 0, which assumes exactly one fixed header row.
                If Row.Index > 0 Then
                    fg.SetCellImage(Row.Index, fgcolInfo.Index, gInfoIcon)
                End If
            Next
        Catch
        End Try

    End Sub

    Public Shared Sub GetImagesForInfoIcon(ByRef fg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal InfoIcon As System.Drawing.Bitmap)

        Dim fgcolInfo As C1.Win.C1FlexGrid.Column = fg.Cols("info")

        fgcolInfo.Width = 49

        fgcolInfo.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.Scale
        fgcolInfo.UserData = ""

        Try
            For Each Row As C1.Win.C1FlexGrid.Row In fg.Rows
                If Row.Index > 0 Then
                    fg.SetCellImage(Row.Index, fgcolInfo.Index, InfoIcon)
                End If
            Next
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Sends one SNTP request to the first resolved address on UDP port 123 and returns the
    ''' server's transmit time, or epoch on a receive timeout.
    ''' </summary>
    Public Shared Function getTime(ByVal nistServerUrl As String, ByVal tickspersecond As Long, ByVal epoch As System.DateTime) As DateTime
        ' dotNet syncing to nist

        Dim nistIpAddresses As IPAddress()
        ' 48 bytes is the size of a basic NTP packet.
        Dim packet(47) As Byte
        Dim result As New DateTime()


        nistIpAddresses = Dns.GetHostEntry(nistServerUrl).AddressList
        Dim endPoint As New IPEndPoint(nistIpAddresses(0), 123)

        Dim ntpSocket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        ' This decodes the still-empty buffer, so a zero value gives epoch itself, which is what a
        ' timeout returns.
        result = RawToDateTime(packet, 24, tickspersecond, epoch)
        ntpSocket.ReceiveTimeout = 2000 ' 2 seconds timeout, when no data will be returned, just return empty

        ' Connect on a UDP socket only fixes the default remote endpoint for Send and Receive.
        ntpSocket.Connect(endPoint)
        ntpSocket.Send(MakePacket(tickspersecond, epoch))
        Try
            ntpSocket.Receive(packet)
        Catch ex As Exception
            ntpSocket.Shutdown(SocketShutdown.Both)
            ntpSocket.Close()
            Return result
        End Try
        ' Offset 40 holds the server's transmit timestamp.
        result = RawToDateTime(packet, 40, tickspersecond, epoch)
        ntpSocket.Shutdown(SocketShutdown.Both)
        ntpSocket.Close()

        Return result


    End Function

    ''' <summary>
    ''' Decodes a big-endian 32.32 fixed-point timestamp. For example, seconds bytes 00 00 00 01 and
    ''' fraction bytes 80 00 00 00 with 10,000,000 ticks per second give 1 s + 5,000,000 ticks after
    ''' epoch.
    ''' </summary>
    Public Shared Function RawToDateTime(ByVal arraySource() As Byte, ByVal startIdx As Integer, ByVal tickspersecond As Long, ByVal epoch As DateTime) As DateTime
        Dim integersection As ULong = 0
        Dim partitionIntArray As Byte() = New Byte(7) {}

        Dim idx As Integer
        For idx = 0 To 3
            ' Reversing the four bytes into the low end of an 8-byte array lets BitConverter read
            ' them as little-endian.
            partitionIntArray(3 - idx) = arraySource(startIdx + idx)

        Next

        integersection = BitConverter.ToUInt64(partitionIntArray, 0)

        'retrieve floating point
        Dim maskedsection As ULong = 0
        Dim partitionMaskedArray As Byte() = New Byte(7) {}

        For idx = 4 To 7
            partitionMaskedArray(7 - idx) = arraySource(startIdx + idx)
        Next

        maskedsection = BitConverter.ToUInt64(partitionMaskedArray, 0)

        ' ULong times Long widens to Decimal in VB, so the products cannot overflow before Convert
        ' rounds the result back to whole ticks.
        Dim totalTicks As ULong = Convert.ToUInt64((integersection * tickspersecond) + ((maskedsection * tickspersecond) / 4294967296))

        Return epoch + TimeSpan.FromTicks(Convert.ToInt64(totalTicks))

    End Function

    ''' <summary>
    ''' Builds a client request whose transmit timestamp at bytes 40–47 is the current UTC time
    ''' since epoch.
    ''' </summary>
    Public Shared Function MakePacket(ByVal ticksPersecond As Long, ByVal epoch As DateTime) As Byte()
        Dim packet As Byte() = New Byte(47) {}
        packet(0) = &H1B ' LI = 0, VN = 3, MODE = 3

        ' An epoch later than now gives negative ticks and makes Convert.ToUInt64 throw.
        Dim currentTicks As ULong = Convert.ToUInt64((DateTime.Now.ToUniversalTime() - epoch).Ticks)

        Dim integerPortion As ULong = currentTicks \ CULng(ticksPersecond)
        ' Scales the leftover ticks to 1/2^32 second. For example, 2,500,000 ticks at 10,000,000
        ' per second gives 1,073,741,824, which is 0x40000000.
        Dim maskedPortion As ULong = Convert.ToUInt64(((currentTicks Mod ticksPersecond) * 4294967296) / (ticksPersecond))

        Dim integerPortionBytes As Byte() = BitConverter.GetBytes(integerPortion)
        Dim maskedPortionBytes As Byte() = BitConverter.GetBytes(maskedPortion)

        Dim idx As Integer
        ' Writes the low four little-endian bytes in reverse, making them big-endian. Whole
        ' seconds above 32 bits are dropped.
        For idx = 3 To 0 Step -1
            packet(40 + idx) = integerPortionBytes(3 - idx)

        Next

        For idx = 7 To 4 Step -1
            packet(40 + idx) = maskedPortionBytes(7 - idx)

        Next

        Return packet
    End Function

    ''' <summary>
    ''' True when the two times differ by at most 0.99 s. For example, 1.2 s apart gives False.
    ''' </summary>
    Public Shared Function LocalInSynch(ByVal _timeLocal As DateTime, ByVal _timeNist As DateTime) As Boolean
        Dim diff As Double = Math.Abs(_timeLocal.Subtract(_timeNist).TotalSeconds)
        If diff > 0.99 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Style 108 gives hh:mi:ss. The last row read wins, and "" comes back when there are no rows.
    ''' </summary>
    Public Shared Function GetServerTime() As String
        Dim rdr As SqlDataReader
        Dim sResult As String = ""

        Dim sSQL As String = "SELECT CONVERT(VARCHAR(8), dbo.offsetdate(" & gTimeOffset.ToString & "),108) AS HourMinuteSecond "
        rdr = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While rdr.Read
            sResult = sNullToEmpty(rdr.Item(0))

        Loop
        rdr.Close()

        Return sResult
    End Function 'GetServerTime

    Public Shared Function CheckIfSync(ByVal tickspersecond As Long, ByVal epoch As DateTime) As Boolean
        Dim timeserver As String
        timeserver = GetServerTime()

        ' Formatting to whole seconds drops the fraction of a second.
        Dim local As String = Now.ToString("MM/dd/yyyy HH:mm:ss")

        Dim tsDifference As TimeSpan
        Dim maxOffset As TimeSpan
        Dim minOffset As TimeSpan

        ' This is UTC minus local time. In a UTC-5 zone it is +5 h, so subtracting it turns the
        ' NIST UTC time into local time.
        Dim utcOffset As TimeSpan = Now.ToUniversalTime() - Now.ToLocalTime()

        ' The round trip through text truncates milliseconds. CDate parses with the current
        ' culture, so MM/dd/yyyy must suit it.
        Dim nistTimeS As DateTime = CDate(getTime("time-b.nist.gov", tickspersecond, epoch).Subtract(utcOffset).ToString("MM/dd/yyyy HH:mm:ss"))

        tsDifference = CDate(local) - nistTimeS
        ' Both times are whole seconds, so their difference is a whole number of seconds, and this
        ' ±4 ms window passes only when both fall in the same second. A timed-out getTime returns
        ' epoch and so fails.
        maxOffset = New TimeSpan(0, 0, 0, 0, 4)
        minOffset = New TimeSpan(0, 0, 0, 0, -4)
        If ((tsDifference > maxOffset) Or (tsDifference < minOffset)) Then
            Return False
        Else
            Return True
        End If
    End Function

End Class 'swglobals
