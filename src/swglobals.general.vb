' Shared helpers on swglobals used across the application: loading combo-box lists into the shared
' ComboBoxValues and ComboBoxStaticValues arrays, placing MDI child windows and showing the
' workflow panels, age and demographic code helpers, gradient painting by the chosen color scheme,
' SHA1 hashing and license checks. The combo loaders grow a per-key array row by row and end each
' list with a sentinel slot; the case_type load also fills gCaseImages in step with the rows. The
' license path reads its inputs with ObtainLicenseParts, checks them with ValidateLicense, which
' sets the global license flags, and stores new keys with UpdateLicense. Database work goes
' through ExecuteReader or ExecuteNonQuery on gDBConnection1.
Imports System.Data.SqlClient
Imports SocketTools.SmtpClient
Imports System.Net.Sockets
Imports System.Text
Imports SocketTools.MailMessage
Imports System.IO
Imports Microsoft.Win32
Imports melralin.solutions.swdbhelper.dbHelper

Partial Public Class swglobals


    'only used for the daily rotation of images on the dashboard.  It loads all of the case images based on initials or hospital icons

    'controls for the worxflow screen

    Public Shared Function LoadComboBoxStaticArray(ByVal nKey As Integer, ByVal List() As String, ByVal DataType As DataType)
        ' Fills ComboBoxStaticValues(nKey) from an in-memory list. It is declared as a Function
        ' without a Return, so it yields Nothing and is called only for its side effect. List must
        ' end with an entry equal to Nothing, which in VB string comparison also matches "".
        Dim i As Integer = 0
        Dim k As Integer = 0
        ' k changes only when a Nothing entry is found, so that entry is what ends the loop.
        ' Example: {"A","B",Nothing} copies A into slot 0 and B into slot 1, sees List(2) is
        ' Nothing and stops with i = 2. A list whose upper bound is 0 never enters the loop and
        ' gets only the sentinel.
        Do While k < List.GetUpperBound(0)
            ' ReDim Preserve grows all three parallel arrays by one slot so that index i stays
            ' valid in each of them.
            ReDim Preserve ComboBoxStaticValues(nKey).sCodeValue(i)
            ReDim Preserve ComboBoxStaticValues(nKey).nCodeValue(i)
            ReDim Preserve ComboBoxStaticValues(nKey).Description(i)
            ' For Text fields it would be best to use Trim
            If DataType = DataType.DT_String Then
                ComboBoxStaticValues(nKey).sCodeValue(i) = List(i)
            Else
                ' Numeric lists keep the parsed value in nCodeValue and leave sCodeValue unset,
                ' while Description still holds the original text.
                ComboBoxStaticValues(nKey).nCodeValue(i) = CLng(List(i))
            End If
            ComboBoxStaticValues(nKey).Description(i) = List(i)
            i = i + 1
            If List(i) = Nothing Then k = List.GetUpperBound(0)
        Loop
        ' Appends a sentinel slot after the copied entries, with an empty string code, code -1 and
        ' an empty description, so every list has one more slot than it has items.
        ReDim Preserve ComboBoxStaticValues(nKey).sCodeValue(i)
        ReDim Preserve ComboBoxStaticValues(nKey).nCodeValue(i)
        ReDim Preserve ComboBoxStaticValues(nKey).Description(i)
        ComboBoxStaticValues(nKey).sCodeValue(i) = ""
        ComboBoxStaticValues(nKey).nCodeValue(i) = -1
        ComboBoxStaticValues(nKey).Description(i) = ""
    End Function


    ''' <summary>
    ''' Convenience overload with no WHERE or ORDER BY, so the list is sorted by its second column.
    ''' </summary>
    Public Shared Function SelectComboBoxValues(ByVal nKey As Integer, _
                                                ByVal sTable As String, _
                                                ByVal sCodeColumn As String, _
                                                ByVal sDescriptionColumn As String, _
                                                ByVal DataType As DataType, _
                                                ByVal AlternateName As String)

        SelectComboBoxValuesWhere(nKey, sTable, sCodeColumn, sDescriptionColumn, DataType, AlternateName, "", "")

    End Function

    ''' <summary>
    ''' Builds a SELECT for the given key, runs it and fills ComboBoxValues(nKey) with one slot per
    ''' row plus a closing sentinel. The key-specific branches are checked before the case_type
    ''' table test, so their query shape takes precedence.
    ''' </summary>
    Public Shared Function SelectComboBoxValuesWhere(ByVal nKey As Integer, _
                                                     ByVal sTable As String, _
                                                     ByVal sCodeColumn As String, _
                                                     ByVal sDescriptionColumn As String, _
                                                     ByVal DataType As DataType, _
                                                     ByVal AlternateName As String, _
                                                     ByVal WhereClause As String, _
                                                     ByVal OrderBy As String)
        Dim sSQLQuery As String
        Dim oDataReader As SqlDataReader
        Dim i As Integer = 0
        Dim sDescription As String

        If nKey = 14 Then
            sSQLQuery = "select distinct " & sCodeColumn & ", " & sDescriptionColumn & " from " & sTable
        ElseIf nKey = 32 Then                                               'This is for number of exam rooms in Office
            sSQLQuery = "select distinct " & sCodeColumn & ", " & sDescriptionColumn & " from " & sTable
        ElseIf nKey = 33 Then                                               'This is for number of Xray rooms in Office
            sSQLQuery = "select distinct " & sCodeColumn & ", " & sDescriptionColumn & " from " & sTable
        ElseIf nKey = 26 Then
            sSQLQuery = "select distinct " & sCodeColumn & ", " & sDescriptionColumn & " from " & sTable
        ElseIf nKey = 41 Then             'Get Orders for the current patient (special query)
            sSQLQuery = "select " & sCodeColumn & ", create_dt, order_type, patient_order_id from " & sTable
            ' Key 41 discards any caller WHERE clause and always filters on the current patient.
            WhereClause = "patient_id = " & gnCurrentPatientId.ToString
        ElseIf nKey = 42 Then             'Get Orders for the current patient (special query)
            sSQLQuery = "select b.order_id, b.description from patient_orders_detail a, orders b "
            ' The caller's clause is appended directly after the patient id, so it has to begin
            ' with its own connector. Example: patient 5 and " and x = 1" give "a.order_id =
            ' b.order_id and patient_id = 5 and x = 1".
            WhereClause = "a.order_id = b.order_id and patient_id = " & gnCurrentPatientId.ToString & WhereClause
        ElseIf nKey = 43 Then
            sSQLQuery = "select distinct " & sCodeColumn & ", " & sDescriptionColumn & " from " & sTable
        ElseIf sTable = "case_type" Then                'Case type is used in the image viewer also
            sSQLQuery = "select " & sCodeColumn & ", " & sDescriptionColumn & ", picture_path from " & sTable
        ElseIf nKey = 8 Then
            sSQLQuery = "select " & sCodeColumn & ", " & sDescriptionColumn & ", company_name from " & sTable
        Else
            sSQLQuery = "select " & sCodeColumn & ", " & sDescriptionColumn & " from " & sTable
        End If
        ' The extra rows use the negated screen_id, so they can be told apart from positive codes
        ' that come from the table.
        If nKey = 13 Then sSQLQuery = sSQLQuery & " union all select screen_id * -1, name from workflow_items "        'Add uploaded documents to this list
        If WhereClause <> "" Then sSQLQuery = sSQLQuery & " where " & WhereClause
        ' A caller's ORDER BY is used only when code and description are different columns;
        ' otherwise the list is sorted by the second selected column.
        If OrderBy <> "" And sCodeColumn <> sDescriptionColumn Then
            sSQLQuery = sSQLQuery & " order by " & OrderBy
        Else
            sSQLQuery = sSQLQuery & " order by 2 "                      'order by second column (description)
        End If
        ' The reader is opened before the Try, and the Finally below closes it whether or not
        ' reading fails.
        oDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQLQuery)

        'if there is more than one office, with more than one provider then make sure he user gets to pick the specific provider
        If gEnableMultiOffice And nKey = 5 Then
            ' The column name is changed only for reading rows; the query text above was already
            ' built with the caller's column.
            sCodeColumn = "provider_id"
        End If

        Try
            Do While oDataReader.Read

                ReDim Preserve ComboBoxValues(nKey).sCodeValue(i)
                ReDim Preserve ComboBoxValues(nKey).nCodeValue(i)
                ReDim Preserve ComboBoxValues(nKey).Description(i)
                ' For Text fields it would be best to use Trim
                If DataType = DataType.DT_String Then
                    ' For string lists only sCodeValue is filled and nCodeValue keeps its default
                    ' of 0; numeric lists do the reverse.
                    ComboBoxValues(nKey).sCodeValue(i) = Trim(oDataReader(sCodeColumn))
                Else
                    ComboBoxValues(nKey).nCodeValue(i) = CLng(oDataReader(sCodeColumn))
                End If
                ' The description for key 41 is built as "ID: <patient_order_id> <short date>
                ' <order_type>", with nulls turned into empty values by the NullToEmpty helpers.
                If nKey = 41 Then           'include the description if it's a combobox for exams (because they used bind field)
                    sDescription = "ID: " & intNullToEmpty(oDataReader("patient_order_id")).ToString & " " & _
                                    dtNullToEmpty(oDataReader("create_dt")).ToShortDateString & " " & _
                                    sNullToEmpty(oDataReader("order_type"))
                    ComboBoxValues(nKey).Description(i) = sDescription
                ElseIf nKey = 8 Then                    'Includes the company name
                    ' The description comes from the AlternateName column, not from
                    ' sDescriptionColumn, so AlternateName must name a column in the result set.
                    ComboBoxValues(nKey).Description(i) = Trim(sNullToEmpty(oDataReader(AlternateName)))
                    If sNullToEmpty(oDataReader("company_name")) <> "" Then
                        ' When a company name is present it is appended, so a row reads "X - Y";
                        ' without one it stays "X".
                        ComboBoxValues(nKey).Description(i) = ComboBoxValues(nKey).Description(i) & " - " & sNullToEmpty(oDataReader("company_name"))
                    End If

                Else
                    ComboBoxValues(nKey).Description(i) = Trim(sNullToEmpty(oDataReader(AlternateName)))
                End If
                ' Each path below adds one entry to gCaseImages per case_type row, either an image
                ' or Nothing, so image positions line up with the combo rows. This code only
                ' appends to gCaseImages and never clears it.
                If sTable = "case_type" Then            'Case type is used in the image viewer also
                    If sNullToEmpty(oDataReader("picture_path")) <> Nothing And sNullToEmpty(oDataReader("picture_path")) <> "" Then
                        If System.IO.File.Exists(sNullToEmpty(oDataReader("picture_path"))) Then

                            Dim img As Image = Nothing
                            Dim fs As FileStream = Nothing
                            Try
                                fs = New FileStream(sNullToEmpty(oDataReader("picture_path")), FileMode.Open, FileAccess.Read)
                                img = Image.FromStream(fs)
                                fs.Close()
                                ' The stored entry is a clone; the original image and the file
                                ' stream are then disposed here.
                                gCaseImages.Add(img.Clone)
                                If Not img Is Nothing Then
                                    img.Dispose()
                                    img = Nothing                   'dispose of the memory
                                End If
                                If Not fs Is Nothing Then
                                    fs.Dispose()                            'close the connection to the file also
                                    fs = Nothing
                                End If
                            Catch ex As Exception
                                If Not fs Is Nothing Then fs.Dispose()
                                gCaseImages.Add(Nothing)
                            End Try

                        Else
                            gCaseImages.Add(Nothing)
                            ' A missing file still gets a Nothing placeholder before the warning,
                            ' which names the case type from the AlternateName column.
                            MessageBox.Show("The file you have indicated to use for case type: " & Trim(oDataReader(AlternateName)) & " does not exist.  Please check your settings within Administration.")
                        End If
                    Else
                        gCaseImages.Add(Nothing)
                    End If
                End If
                i = i + 1
            Loop
        Finally
            oDataReader.Close()
        End Try

        ' The closing sentinel uses "-1" as its string code, unlike the static loader's empty
        ' string, and an empty description. An empty result leaves only this slot at index 0.
        ReDim Preserve ComboBoxValues(nKey).sCodeValue(i)
        ReDim Preserve ComboBoxValues(nKey).nCodeValue(i)
        ReDim Preserve ComboBoxValues(nKey).Description(i)
        ' For Text fields it would be best to use Trim
        ComboBoxValues(nKey).sCodeValue(i) = "-1"
        ComboBoxValues(nKey).nCodeValue(i) = -1
        ComboBoxValues(nKey).Description(i) = ""
        i = 1

    End Function

    ''' <summary>
    ''' Shows only the exception message, and as a Function without a Return it yields Nothing.
    ''' </summary>
    Public Shared Function GlobalErrorHandler(ByVal ex As Exception)
        MessageBox.Show(ex.Message)
    End Function

    ''' <summary>
    ''' Without an MDI parent the form is centered on screen, made topmost and True is returned.
    ''' Otherwise it is placed inside the parent's client area and the function returns Nothing.
    ''' </summary>
    Public Shared Function CenterMdiWindow(ByVal frmChild As Form)

        ' make sure parent MDI form is visible
        If gMdiWindowHandle Is Nothing Then
            frmChild.TopMost = True
            frmChild.StartPosition = FormStartPosition.CenterScreen
            Return True
        End If

        Dim center As Point = New Point

        ' calculating center location from Client Panel area
        center.X = gMdiWindowHandle.ClientRectangle.Width / 2 - frmChild.Size.Width / 2
        ' Places the window 40 pixels above true center. Example: a 1000x700 client area and a
        ' 400x300 child give X = 300 and Y = 350 - 150 - 40 = 160.
        center.Y = gMdiWindowHandle.ClientRectangle.Height / 2 - frmChild.Size.Height / 2 - 40
        ' Only Y is clamped. Example: a 700-high child in a 700-high area would get -40, which
        ' becomes 0.
        If center.Y < 0 Then center.Y = 0

        frmChild.MdiParent = gMdiWindowHandle
        frmChild.StartPosition = FormStartPosition.Manual
        frmChild.Location = center
    End Function

    Public Shared Sub DisplayWorkflow(ByVal Wf_id As Integer)
        ' Each panel is made visible and brought to front in this order, so the later ones end up
        ' above the earlier ones in z-order.
        gWfPnlNavigation.Visible = True
        gWfSplitter1.Visible = True
        gWfSplitter1.BringToFront()
        gWfPnlTitle.Visible = True
        gWfPnlTitle.BringToFront()
        gWfPnlMain.Visible = True
        gWfPnlMain.BringToFront()
        gWfPnlPrevNext.Visible = True
        gWfPnlPrevNext.BringToFront()
        ' With an id of 0 or less the panels are shown but no workflow is selected and Next is not
        ' clicked.
        If Wf_id > 0 Then
            CType(gCmbWorkflows, ComboBox).SelectedValue = Wf_id              'This actually activates the first screen
            gBtnWfNext.PerformClick()
        End If

        ' Re-attaches the form to the MDI parent that HideWorkflow detached it from, so the two
        ' calls work as a pair.
        gWorxFlow.MdiParent = gMdiWindowHandle
        gWorxFlow.Show()
    End Sub

    Public Shared Sub HideWorkflow()
        gWorxFlow.MdiParent = Nothing
        gWorxFlow.Visible = False
    End Sub

    ''' <summary>
    ''' Returns whole years of age as a String. The default date in 1700 is a marker meaning "as of
    ''' now".
    ''' </summary>
    Public Shared Function CalcAge(ByVal Birthdate As Date, Optional ByVal AsOf As Date = #1/1/1700#) As String
        Dim birthmonth As Integer
        Dim callmonth As Integer
        Dim monthdiff As Integer
        Dim birthday As Long
        Dim callday As Long
        Dim fractionalYears As Decimal
        Dim years As Integer

        If AsOf = #1/1/1700# Then AsOf = Now

        birthday = DateAndTime.DatePart(DateInterval.Day, Birthdate)
        callday = DateAndTime.DatePart(DateInterval.Day, AsOf)

        birthmonth = DateAndTime.DatePart(DateInterval.Month, Birthdate)
        callmonth = DateAndTime.DatePart(DateInterval.Month, AsOf)

        'Compute the month difference
        monthdiff = DateDiff(DateInterval.Month, Birthdate, AsOf)

        ' Example: born on the 15th of a month and asked on the 10th of the same month 24 years
        ' later gives 288 months, which is 24 years; the day check then lowers it to 23.
        fractionalYears = monthdiff / 12                  'Getting the number of years

        years = Math.Floor(fractionalYears)             'Dropping the decimal portion

        ' The day check applies only in the birth month, because in any other month the month
        ' count is already correct for whole years.
        If birthmonth = callmonth Then
            If callday < birthday Then
                years -= 1
            End If
        End If

        Return years

    End Function

    Public Shared Function getRaceCode(ByVal race As String) As String
        ' Maps an exact race description to its code. Any other text, including Nothing, returns
        ' the same code as "Other Race".
        Select Case race
            Case "American Indian or Alaska Native"
                Return "1002-5"
            Case "Asian"
                Return "2028-9"
            Case "Black or African American"
                Return "2054-5"
            Case "Native Hawaiian or Other Pacific Islander"
                Return "2076-8"
            Case "White"
                Return "2106-3"
            Case "Other Race"
                Return "2131-1"
            Case Else
                'return other race if not indicated
                Return "2131-1"
        End Select

    End Function

    Public Shared Function getEthnicCode(ByVal ethnicityID As Integer) As String

        ' Only id 2 returns the first code; every other id, including 0, returns the second.
        If ethnicityID = 2 Then     'Hispanic hard coded to 2 in the dictionary table
            Return "2135-2"
        Else
            Return "2186-5"    'not hispanic or latino
        End If

    End Function

    Public Shared Function getEthnicCode(ByVal description As String) As String
        Dim DescriptionCode As String = ""

        ' Only these two exact descriptions are recognised; any other text returns an empty
        ' string.
        Select Case description
            Case "Hispanic or Latino"
                DescriptionCode = "2135-2"
            Case "Not Hispanic or Latino"
                DescriptionCode = "2186-5"
        End Select

        Return DescriptionCode

    End Function

    Public Shared Function FixQuotesForSql(ByVal Sql As String) As String
        ' Doubles each single quote so the text can sit inside a single-quoted SQL literal, for
        ' example it's becomes it''s.
        Return Replace(Sql, "'", "''", , , vbBinaryCompare)
    End Function

    Public Shared Sub DrawGradient(ByVal ctl As Control, _
                                   ByVal lMode As Drawing2D.LinearGradientMode)

        ' An empty rectangle cannot be used to build the gradient brush, so zero-size controls are
        ' skipped.
        If ctl.Width = 0 Or ctl.Height = 0 Then
            Exit Sub
        End If

        Dim cStart, cEnd As Color
        ' Schemes 1 to 4 choose the color pair; any other scheme value leaves the control undrawn.
        If gColorScheme = 1 Then
            cStart = gGradientStart1
            cEnd = gGradientEnd1
        ElseIf gColorScheme = 2 Then
            cStart = gGradientStart2
            cEnd = gGradientEnd2
        ElseIf gColorScheme = 3 Then
            cStart = gGradientStart3
            cEnd = gGradientEnd3
        ElseIf gColorScheme = 4 Then
            cStart = gGradientStart4
            cEnd = gGradientEnd4
        Else
            Exit Sub
        End If


        ' CreateGraphics draws outside the paint cycle, so the control's next Paint can draw over
        ' this gradient.
        Dim g As Graphics = ctl.CreateGraphics
        Dim rect As New Rectangle(0, 0, ctl.Width, ctl.Height)

        Dim myLgBrush As New Drawing2D.LinearGradientBrush(rect, cStart, cEnd, lMode)

        g.FillRectangle(myLgBrush, 0, 0, ctl.Width, ctl.Height)

        myLgBrush.Dispose()
        g.Dispose()

    End Sub


    Public Shared Sub DrawGradientFromPaint(ByVal e As PaintEventArgs, _
                                            ByVal ctl As Control, _
                                            ByVal lMode As Drawing2D.LinearGradientMode)

        If ctl.Width = 0 Or ctl.Height = 0 Then
            Exit Sub
        End If


        Dim cStart, cEnd As Color
        If gColorScheme = 1 Then
            cStart = gGradientStart1
            cEnd = gGradientEnd1
        ElseIf gColorScheme = 2 Then
            cStart = gGradientStart2
            cEnd = gGradientEnd2
        ElseIf gColorScheme = 3 Then
            cStart = gGradientStart3
            cEnd = gGradientEnd3
        ElseIf gColorScheme = 4 Then
            cStart = gGradientStart4
            cEnd = gGradientEnd4
        Else
            Exit Sub
        End If


        Dim g As Graphics = ctl.CreateGraphics
        Dim rect As New Rectangle(0, 0, ctl.Width, ctl.Height)

        Dim myLgBrush As New Drawing2D.LinearGradientBrush(rect, cStart, cEnd, lMode)

        ' Paints through the event's Graphics, sized to the whole control rather than to the clip
        ' region.
        e.Graphics.FillRectangle(myLgBrush, 0, 0, ctl.Width, ctl.Height)


        myLgBrush.Dispose()
        g.Dispose()

    End Sub


    ''' <summary>
    ''' The gradient is sized to the clip rectangle and drawn over it.
    ''' </summary>
    Public Shared Sub DrawGradientFromPaint(ByVal e As PaintEventArgs, _
                                            ByVal lMode As Drawing2D.LinearGradientMode)

        ' The clip rectangle must be non-empty for the brush to be created.
        If e.ClipRectangle.Width = 0 Or e.ClipRectangle.Height = 0 Then
            Exit Sub
        End If


        Dim cStart, cEnd As Color
        If gColorScheme = 1 Then
            cStart = gGradientStart1
            cEnd = gGradientEnd1
        ElseIf gColorScheme = 2 Then
            cStart = gGradientStart2
            cEnd = gGradientEnd2
        ElseIf gColorScheme = 3 Then
            cStart = gGradientStart3
            cEnd = gGradientEnd3
        ElseIf gColorScheme = 4 Then
            cStart = gGradientStart4
            cEnd = gGradientEnd4
        Else
            Exit Sub
        End If

        Dim rect As Rectangle = e.ClipRectangle

        Dim myLgBrush As New Drawing2D.LinearGradientBrush(rect, cStart, cEnd, lMode)

        ' When only part of the control is invalidated, the gradient runs across that part alone
        ' instead of across the whole control.
        e.Graphics.FillRectangle(myLgBrush, e.ClipRectangle)

        myLgBrush.Dispose()

    End Sub

    Public Shared Function CreateHash(ByVal key As String) As String
        ' An empty key returns an empty string without being hashed.
        If key = "" Then Return ""

        Dim sha1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()

        ' Convert the string to a byte[].
        Dim keyBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(key)

        ' Get the SHA1.
        Dim hashBytes() As Byte = sha1.ComputeHash(keyBytes)

        ' Convert the SHA1 to a string (in Base64 format).
        Return System.Convert.ToBase64String(hashBytes)
    End Function


    ''' <summary>
    ''' Hashes the source file and writes the text to HashFile, replacing its contents. output = 1
    ''' gives Base64; any other value gives the Hex text of each byte joined together.
    ''' </summary>
    Public Shared Function CreateHashFile(ByVal SourceFile As String, ByVal HashFile As String, ByVal output As Integer) As Boolean

        Dim fs As FileStream = Nothing
        Dim HashCode As String = ""
        Dim myStreamWriter As StreamWriter = Nothing
        Dim i As Integer

        Try
            fs = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)

            Dim sha1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()

            ' Get the SHA1.
            Dim hashBytes() As Byte = sha1.ComputeHash(fs)


            If output = 1 Then
                ' Convert the SHA1 to a string (in Base64 format).
                HashCode = System.Convert.ToBase64String(hashBytes)
            Else
                For i = 0 To hashBytes.Length - 1
                    HashCode = HashCode & Hex(hashBytes(i))                                    ' Convert it to Hex format
                Next
            End If

            fs.Close()

            ' The hash text is written with the system default encoding and no line break after
            ' it.
            myStreamWriter = New StreamWriter(HashFile, False, Encoding.Default)
            myStreamWriter.Write(HashCode)
            myStreamWriter.Close()

        Catch w As Exception
            ' On any failure both streams are closed if they were opened, two messages are shown
            ' and False is returned.
            If Not fs Is Nothing Then fs.Close()
            If Not myStreamWriter Is Nothing Then myStreamWriter.Close()
            MessageBox.Show("There was a problem generating the hash file." & vbNewLine & "Source File: " & SourceFile & vbNewLine & "Hash File: " & HashFile)
            MessageBox.Show(w.ToString)
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Returns its values through ByRef parameters, in the same order ValidateLicense takes them,
    ''' so the outputs can be passed straight in. The provider and office rows with id 1 are read,
    ''' along with the server name reported by the database.
    ''' </summary>
    Public Shared Sub ObtainLicenseParts(ByRef FirstName As String, ByRef LastName As String, ByRef address1 As String, ByRef LicenseKey As String, ByRef Server As String)

        Dim sSqlQuery As String
        Dim oDataReader As SqlDataReader

        sSqlQuery = "select first_name, " & _
                                "last_name " & _
                            " from providers " & _
                            " where provider_id = 1"
        oDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSqlQuery)

        oDataReader.Read()

        FirstName = sNullToEmpty(oDataReader("first_name"))
        LastName = sNullToEmpty(oDataReader("last_name"))

        oDataReader.Close()

        sSqlQuery = "select address1, " & _
                                "@@servername serv " & _
                            " from offices " & _
                            " where office_id = 1"
        oDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSqlQuery)

        oDataReader.Read()

        address1 = sNullToEmpty(oDataReader("address1"))
        Server = sNullToEmpty(oDataReader("serv"))

        oDataReader.Close()

        sSqlQuery = "select license_key " & _
                   " from license_info"
        oDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSqlQuery)

        ' With no license_info row the key comes back empty instead of raising an error.
        If oDataReader.Read() Then
            LicenseKey = sNullToEmpty(oDataReader("license_key"))
        Else
            LicenseKey = ""
        End If

        oDataReader.Close()

    End Sub

    ''' <summary>
    ''' Hashes the key with a fixed suffix and compares the first 10 Base64 characters with Decode,
    ''' case-sensitively. The Boolean result is returned as Object.
    ''' </summary>
    Public Shared Function ValidSecurityOverride(ByVal Key As String, ByVal Decode As String)

        Dim temp As String = Key & "<override-salt>"
        Dim hash As String
        hash = CreateHash(temp)
        hash = hash.Substring(0, 10)
        If Decode = hash Then
            Return True
        Else
            Return False

        End If
    End Function

    Public Shared Function ValidateLicense(ByVal FirstName As String, _
                                           ByVal LastName As String, _
                                           ByVal address1 As String, _
                                           ByVal LicenseKey As String, _
                                           ByVal Server As String) As Boolean

        Dim temp As String
        Dim hash As String
        ' The fields are concatenated with an edition suffix and hashed with CreateHash; the
        ' stored key must equal that Base64 text exactly.
        temp = FirstName & LastName & address1 & Server & "ChiroWriteStandard"
        hash = CreateHash(temp)

        If LicenseKey = hash Then
            gbLicensed = True
            gbLicensedSinger = False
            Return True
        End If

        ' The second edition is tried only when the first does not match.
        temp = FirstName & LastName & address1 & Server & "ChiroWriteSinger"
        hash = CreateHash(temp)


        If LicenseKey = hash Then
            gbLicensed = True
            gbLicensedSinger = True        'this is what distinguishes the SE edition from the standard
            ' Needs gMdiWindowHandle to be set, and every successful call appends the suffix to
            ' the title again.
            gMdiWindowHandle.Text = gMdiWindowHandle.Text & " SE Edition"
            Return True
        End If

        ' When neither edition matches, the global license flags are left as they were.
        Return False
    End Function

    Public Shared Function UpdateLicense(ByVal LicenseKey As String) As Boolean
        Dim nRet As Integer
        Dim sSqlQuery As String

        ' Updates every row of license_info, since there is no WHERE clause.
        sSqlQuery = "update license_info set license_key = '" & FixQuotesForSql(LicenseKey) & "'"
        nRet = ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlQuery)

        ' Success requires exactly one affected row, so an empty table or several rows both count
        ' as failure.
        If nRet <> 1 Then
            MessageBox.Show("There has been an error updating the License Key.  Please contact Melralin Solutions.")
            Return False
        End If

        Return True

    End Function

    ' We have to transmit more than 16-bits of info in the
    ' message, thus we create our own wParam and lParam

    Public Shared Function MAKELONG(ByVal low As Integer, ByVal high As Integer) As Integer

        ' And binds tighter than Or, and * tighter than And, so the value is low's bottom 16 bits
        ' OR'd with high's bottom 16 bits times &H10000. Example: low 5 and high 2 give 131077. A
        ' high of &H8000 or more makes the product exceed Integer's range.
        Return low And &HFFFF Or (high And &HFFFF) * &H10000

    End Function

    Public Shared Function SplitInteger(ByVal Value As Integer, ByRef LoWord As Short, ByRef HiWord As Short)
        Dim bytes(3) As Byte

        ' BitConverter returns the bytes in machine order, which puts the low word first on
        ' little-endian machines.
        bytes = BitConverter.GetBytes(Value)

        ' Both halves come back as signed Shorts. Example: 131077 gives LoWord 5 and HiWord 2,
        ' while a low half of &HFFFF gives -1.
        LoWord = BitConverter.ToInt16(bytes, 0)
        HiWord = BitConverter.ToInt16(bytes, 2)

    End Function


End Class
