' These shared helpers load one visit's patient complaints from SQL and build the display and
' print text for each one. They also copy screen pixels behind a control into a bitmap.
' PatientComplaintsPopulate reads each complaint row and then reads that complaint's chosen
' options over the second connection. It sorts those options by option type into description lists
' and print lists, and hands them to ComplaintBuildFullText. ComplaintBuildFullText fills the area
' names, the per-section text, the multi-line summary and the one-line summary. It joins each list
' through ComplaintGetSelectedItems and strips leading line breaks with ReplaceLeadingNewLineChar.
' The two screenshot functions copy from the desktop device context into a new Bitmap that the
' caller receives.
Imports System

Imports System.Data
Imports System.Data.SqlClient

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Imports Chilkat

Imports melralin.solutions.swdbhelper

Partial Public Class swglobals


    ''' <summary>
    ''' Returns one structPatientCompliants per patient_complaints row matching all three ids, in
    ''' sequence_no order, or an empty list when none match. The ids are written into the SQL text
    ''' as integers. A complaint whose image_areas_id has no image_areas row is dropped by the join.
    ''' </summary>
    Public Shared Function PatientComplaintsPopulate(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal VisitId As Integer) As ArrayList

        Dim DR As SqlDataReader
        Dim DR_Details As SqlDataReader
        Dim ComplaintNumber As Integer = 1


        ' Each option group has a description list and, except Site, three print lists. One entry
        ' is added to every list of a group per detail row, so index n refers to the same option
        ' in all four lists.
        Dim a_Pallative As New ArrayList
        Dim a_PallativePrint1 As New ArrayList
        Dim a_PallativePrint2 As New ArrayList
        Dim a_PallativePrint3 As New ArrayList

        Dim a_Provocative As New ArrayList
        Dim a_ProvocativePrint1 As New ArrayList
        Dim a_ProvocativePrint2 As New ArrayList
        Dim a_ProvocativePrint3 As New ArrayList

        Dim a_Quality As New ArrayList
        Dim a_QualityPrint1 As New ArrayList
        Dim a_QualityPrint2 As New ArrayList
        Dim a_QualityPrint3 As New ArrayList

        Dim a_Radiating As New ArrayList
        Dim a_RadiatingPrint1 As New ArrayList
        Dim a_RadiatingPrint2 As New ArrayList
        Dim a_RadiatingPrint3 As New ArrayList

        Dim a_Site As New ArrayList

        Dim a_Timing As New ArrayList
        Dim a_TimingPrint1 As New ArrayList
        Dim a_TimingPrint2 As New ArrayList
        Dim a_TimingPrint3 As New ArrayList

        Dim a_SideEffects As New ArrayList
        Dim a_SideEffectsPrint1 As New ArrayList
        Dim a_SideEffectsPrint2 As New ArrayList
        Dim a_SideEffectsPrint3 As New ArrayList

        Dim a_Specifics As New ArrayList
        Dim a_SpecificsPrint1 As New ArrayList
        Dim a_SpecificsPrint2 As New ArrayList
        Dim a_SpecificsPrint3 As New ArrayList

        Dim OptionTypeDescription As String

        Dim PallativeComments As String
        Dim ProvocativeComments As String
        Dim QualityComments As String
        Dim RadiatingComments As String
        Dim SideEffectsComments As String
        Dim SpecificsComments As String
        Dim TimingComments As String
        Dim OnSetComments As String

        Dim ComplaintsList As New ArrayList
        Dim ComplaintItem As structPatientCompliants

        Dim sql As String


        ' The DR.Item and GetString indexes below depend on this select list's order: 0 is
        ' image_areas_id, 1 is complaint_id, 7 is b.description (the area name), 16 is sequence_no
        ' and 17 is onset_comments. Inserting or reordering columns shifts every one of them.
        sql = "select a.image_areas_id, complaint_id, onset,location,severity,pain_level,a.overall_comments, b.description, pallative_comments,provocative_comments,quality_comments,radiating_comments,site_comments,timing_comments,side_effects_comments,specifics_comments, a.sequence_no, onset_comments, b.coordinates, feeling_today, assessment_today, pain_type, frequency, new_condition, a.body_side, onset_at_accident, onset_after_accident from patient_complaints a, image_areas b where a.patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString & " and visit_id = " & VisitId.ToString & " and a.image_areas_id = b.image_areas_id "
        sql = sql & " order by a.sequence_no"

        ' This reader stays open for the whole outer loop, which is why the detail query per
        ' complaint goes through gDBConnection3 instead of this connection.
        DR = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)

        While DR.Read

            ' The lists are shared across loop passes, so they must be emptied here; otherwise one
            ' complaint's options would be carried into the text of the next one.
            a_Pallative.Clear()
            a_PallativePrint1.Clear()
            a_PallativePrint2.Clear()
            a_PallativePrint3.Clear()

            a_Provocative.Clear()
            a_ProvocativePrint1.Clear()
            a_ProvocativePrint2.Clear()
            a_ProvocativePrint3.Clear()

            a_Quality.Clear()
            a_QualityPrint1.Clear()
            a_QualityPrint2.Clear()
            a_QualityPrint3.Clear()

            a_Radiating.Clear()
            a_RadiatingPrint1.Clear()
            a_RadiatingPrint2.Clear()
            a_RadiatingPrint3.Clear()

            a_Site.Clear()

            a_Timing.Clear()
            a_TimingPrint1.Clear()
            a_TimingPrint2.Clear()
            a_TimingPrint3.Clear()

            a_SideEffects.Clear()
            a_SideEffectsPrint1.Clear()
            a_SideEffectsPrint2.Clear()
            a_SideEffectsPrint3.Clear()

            a_Specifics.Clear()
            a_SpecificsPrint1.Clear()
            a_SpecificsPrint2.Clear()
            a_SpecificsPrint3.Clear()

            ComplaintItem = New structPatientCompliants
            ComplaintItem.Onset = dtNullToEmpty(DR.Item(2))
            ComplaintItem.Location = sNullToEmpty(DR.Item(3))
            ComplaintItem.Severity = sNullToEmpty(DR.Item(4))
            ComplaintItem.PainLevel = sNullToEmpty(DR.Item(5))

            ComplaintItem.PainType = sNullToEmpty(DR.Item(21))
            ComplaintItem.Frequency = sNullToEmpty(DR.Item(22))
            ComplaintItem.NewCondition = sNullToEmpty(DR.Item(23))
            ComplaintItem.BodySide = sNullToEmpty(DR.Item(24))
            ComplaintItem.OnsetAtAccident = sNullToEmpty(DR.Item(25))
            ComplaintItem.OnsetAfterAccident = sNullToEmpty(DR.Item(26))

            ComplaintItem.FeelingToday = sNullToEmpty(DR.Item(19))
            ComplaintItem.AssessmentToday = sNullToEmpty(DR.Item(20))

            ComplaintItem.OverallComments = sNullToEmpty(DR.Item(6))
            ' These three values go through ToString and CInt, so a null or non-numeric column
            ' here throws instead of being mapped to a default.
            ComplaintItem.ComplaintId = CInt(DR.Item(1).ToString)
            ComplaintItem.SequenceNo = CInt(DR.Item(16).ToString)
            ComplaintItem.ImageAreaId = CInt(DR.Item(0).ToString)

            ' The comment columns are kept in locals as well as on the item because
            ' ComplaintBuildFullText takes each one as its own argument.
            OnSetComments = sNullToEmpty(DR.Item(17))

            PallativeComments = sNullToEmpty(DR.Item(8))
            ProvocativeComments = sNullToEmpty(DR.Item(9))
            QualityComments = sNullToEmpty(DR.Item(10))
            RadiatingComments = sNullToEmpty(DR.Item(11))
            SideEffectsComments = sNullToEmpty(DR.Item(14))
            SpecificsComments = sNullToEmpty(DR.Item(15))
            TimingComments = sNullToEmpty(DR.Item(13))

            ComplaintItem.OnsetComment = OnSetComments
            ComplaintItem.PallativeComment = PallativeComments
            ComplaintItem.ProvocativeComment = ProvocativeComments
            ComplaintItem.QualityComment = QualityComments
            ComplaintItem.RadiatingComment = RadiatingComments
            ComplaintItem.SideEffectsComment = SideEffectsComments
            ComplaintItem.SpecificsComment = SpecificsComments
            ComplaintItem.TimingComment = TimingComments

            ' Column 1 (the option type) picks the group, column 2 is the text added to the
            ' description list, and columns 5 to 7 feed the three print lists. Rows are ordered by
            ' the first select column and then by sequence_no, which sets the order of items in
            ' every joined list.
            sql = "select c.description, d.option_type, d.description, b.sequence_no, a.option_type_id, d.print_desc1, d.print_desc2, d.print_desc3 "
            sql = sql & " from patient_complaints_detail a, image_areas_options_types b, image_areas_options c, image_option_types d "
            sql = sql & " where a.complaint_id = " & ComplaintItem.ComplaintId.ToString & " and a.option_id = b.option_id and a.option_type_id = b.option_type_id and b.option_id = c.option_id and b.option_type_id = d.option_type_id "
            sql = sql & "order by 1,4"


            DR_Details = dbHelper.ExecuteReader(gDBConnection3, CommandType.Text, sql)

            While DR_Details.Read
                ' The trimmed type must equal one of the Case labels below; a detail row of any
                ' other type is read and skipped.
                OptionTypeDescription = DR_Details.GetString(1).Trim

                Select Case OptionTypeDescription

                    Case "Pallative"

                        ' GetString throws on a database null, so for every matched type the
                        ' description and all three print columns must be non-null. The Site case
                        ' reads only column 2.
                        a_Pallative.Add(DR_Details.GetString(2))
                        a_PallativePrint1.Add(DR_Details.GetString(5))
                        a_PallativePrint2.Add(DR_Details.GetString(6))
                        a_PallativePrint3.Add(DR_Details.GetString(7))

                    Case "Provocative"
                        a_Provocative.Add(DR_Details.GetString(2))
                        a_ProvocativePrint1.Add(DR_Details.GetString(5))
                        a_ProvocativePrint2.Add(DR_Details.GetString(6))
                        a_ProvocativePrint3.Add(DR_Details.GetString(7))

                    Case "Quality"
                        a_Quality.Add(DR_Details.GetString(2))
                        a_QualityPrint1.Add(DR_Details.GetString(5))
                        a_QualityPrint2.Add(DR_Details.GetString(6))
                        a_QualityPrint3.Add(DR_Details.GetString(7))

                    Case "Radiating"
                        a_Radiating.Add(DR_Details.GetString(2))
                        a_RadiatingPrint1.Add(DR_Details.GetString(5))
                        a_RadiatingPrint2.Add(DR_Details.GetString(6))
                        a_RadiatingPrint3.Add(DR_Details.GetString(7))

                    Case "Site"
                        a_Site.Add(DR_Details.GetString(2))

                    Case "Timing"
                        a_Timing.Add(DR_Details.GetString(2))
                        a_TimingPrint1.Add(DR_Details.GetString(5))
                        a_TimingPrint2.Add(DR_Details.GetString(6))
                        a_TimingPrint3.Add(DR_Details.GetString(7))

                    Case "Side Effects"
                        a_SideEffects.Add(DR_Details.GetString(2))
                        a_SideEffectsPrint1.Add(DR_Details.GetString(5))
                        a_SideEffectsPrint2.Add(DR_Details.GetString(6))
                        a_SideEffectsPrint3.Add(DR_Details.GetString(7))

                    Case "Specifics"
                        a_Specifics.Add(DR_Details.GetString(2))
                        a_SpecificsPrint1.Add(DR_Details.GetString(5))
                        a_SpecificsPrint2.Add(DR_Details.GetString(6))
                        a_SpecificsPrint3.Add(DR_Details.GetString(7))

                End Select

            End While

            ' Closing here, before the next outer Read, frees gDBConnection3 for the next
            ' complaint's detail query.
            DR_Details.Close()

            ' The space makes the side and the area name read as words, e.g. side "Left" and area
            ' "Knee" give "Left Knee". With no side the area name has no leading space. The
            ' trailing space also stays in ComplaintItem.BodySide.
            If ComplaintItem.BodySide <> "" Then

                ComplaintItem.BodySide = ComplaintItem.BodySide & " "

            End If

            ' All three area fields start out equal. ComplaintBuildFullText may then overwrite
            ' ComplaintArea and Print1ComplaintArea, while ComplaintOriginalArea keeps this value
            ' for it to append.
            ComplaintItem.ComplaintOriginalArea = ComplaintItem.BodySide & DR.GetString(7)
            ComplaintItem.ComplaintArea = ComplaintItem.BodySide & DR.GetString(7)

            ComplaintItem.Print1ComplaintArea = ComplaintItem.BodySide & DR.GetString(7)

            ' ComplaintItem is passed ByRef, so this call sets FullTextNoNewline, the section
            ' Comments and List fields, DetailsAvailable and the area fields on it directly. The
            ' Print fields below are filled afterwards and are not used by it. The onset is passed
            ' as short-date text.
            ComplaintItem.FullText = ComplaintBuildFullText(ComplaintItem, DR.GetString(7), ComplaintItem.Onset.ToShortDateString, ComplaintItem.Location, ComplaintItem.Severity, ComplaintItem.PainLevel, ComplaintItem.OverallComments, a_Pallative, a_Provocative, a_Quality, a_Radiating, a_Site, a_Timing, a_SideEffects, a_Specifics, OnSetComments, PallativeComments, ProvocativeComments, QualityComments, RadiatingComments, SideEffectsComments, SpecificsComments, TimingComments, a_SpecificsPrint1)

            ' Each print field is its list joined with ", " and lowercased; an empty list yields
            ' "".
            ComplaintItem.PallativePrint1 = ComplaintGetSelectedItems(a_PallativePrint1)
            ComplaintItem.PallativePrint2 = ComplaintGetSelectedItems(a_PallativePrint2)
            ComplaintItem.PallativePrint3 = ComplaintGetSelectedItems(a_PallativePrint3)

            ComplaintItem.ProvocativePrint1 = ComplaintGetSelectedItems(a_ProvocativePrint1)
            ComplaintItem.ProvocativePrint2 = ComplaintGetSelectedItems(a_ProvocativePrint2)
            ComplaintItem.ProvocativePrint3 = ComplaintGetSelectedItems(a_ProvocativePrint3)

            ComplaintItem.QualityPrint1 = ComplaintGetSelectedItems(a_QualityPrint1)
            ComplaintItem.QualityPrint2 = ComplaintGetSelectedItems(a_QualityPrint2)
            ComplaintItem.QualityPrint3 = ComplaintGetSelectedItems(a_QualityPrint3)

            ComplaintItem.RadiatingPrint1 = ComplaintGetSelectedItems(a_RadiatingPrint1)
            ComplaintItem.RadiatingPrint2 = ComplaintGetSelectedItems(a_RadiatingPrint2)
            ComplaintItem.RadiatingPrint3 = ComplaintGetSelectedItems(a_RadiatingPrint3)

            ComplaintItem.TimingPrint1 = ComplaintGetSelectedItems(a_TimingPrint1)
            ComplaintItem.TimingPrint2 = ComplaintGetSelectedItems(a_TimingPrint2)
            ComplaintItem.TimingPrint3 = ComplaintGetSelectedItems(a_TimingPrint3)

            ComplaintItem.SideEffectsPrint1 = ComplaintGetSelectedItems(a_SideEffectsPrint1)
            ComplaintItem.SideEffectsPrint2 = ComplaintGetSelectedItems(a_SideEffectsPrint2)
            ComplaintItem.SideEffectsPrint3 = ComplaintGetSelectedItems(a_SideEffectsPrint3)

            ComplaintItem.SpecificsPrint1 = ComplaintGetSelectedItems(a_SpecificsPrint1)
            ComplaintItem.SpecificsPrint2 = ComplaintGetSelectedItems(a_SpecificsPrint2)
            ComplaintItem.SpecificsPrint3 = ComplaintGetSelectedItems(a_SpecificsPrint3)

            ComplaintsList.Add(ComplaintItem)

            ComplaintNumber = ComplaintNumber + 1

        End While

        DR.Close()

        Return ComplaintsList

    End Function

    ''' <summary>
    ''' Sections go into the result in a fixed order: Specifics, Onset, the Frequency/Severity/Pain
    ''' Level line, Comments, Better When, Worse When, Quality, Radiating, Timing, Side Effects.
    ''' Each section opens with CrLf, and the first one is removed at the end. FullTextNoNewline
    ''' collects the same sections in the same order, separated by "; ".
    ''' </summary>
    Private Shared Function ComplaintBuildFullText(ByRef AreaComplaints As structPatientCompliants, ByVal ComplaintArea As String, ByVal onset As String, ByVal location As String, ByVal severity As String, ByVal painlevel As String, ByVal overallComments As String, ByVal PallativeDetail As ArrayList, ByVal ProvocativeDetail As ArrayList, ByVal QualityDetail As ArrayList, ByVal RadiatingDetail As ArrayList, ByVal SiteDetail As ArrayList, ByVal TimingDetail As ArrayList, ByVal SideEffectsDetail As ArrayList, ByVal SpecificsDetail As ArrayList, ByVal OnsetComments As String, ByVal PallativeComments As String, ByVal ProvocativeComments As String, ByVal QualityComments As String, ByVal RadiatingComments As String, ByVal SideEffectsComments As String, ByVal SpecificsComments As String, ByVal TimingComments As String, ByVal SpecificsPrint1 As ArrayList) As String


        Dim FullText As String = ""
        Dim Line As String
        Dim UseOnset As String


        ' FullTextNoNewline is built only by appending, so it must start empty for each complaint.
        AreaComplaints.FullTextNoNewline = ""

        ' An empty onset arrives as the short-date text of DateTime.MinValue, in the current
        ' culture or in these two spellings; any other text is shown as the onset.
        If onset = "1/1/0001" Or onset = "01/01/0001" Or onset = Date.MinValue.ToShortDateString Then
            onset = ""
        End If

        ' The onset shown falls back in order: the date text, then OnsetAtAccident, then
        ' OnsetAfterAccident, and otherwise nothing.
        UseOnset = ""

        If onset <> "" And onset <> "1/1/0001" And onset <> "01/01/0001" Then

            UseOnset = onset

        Else

            If AreaComplaints.OnsetAtAccident <> "" Then

                UseOnset = AreaComplaints.OnsetAtAccident

            Else

                If AreaComplaints.OnsetAfterAccident <> "" Then

                    UseOnset = AreaComplaints.OnsetAfterAccident

                End If

            End If

        End If

        ' This section runs before the location step below because it replaces ComplaintArea
        ' outright, which would otherwise lose a location prefix.
        If SpecificsDetail.Count > 0 Or SpecificsComments <> "" Then

            Line = ""

            If SpecificsDetail.Count > 0 Then

                ' Chosen specifics replace the area name. For example, options "Medial" and
                ' "Lateral" give ComplaintArea "medial, lateral". Print1ComplaintArea comes from
                ' the print_desc1 list in proper case, e.g. "Medial, Lateral".
                AreaComplaints.ComplaintArea = ComplaintGetSelectedItems(SpecificsDetail)
                AreaComplaints.Print1ComplaintArea = StrConv(ComplaintGetSelectedItems(SpecificsPrint1), VbStrConv.ProperCase)

                ' For area id 26 the original area text is appended to ComplaintArea only;
                ' Print1ComplaintArea keeps the specifics alone.
                If AreaComplaints.ImageAreaId = 26 Then

                    AreaComplaints.ComplaintArea = AreaComplaints.ComplaintArea & " " & AreaComplaints.ComplaintOriginalArea

                End If


                If AreaComplaints.ImageAreaId = 1000 Or AreaComplaints.ImageAreaId = 1001 Or AreaComplaints.ImageAreaId = 1002 Then

                    AreaComplaints.Print1ComplaintArea = StrConv(ReplaceLastCommaWithAnd(AreaComplaints.ComplaintArea) & " " & AreaComplaints.ComplaintOriginalArea, VbStrConv.ProperCase)
                    AreaComplaints.ComplaintArea = AreaComplaints.ComplaintArea & " " & AreaComplaints.ComplaintOriginalArea

                End If

                ' With options chosen, the comment stands alone without a "Specifics:" label. Its
                ' trailing CrLf plus the next section's leading CrLf leave a blank line in
                ' FullText.
                If SpecificsComments <> "" Then

                    Line = Line & vbCrLf & SpecificsComments & vbCrLf

                End If

            Else

                Line = Line & vbCrLf & "Specifics: " & SpecificsComments & vbCrLf

            End If

            FullText = FullText & Line

            ' The CrLf pairs are deleted, not replaced by spaces. When options are chosen but
            ' there is no comment, Line is "" and only a bare "; " is appended.
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.SpecificsComments = ReplaceLeadingNewLineChar(Line)

        End If

        ' An onset with no comments gives "Onset: <date>". Comments with no onset give "Onset:
        ' <comments>". Both together give the onset, then the comments on the next line.
        If UseOnset <> "" Or OnsetComments <> "" Then

            Line = ""

            If UseOnset <> "" Then

                Line = Line & vbCrLf & "Onset: " & UseOnset

                If OnsetComments <> "" Then

                    Line = Line & vbCrLf & OnsetComments

                End If

            Else

                Line = Line & vbCrLf & "Onset: " & OnsetComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.OnsetComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' The location is prefixed to each area field separately, and only if that field does not
        ' already contain it. For example, location "Upper" and area "Left Knee" give "Upper Left
        ' Knee".
        If location <> "" Then

            If AreaComplaints.ComplaintArea.IndexOf(location) = -1 Then

                AreaComplaints.ComplaintArea = location & " " & AreaComplaints.ComplaintArea

            End If

            If AreaComplaints.Print1ComplaintArea.IndexOf(location) = -1 Then

                AreaComplaints.Print1ComplaintArea = location & " " & AreaComplaints.Print1ComplaintArea

            End If

        End If

        ' Frequency, severity and pain level share one line, each item prefixed with ", " except
        ' Frequency. Pain level alone does not set DetailsAvailable, and the line is not stored in
        ' a separate field.
        Line = ""

        If AreaComplaints.Frequency <> "" Then

            Line = Line & "Frequency: " & AreaComplaints.Frequency
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; Frequency: " & AreaComplaints.Frequency
            AreaComplaints.DetailsAvailable = True

        End If

        If severity <> "" Then

            Line = Line & ", Severity: " & severity
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; Severity: " & severity
            AreaComplaints.DetailsAvailable = True

        End If

        If painlevel <> "" Then

            Line = Line & ", Pain Level: " & painlevel
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; Pain Level: " & painlevel

        End If

        If Line <> "" Then

            ' With no frequency the line starts with ", ", which is removed here. For example, ",
            ' Severity: Mild, Pain Level: 4" becomes "Severity: Mild, Pain Level: 4".
            If Line.Substring(0, 1) = "," Then
                Line = Line.Remove(0, 2)
            End If

            FullText = FullText & vbCrLf & Line

        End If

        If overallComments <> "" Then

            FullText = FullText & vbCrLf & "Comments: " & overallComments
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; Comments: " & overallComments
            AreaComplaints.DetailsAvailable = True

        End If

        ' Example: options "Rest" and "Ice" with comment "After stretching" give the Line "CrLf
        ' Better When: rest, ice CrLf After stretching". PallativeList becomes "rest, ice", and
        ' PallativeComments becomes the same text without its first CrLf. The one-line part is ";
        ' Better When: rest, iceAfter stretching".
        If PallativeDetail.Count > 0 Or PallativeComments <> "" Then

            Line = ""

            If PallativeDetail.Count > 0 Then

                Line = Line & vbCrLf & "Better When: " & ComplaintGetSelectedItems(PallativeDetail)
                ' List fields are set only when options were chosen; with comments alone they keep
                ' whatever value the item already had.
                AreaComplaints.PallativeList = ComplaintGetSelectedItems(PallativeDetail)

                If PallativeComments <> "" Then

                    Line = Line & vbCrLf & PallativeComments

                End If

            Else

                Line = Line & vbCrLf & "Better When: " & PallativeComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.PallativeComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' Same pattern as Better When, labelled "Worse When", filling ProvocativeList and
        ' ProvocativeComments.
        If ProvocativeDetail.Count > 0 Or ProvocativeComments <> "" Then

            Line = ""

            If ProvocativeDetail.Count > 0 Then

                Line = Line & vbCrLf & "Worse When: " & ComplaintGetSelectedItems(ProvocativeDetail)
                AreaComplaints.ProvocativeList = ComplaintGetSelectedItems(ProvocativeDetail)

                If ProvocativeComments <> "" Then

                    Line = Line & vbCrLf & ProvocativeComments

                End If

            Else

                Line = Line & vbCrLf & "Worse When: " & ProvocativeComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.ProvocativeComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' Same pattern as Better When, labelled "Quality", filling QualityList and
        ' QualityComments.
        If QualityDetail.Count > 0 Or QualityComments <> "" Then

            Line = ""

            If QualityDetail.Count > 0 Then

                Line = Line & vbCrLf & "Quality: " & ComplaintGetSelectedItems(QualityDetail)
                AreaComplaints.QualityList = ComplaintGetSelectedItems(QualityDetail)

                If QualityComments <> "" Then

                    Line = Line & vbCrLf & QualityComments

                End If

            Else

                Line = Line & vbCrLf & "Quality: " & QualityComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.QualityComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' Same pattern as Better When, labelled "Radiating", filling RadiatingList and
        ' RadiatingComments.
        If RadiatingDetail.Count > 0 Or RadiatingComments <> "" Then

            Line = ""

            If RadiatingDetail.Count > 0 Then

                Line = Line & vbCrLf & "Radiating: " & ComplaintGetSelectedItems(RadiatingDetail)
                AreaComplaints.RadiatingList = ComplaintGetSelectedItems(RadiatingDetail)

                If RadiatingComments <> "" Then

                    Line = Line & vbCrLf & RadiatingComments

                End If

            Else

                Line = Line & vbCrLf & "Radiating: " & RadiatingComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.RadiatingComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' Same pattern as Better When, labelled "Timing", filling TimingList and TimingComments.
        If TimingDetail.Count > 0 Or TimingComments <> "" Then

            Line = ""

            If TimingDetail.Count > 0 Then

                Line = Line & vbCrLf & "Timing: " & ComplaintGetSelectedItems(TimingDetail)
                AreaComplaints.TimingList = ComplaintGetSelectedItems(TimingDetail)

                If TimingComments <> "" Then

                    Line = Line & vbCrLf & TimingComments

                End If

            Else

                Line = Line & vbCrLf & "Timing: " & TimingComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.TimingComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' Same pattern as Better When, labelled "Side Effects", filling SideEffectsList and
        ' SideEffectsComments.
        If SideEffectsDetail.Count > 0 Or SideEffectsComments <> "" Then

            Line = ""

            If SideEffectsDetail.Count > 0 Then

                Line = Line & vbCrLf & "Side Effects: " & ComplaintGetSelectedItems(SideEffectsDetail)
                AreaComplaints.SideEffectsList = ComplaintGetSelectedItems(SideEffectsDetail)

                If SideEffectsComments <> "" Then

                    Line = Line & vbCrLf & SideEffectsComments

                End If

            Else

                Line = Line & vbCrLf & "Side Effects: " & SideEffectsComments

            End If

            FullText = FullText & Line

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline & "; " & Replace(Line, vbCrLf, "", , , CompareMethod.Text)

            AreaComplaints.SideEffectsComments = ReplaceLeadingNewLineChar(Line)
            AreaComplaints.DetailsAvailable = True

        End If

        ' This drops only the first character, the ";" of the first "; " separator, so ";
        ' Severity: Mild" becomes " Severity: Mild". The length check leaves an empty result as
        ' "".
        If AreaComplaints.FullTextNoNewline.Length > 0 Then

            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline.Substring(1, AreaComplaints.FullTextNoNewline.Length - 1)

        End If


        ' This removes the CrLf that opened the first section. If no section had content, the
        ' result is "".
        FullText = ReplaceLeadingNewLineChar(FullText)

        Return FullText

    End Function

    ''' <summary>
    ''' Joins the list items with ", " and lowercases the whole result. For example, "Decreased ROM"
    ''' and "Stiffness" give "decreased ROM, stiffness". An empty list returns "".
    ''' </summary>
    Private Shared Function ComplaintGetSelectedItems(ByVal alist As ArrayList) As String

        Dim FullText As String = ""
        Dim FullTextLower As String


        If alist.Count = 0 Then

            Return ""

        Else

            For i As Integer = 0 To alist.Count - 1

                If i = 0 Then

                    FullText = alist(i)

                Else

                    FullText = FullText + ", " + alist(i)

                End If

            Next

            ' Lowercasing turns "ROM" into "rom", so the replacement restores the capitals for
            ' that one phrase; every other capital stays lowercase.
            FullTextLower = FullText.ToLower

            If InStr(FullTextLower, "decreased rom") > -1 Then

                FullTextLower = Replace(FullTextLower, "decreased rom", "decreased ROM")

            End If

        End If

        Return FullTextLower

    End Function

    ''' <summary>
    ''' Removes a single CrLf from the front of the text only when the text starts with one. A
    ''' second leading pair and any later pairs remain. The text must not be Nothing, because its
    ''' Length is read.
    ''' </summary>
    Public Shared Function ReplaceLeadingNewLineChar(ByVal s As String) As String

        If s.Length > 0 Then

            If s.StartsWith(vbCrLf) Then

                s = Replace(s, vbCrLf, "", 1, 1, CompareMethod.Text)

            End If

        End If

        Return s

    End Function

    ''' <summary>
    ''' Copies the pixels now on screen at the control's position, including anything from another
    ''' window drawn over it. The copy skips the top 45 pixels of the control's client area. The
    ''' caller owns the returned Bitmap.
    ''' </summary>
    Public Shared Function CreateScreenshot(ctl As Control) As Bitmap

        Dim bmp As Bitmap
        Dim g As Graphics
        Dim srcDC As IntPtr
        Dim desDC As IntPtr

        ' Get size of control
        Dim rect As Rectangle
        ' Bounds is in parent coordinates, so Right and Bottom include the control's offset inside
        ' its parent. For example, Bounds (10, 20, 800, 600) gives Right 810 and Bottom 620, which
        ' makes an 810 by 575 bitmap.
        rect = ctl.Bounds

        ' Get screen coordinates of control
        Dim rect2 As Rectangle
        ' The copy starts at the client area's screen origin, moved 45 pixels down to match the
        ' height trimmed from the bitmap.
        rect2 = ctl.RectangleToScreen(ctl.ClientRectangle)

        ' Create Bitmap with size of control
        bmp = New Bitmap(rect.Right, rect.Bottom - 45)

        ' Get Graphic object from Bitmap
        g = Graphics.FromImage(bmp)

        ' Get Desktop Device Context
        srcDC = GetDC(IntPtr.Zero)

        ' Get Bitmap Device Context
        desDC = g.GetHdc

        ' Copy Desktop to Bitmap
        BitBlt(desDC, 0, 0, rect.Right, rect.Bottom - 45, srcDC, rect2.X, rect2.Y + 45, SRCCOPY)

        ' Release Device Contexts
        g.ReleaseHdc(desDC)
        ' The device context must be released before the Graphics is disposed. The screen context
        ' taken with GetDC(IntPtr.Zero) is released against the same zero handle.
        g.Dispose()
        ReleaseDC(IntPtr.Zero, srcDC)

        Return bmp

    End Function

    ''' <summary>
    ''' Like CreateScreenshot, but it uses the control's own Width and Height without the 45-pixel
    ''' trim. It also stretches both the source rectangle and the bitmap size by ScaleFactor.
    ''' </summary>
    Public Shared Function CreateScreenshot2(ctl As Control) As Bitmap
        Dim bmp As Bitmap
        Dim g As Graphics
        Dim srcDC As IntPtr
        Dim desDC As IntPtr

        ' Get size of control
        Dim ctlBounds As Rectangle
        ctlBounds = ctl.Bounds

        ' Get screen coordinates of control
        Dim rect2 As Rectangle
        rect2 = ctl.RectangleToScreen(ctl.ClientRectangle)

        ' scale this shot to same factor as in use for other images (if different based on monitor resolution)
        Dim ScalingMultiplier As New ScalingFactor
        ' Only a factor above 1 changes anything; a factor of 1 or below leaves every offset and
        ' addition at 0.
        Dim ScaleFactor As Decimal = ScalingMultiplier.GetScalingFactor
        Dim xOffset As Integer = 0
        Dim yOffset As Integer = 0
        Dim addWidth As Integer = 0
        Dim addHeight As Integer = 0

        If ScaleFactor > 1 Then
            ' The math comes to x times (ScaleFactor minus 1), rounded as it is stored into an
            ' Integer. For example, a factor of 1.25 and screen x 200 give 200 * 25 = 5000, then
            ' 5000 / 100 = 50, so the copy starts at 250.
            xOffset = rect2.X * ((ScaleFactor * 100) - 100)
            yOffset = rect2.Y * ((ScaleFactor * 100) - 100)

            xOffset = xOffset / 100
            yOffset = yOffset / 100

            ' The size grows the same way. For example, width 800 at a factor of 1.25 adds 200,
            ' giving a 1000-pixel-wide bitmap and copy.
            addWidth = ctl.Width * ((ScaleFactor * 100) - 100)
            addHeight = ctl.Height * ((ScaleFactor * 100) - 100)

            addWidth = addWidth / 100
            addHeight = addHeight / 100
        End If

        ' Create Bitmap with size of control
        bmp = New Bitmap(ctl.Width + addWidth, ctl.Height + addHeight)

        ' Get Graphic object from Bitmap
        g = Graphics.FromImage(bmp)

        ' Get Desktop Device Context
        srcDC = GetDC(IntPtr.Zero)

        ' Get Bitmap Device Context
        desDC = g.GetHdc

        ' Copy Desktop to Bitmap
        BitBlt(desDC, 0, 0, ctl.Width + addWidth, ctl.Height + addHeight, srcDC, rect2.X + xOffset, rect2.Y + yOffset, SRCCOPY)

        ' Release Device Contexts
        g.ReleaseHdc(desDC)
        ' The device context is released before the Graphics is disposed, and the screen context
        ' is released last. The Bitmap itself is returned to the caller undisposed.
        g.Dispose()
        ReleaseDC(IntPtr.Zero, srcDC)

        Return bmp
    End Function

End Class
