' Builds display text for the daily-living and treatment screens from SQL Server data held in
' shared global state. LoadDailyLiving fills gDailyLivingText from two text tables and then calls
' LoadDailyLiving1To10 to fill gDailyLivingText1To10, so both arrays must be loaded before
' DisplayDailyLiving or DisplayDailyLiving1To10 read them. Each display routine first writes the
' language 1 text into the supplied controls. On a kiosk with a patient language above 1, it then
' overwrites that text with the patient language's text. FormatSelectedTreatment composes a
' treatment description, optionally as RTF, and small helpers count substrings, read a billing
' setting, restyle tooltips through their native window and resolve a visit to its patient and
' case.
Option Strict Off
Option Explicit On
Imports System.drawing
Imports common.swCommon
Imports System.Windows.Forms
Imports melralin.solutions.swdbhelper
Imports SocketTools.Internet.Dns.DnsClient
Imports System.Environment

Partial Public Class swglobals

    ' Open dbase ONLY once when application starts, and again after switch mode change.


    Public Shared Function FormatSelectedTreatment(ByVal Treatment As String, ByVal Count As String, ByVal Freq As String, ByVal Time As String, ByVal Duration As String, ByVal DurationSpan As String, ByVal DiagnosisId As String, ByVal Purpose As String, ByVal Style As Integer) As String

        ' sResult holds the unit taken from an "Every~unit" frequency; while it stays empty the
        ' count is written as "Nx" rather than "once every N units".
        Dim sResult As String = ""
        Dim myReader As SqlClient.SqlDataReader
        Dim strSQL As String
        Dim sNewValue As String = ""
        ' Style 1 selects RTF output: the text is wrapped in "{\rtf1 " and " }" and the duration
        ' goes on its own paragraph; any other Style puts the duration after " / ".
        Dim bRTF As Boolean = (Style = 1)

        If bRTF Then
            sNewValue = "{\rtf1 "
        End If

        If Freq.IndexOf("~") <> -1 Then
            ' Example: Freq "Every~day" gives sResult "day", which with Count "3" later yields
            ' "once every 3 days".
            If Freq.Substring(0, 6) = "Every~" Then
                sResult = Freq.Substring(6, Freq.Length - 6)
            End If
        End If
        sNewValue = sNewValue & "\b " & Treatment & " \b0 \par "

        ' Example: Count "2" with Freq "week" produces "     2x per week".
        If Count <> "" And sResult = "" Then
            sNewValue = sNewValue & "     " & Count & "x"
        End If

        If Freq <> "" Then
            If sResult <> "" And Count <> "" Then
                sNewValue = sNewValue & "     once every " & Count & " " & sResult & "s"
            Else
                ' These two frequency phrases read as complete text, so they are appended without
                ' the "per" prefix.
                If Freq = "on a PRN basis" Or Freq = "as needed" Then
                    sNewValue = sNewValue & " " & Freq
                Else
                    sNewValue = sNewValue & " per " & Freq
                End If

            End If
        End If

        If Time <> "" Then
            sNewValue = sNewValue & " for " & Time & " minutes"
        End If

        If Duration <> "" And DurationSpan <> "" Then
            If bRTF Then
                ' Duration "1" keeps the span singular ("duration of 1 week"); any other value
                ' appends "s", so "2" and "week" give "duration of 2 weeks".
                If Duration = "1" Then
                    sNewValue = sNewValue & " \par     duration of 1 " & DurationSpan
                Else
                    sNewValue = sNewValue & " \par     duration of " & Duration & " " & DurationSpan & "s"
                End If
            Else
                If Duration = "1" Then
                    sNewValue = sNewValue & " / duration of 1 " & DurationSpan
                Else
                    sNewValue = sNewValue & " / duration of " & Duration & " " & DurationSpan & "s"
                End If
            End If
        End If

        If Purpose <> "" Then
            sNewValue = sNewValue & " \par     " & Purpose
        End If

        If DiagnosisId <> "" Then
            ' CLng converts the id before it is concatenated into the SQL, so only numeric text
            ' reaches the query and non-numeric text throws here; each returned row adds its own
            ' "for diagnosis code - description" line.
            strSQL = "select code, description from diagnostic_codes where diagnostic_id = " & CLng(DiagnosisId).ToString()
            myReader = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, strSQL)
            Do While myReader.Read
                sNewValue = sNewValue & " \par     for diagnosis " & sNullToEmpty(myReader.Item(0)) & " - " & sNullToEmpty(myReader.Item(1))
            Loop
            myReader.Close()
        End If

        ' Closes the group opened with "{\rtf1 " at the start; both are tied to Style 1, so the
        ' RTF stays balanced.
        If Style = 1 Then sNewValue = sNewValue & " }"

        Return sNewValue
    End Function

    ''' <summary>
    ''' Counts non-overlapping occurrences of substring in value with InStr, restarting each search
    ''' just past the previous match. Example: "aa" in "aaaa" matches at 1, the next search starts
    ''' at 3 and matches there, then the search from 5 finds nothing, so the result is 2, not the 3
    ''' overlapping positions.
    ''' </summary>
    Public Shared Function CountDistinctIndexesOf(ByVal substring As String, ByVal value As String) As Integer
        Dim count As Integer = 0
        Dim i As Integer
        Dim vStartChar As Integer = 0

        i = InStr(value, substring)

        ' InStr returns 0 when no further match exists, including when the start position is past
        ' the end of value, which ends the loop.
        While (i <> 0)
            vStartChar = i + substring.Length
            count += 1
            i = InStr(vStartChar, value, substring)
        End While

        Return count
    End Function

    ''' <summary>
    ''' Rebuilds the gDailyLivingText cache with one array slot per row, in the order the combined
    ''' query returns them, then reloads the 1-to-10 cache as well.
    ''' </summary>
    Public Shared Function LoadDailyLiving()
        Dim iCount As Integer = 0
        Dim iLangCount As Integer = 0
        Dim dr As SqlClient.SqlDataReader
        Dim sqlstr As String
        Dim i As Integer
        ' The new size comes from the array's current length, so the array must already exist
        ' before this runs, and calling again scales from the already-grown array. Example: 19
        ' elements and 3 languages other than id 1, plus language 1, gives ReDim(18 * 4), 73 slots.
        i = gDailyLivingText.Length - 1
        ' The count excludes language 1, so adding 1 afterwards covers the base language plus
        ' every other language in the table.
        sqlstr = "select count(language_id) from language where language_id!=1"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlstr)
        If dr.Read Then
            ' If the query returns no row, iLangCount stays 0 and the array keeps its previous
            ' upper bound.
            iLangCount = intNullToEmpty(dr.Item(0))
        End If
        dr.Close()

        ' ReDim without Preserve discards all previously cached entries before the reload.
        ReDim gDailyLivingText(i * (iLangCount + 1))
        sqlstr = "select screen_id, statement_1, statement_2, statement_3, statement_4, statement_5, statement_6, screen_data, language_id from daily_living_text "

        sqlstr = sqlstr + " union all select screen_id, statement_1, statement_2, statement_3, statement_4, statement_5, statement_6, screen_data, language_id from daily_living_text2 "

        ' need to do a union all to get second table screen id 17 and 18
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlstr)
        Try
            ' Rows are stored sequentially from slot 0; every row needs a free slot or the
            ' assignment throws an index error, and slots beyond the last row keep their default
            ' values.
            While dr.Read()
                ' screen_id is read with GetInt32, which throws on a database null, whereas the
                ' other columns go through the null-to-empty helpers.
                gDailyLivingText(iCount).ScreenId = intNullToEmpty(dr.GetInt32(0))
                gDailyLivingText(iCount).LanguageId = intNullToEmpty(dr.Item(8))
                gDailyLivingText(iCount).sStatement1 = sNullToEmpty(dr.Item(1))
                gDailyLivingText(iCount).sStatement2 = sNullToEmpty(dr.Item(2))
                gDailyLivingText(iCount).sStatement3 = sNullToEmpty(dr.Item(3))
                gDailyLivingText(iCount).sStatement4 = sNullToEmpty(dr.Item(4))
                gDailyLivingText(iCount).sStatement5 = sNullToEmpty(dr.Item(5))
                gDailyLivingText(iCount).sStatement6 = sNullToEmpty(dr.Item(6))
                gDailyLivingText(iCount).sScreenData = sNullToEmpty(dr.Item(7))
                iCount = iCount + 1
            End While
        Finally
            dr.Close()
        End Try
        ' Called last so the second cache is refreshed whenever the first one is.
        Call LoadDailyLiving1To10()
    End Function

    ''' <summary>
    ''' Returns the scheduler_settings payment category: 0 when the table has no rows, -1 when the
    ''' value is null, otherwise the value; with several rows the last one read wins.
    ''' </summary>
    Public Shared Function GetbillCodeCategory() As Integer
        Dim dr As SqlClient.SqlDataReader
        Dim sqlstr As String
        sqlstr = "select payment_category_id from scheduler_settings "
        Dim result As Integer = 0
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlstr)
        While dr.Read()
            If dr.IsDBNull(0) Then
                result = -1
            Else
                result = intNullToEmpty(dr.Item("payment_category_id"))
            End If

        End While
        dr.Close()

        Return result

    End Function

    ''' <summary>
    ''' Fills gDailyLivingText1To10 from daily_living_1_to_10_text, mapping question1, low_text and
    ''' high_text to sStatement1 to sStatement3 and screen_data to sScreenData.
    ''' </summary>
    Public Shared Function LoadDailyLiving1To10()
        Dim iCount As Integer = 0
        Dim iLangCount As Integer = 0
        Dim dr As SqlClient.SqlDataReader
        Dim sqlstr As String
        Dim i As Integer
        ' Same sizing rule as LoadDailyLiving: the upper bound is (current length - 1) times the
        ' number of languages, id 1 included.
        i = gDailyLivingText1To10.Length - 1
        sqlstr = "select count(language_id) from language where language_id!=1"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlstr)
        If dr.Read Then
            iLangCount = intNullToEmpty(dr.Item(0))
        End If
        dr.Close()

        ' As in LoadDailyLiving, there is no Preserve, so old entries are dropped, and rows beyond
        ' the new size would throw during the read loop.
        ReDim gDailyLivingText1To10(i * (iLangCount + 1))
        sqlstr = "select screen_id, question1, low_text, high_text, screen_data, language_id from daily_living_1_to_10_text "
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlstr)
        Try
            While dr.Read()
                gDailyLivingText1To10(iCount).ScreenId = intNullToEmpty(dr.GetInt32(0))
                gDailyLivingText1To10(iCount).LanguageId = intNullToEmpty(dr.Item(5))
                gDailyLivingText1To10(iCount).sStatement1 = sNullToEmpty(dr.Item(1))
                gDailyLivingText1To10(iCount).sStatement2 = sNullToEmpty(dr.Item(2))
                gDailyLivingText1To10(iCount).sStatement3 = sNullToEmpty(dr.Item(3))
                gDailyLivingText1To10(iCount).sScreenData = sNullToEmpty(dr.Item(4))
                iCount = iCount + 1
            End While
        Finally
            dr.Close()
        End Try
    End Function

    ''' <summary>
    ''' Finds the cached entries for ScreenId and fills the six controls from statements 1 to 6,
    ''' hiding a control whose statement is empty. Hidden controls are never made visible again
    ''' here, so a reused control stays hidden until the caller shows it.
    ''' </summary>
    Public Shared Function DisplayDailyLiving(ByVal ScreenId As Integer, ByVal ctl1 As Control, ByVal ctl2 As Control, ByVal ctl3 As Control, ByVal ctl4 As Control, ByVal ctl5 As Control, ByVal ctl6 As Control, ByRef dbColumn As String, ByRef dbColumn2 As String)
        Dim iCount As Integer

        Dim ch() As Char = {Convert.ToChar("~")}
        ' First pass: language 1 text only; if several rows match, the last one read sets the
        ' controls.
        While iCount <= gDailyLivingText.GetUpperBound(0)
            If gDailyLivingText(iCount).ScreenId = ScreenId And gDailyLivingText(iCount).LanguageId = 1 Then
                ' sScreenData is split on "~": element 1 goes to dbColumn and element 2 to
                ' dbColumn2, and element 0 is unused. Example: "a~colA~colB" gives colA and colB.
                ' When sScreenData is empty, the ByRef values keep what the caller passed.
                If gDailyLivingText(iCount).sScreenData <> "" Then
                    Dim dblocation As String() = gDailyLivingText(iCount).sScreenData.Split(ch)
                    dbColumn = dblocation(1)
                    dbColumn2 = dblocation(2)
                End If
                If gDailyLivingText(iCount).sStatement1 <> "" Then
                    ctl1.Text = gDailyLivingText(iCount).sStatement1
                Else
                    ctl1.Visible = False
                End If
                If gDailyLivingText(iCount).sStatement2 <> "" Then
                    ctl2.Text = gDailyLivingText(iCount).sStatement2
                Else
                    ctl2.Visible = False
                End If
                If gDailyLivingText(iCount).sStatement3 <> "" Then
                    ctl3.Text = gDailyLivingText(iCount).sStatement3
                Else
                    ctl3.Visible = False
                End If
                If gDailyLivingText(iCount).sStatement4 <> "" Then
                    ctl4.Text = gDailyLivingText(iCount).sStatement4
                Else
                    ctl4.Visible = False
                End If
                If gDailyLivingText(iCount).sStatement5 <> "" Then
                    ctl5.Text = gDailyLivingText(iCount).sStatement5
                Else
                    ctl5.Visible = False
                End If
                If gDailyLivingText(iCount).sStatement6 <> "" Then
                    ctl6.Text = gDailyLivingText(iCount).sStatement6
                Else
                    ctl6.Visible = False
                End If
            End If
            iCount += 1
        End While
        iCount = 0
        ' The second pass runs only on a kiosk with a non-default patient language. It overlays
        ' translated text, so a screen with no row in that language keeps the language 1 text from
        ' the first pass.
        If gRunAsKiosk And gnCurrentPatientLanguageId > 1 Then
            While iCount <= gDailyLivingText.GetUpperBound(0)
                If gDailyLivingText(iCount).ScreenId = ScreenId Then
                    If gDailyLivingText(iCount).LanguageId = gnCurrentPatientLanguageId Then
                        If gDailyLivingText(iCount).sScreenData <> "" Then
                            Dim dblocation As String() = gDailyLivingText(iCount).sScreenData.Split(ch)
                            dbColumn = dblocation(1)
                            dbColumn2 = dblocation(2)
                        End If
                        If gDailyLivingText(iCount).sStatement1 <> "" Then
                            ' The language 1 text is stored through the late-bound zSaveValue
                            ' member before being replaced; Option Strict Off allows this call,
                            ' and a control without that member fails at run time.
                            CObj(ctl1).zSaveValue = ctl1.Text
                            ctl1.Text = gDailyLivingText(iCount).sStatement1
                        Else
                            ' An empty translated statement hides the control even if language 1
                            ' had text for it.
                            ctl1.Visible = False
                        End If
                        If gDailyLivingText(iCount).sStatement2 <> "" Then
                            CObj(ctl2).zSaveValue = ctl2.Text
                            ctl2.Text = gDailyLivingText(iCount).sStatement2
                        Else
                            ctl2.Visible = False
                        End If
                        If gDailyLivingText(iCount).sStatement3 <> "" Then
                            CObj(ctl3).zSaveValue = ctl3.Text
                            ctl3.Text = gDailyLivingText(iCount).sStatement3
                        Else
                            ctl3.Visible = False
                        End If
                        If gDailyLivingText(iCount).sStatement4 <> "" Then
                            CObj(ctl4).zSaveValue = ctl4.Text
                            ctl4.Text = gDailyLivingText(iCount).sStatement4
                        Else
                            ctl4.Visible = False
                        End If
                        If gDailyLivingText(iCount).sStatement5 <> "" Then
                            CObj(ctl5).zSaveValue = ctl5.Text
                            ctl5.Text = gDailyLivingText(iCount).sStatement5
                        Else
                            ctl5.Visible = False
                        End If
                        If gDailyLivingText(iCount).sStatement6 <> "" Then
                            CObj(ctl6).zSaveValue = ctl6.Text
                            ctl6.Text = gDailyLivingText(iCount).sStatement6
                        Else
                            ctl6.Visible = False
                        End If
                    End If
                End If
                iCount += 1
            End While
        End If
    End Function

    ''' <summary>
    ''' Fills a question label and three controls from the 1-to-10 cache, using the same two-pass
    ''' language scheme as DisplayDailyLiving.
    ''' </summary>
    Public Shared Function DisplayDailyLiving1To10(ByVal ScreenId As Integer, ByVal QuestionNo As Integer, ByVal ctl1 As Control, ByVal ctl2 As Control, ByVal ctl3 As Control, ByRef dbColumn As String, ByRef dbColumn2 As String, ByVal lblQuestionNo As Control)
        Dim iCount As Integer

        Dim ch() As Char = {Convert.ToChar("~")}

        ' Question numbers above 1 are added to ScreenId: with ScreenId 100, question 1 reads
        ' entry 100, question 2 entry 102 and question 3 entry 103.
        If QuestionNo > 1 Then ScreenId += QuestionNo

        While iCount <= gDailyLivingText1To10.GetUpperBound(0)
            If gDailyLivingText1To10(iCount).ScreenId = ScreenId And gDailyLivingText1To10(iCount).LanguageId = 1 Then
                ' Here element 0 of the split screen data becomes the question label text and
                ' element 1 the column name; dbColumn2 is not assigned.
                If gDailyLivingText1To10(iCount).sScreenData <> "" Then
                    Dim dblocation As String() = gDailyLivingText1To10(iCount).sScreenData.Split(ch)
                    lblQuestionNo.Text = dblocation(0)
                    dbColumn = dblocation(1)
                End If
                If gDailyLivingText1To10(iCount).sStatement1 <> "" Then
                    ctl1.Text = gDailyLivingText1To10(iCount).sStatement1
                Else
                    ctl1.Visible = False
                End If
                If gDailyLivingText1To10(iCount).sStatement2 <> "" Then
                    ctl2.Text = gDailyLivingText1To10(iCount).sStatement2
                Else
                    ctl2.Visible = False
                End If
                If gDailyLivingText1To10(iCount).sStatement3 <> "" Then
                    ctl3.Text = gDailyLivingText1To10(iCount).sStatement3
                Else
                    ctl3.Visible = False
                End If
            End If
            iCount += 1
        End While
        iCount = 0
        ' Unlike DisplayDailyLiving, this pass replaces the text without saving the previous
        ' value.
        If gRunAsKiosk And gnCurrentPatientLanguageId > 1 Then
            While iCount <= gDailyLivingText1To10.GetUpperBound(0)
                If gDailyLivingText1To10(iCount).ScreenId = ScreenId Then
                    If gDailyLivingText1To10(iCount).LanguageId = gnCurrentPatientLanguageId Then
                        If gDailyLivingText1To10(iCount).sScreenData <> "" Then
                            Dim dblocation As String() = gDailyLivingText1To10(iCount).sScreenData.Split(ch)
                            lblQuestionNo.Text = dblocation(0)
                            dbColumn = dblocation(1)
                        End If
                        If gDailyLivingText1To10(iCount).sStatement1 <> "" Then
                            ctl1.Text = gDailyLivingText1To10(iCount).sStatement1
                        Else
                            ctl1.Visible = False
                        End If
                        If gDailyLivingText1To10(iCount).sStatement2 <> "" Then
                            ctl2.Text = gDailyLivingText1To10(iCount).sStatement2
                        Else
                            ctl2.Visible = False
                        End If
                        If gDailyLivingText1To10(iCount).sStatement3 <> "" Then
                            ctl3.Text = gDailyLivingText1To10(iCount).sStatement3
                        Else
                            ctl3.Visible = False
                        End If
                    End If
                End If
                iCount += 1
            End While
        End If
    End Function

    ''' <summary>
    ''' Leaves the tooltip unchanged on OS versions below 5.1. Otherwise it overwrites the native
    ''' window style with the popup, balloon and no-fade flags in one SetWindowLong call, replacing
    ''' any other style bits.
    ''' </summary>
    Public Shared Sub SetBalloonStyle(ByVal toolTip As ToolTip)
        If Environment.OSVersion.Version < New Version(5, 1) Then
            Return
        End If
        ' GetNativeWindow throws if the tooltip has no handle yet, so call this after the tooltip
        ' window exists.
        Dim window As NativeWindow = GetNativeWindow(toolTip)
        SetWindowLong(window.Handle, GWL_STYLE, CInt(WS_POPUP Or TTS_BALLOON Or TTS_NOFADE))
    End Sub

    Public Shared Sub SetBackColor(ByVal toolTip As ToolTip, ByVal color As color)
        ' ToWin32 yields the COLORREF integer the native tooltip expects, with red in the low
        ' byte, passed as the message's wParam.
        Dim rgba As Int32 = System.Drawing.ColorTranslator.ToWin32(color)
        Dim window As NativeWindow = GetNativeWindow(toolTip)
        SendMessage(window.Handle.ToInt32(), TTM_SETTIPBKCOLOR, rgba, 0)
    End Sub

    ''' <summary>
    ''' Reads the ToolTip's non-public window field by reflection, so it depends on the framework's
    ''' internal field name.
    ''' </summary>
    Private Shared Function GetNativeWindow(ByVal toolTip As ToolTip) As NativeWindow
        'Use reflection to get at the Tooltip's private window field
        Dim toolTipType As Type = toolTip.GetType()
        Dim windowField As System.Reflection.FieldInfo = toolTipType.GetField("window", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Instance)
        Dim window As NativeWindow = CType(windowField.GetValue(toolTip), NativeWindow)
        ' A zero handle means the native tooltip window has not been created yet; the method
        ' throws ArgumentNullException rather than return an unusable window.
        If window.Handle.ToInt32() = 0 Then
            Throw New ArgumentNullException("window handle is not crated.")
        End If
        Return window
    End Function

    ''' <summary>
    ''' Resolves a visit to its patient and case ids, then passes them with the visit id to the
    ''' three-argument overload. A visit with no row leaves both ids 0; if several rows match, the
    ''' last one wins.
    ''' </summary>
    Public Shared Function PatientComplaintsPopulate(ByVal VisitId As Integer) As ArrayList
        Dim dr As SqlClient.SqlDataReader
        Dim sqlstr As String
        Dim lPatientId As Integer
        Dim lCaseId As Integer
        sqlstr = "select patient_id, case_id from visits where visit_id = " & VisitId.ToString
        dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sqlstr)
        While dr.Read
            lPatientId = intNullToEmpty(dr.Item(0))
            lCaseId = intNullToEmpty(dr.Item(1))
        End While
        dr.Close()
        Return PatientComplaintsPopulate(lPatientId, lCaseId, VisitId)
    End Function

    ''' <summary>
    ''' Uses the current patient, case and visit globals, so they must be set before calling.
    ''' </summary>
    Public Shared Function PatientComplaintsPopulate() As ArrayList
        Return PatientComplaintsPopulate(gnCurrentPatientId, gnCurrentCaseId, gnCurrentVisitId)
    End Function

End Class
