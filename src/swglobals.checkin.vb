' Keeps check-in data in a SQL Server database in step with screen and external-system state,
' through shared helpers. The helpers look up rows in a ListView, keep a patient's "No Known
' Medications" placeholder consistent with their open medications, and fill combo boxes with
' configured options. They also record an arrival for whichever external system is enabled, delete
' every row tied to a visit, and record check-in, check-out or removal. Each database helper
' builds its SQL as text and runs it through ExecuteReader or ExecuteNonQuery on the shared
' gDBConnection1 connection. Global flags and settings such as gEclipseEnabled, gTimeOffset,
' gSystemOfficeId and gVisitTypesIgnored steer what is written. None of the methods here calls
' another, so they can be called in any order.
Imports melralin.solutions.swdbhelper.dbHelper
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Mail
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters.Binary
Imports melralin.solutions.SmtpClient
Imports melralin.solutions.MailMessage
Imports SocketTools.SmtpClient
Imports SocketTools.MailMessage
Imports SocketTools.Internet.Validator
Imports C1.Win.C1Schedule
Imports melralin.solutions.SmtpMailAttachment
Imports System.Xml.XPath
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Schema
Imports ChilkatDotNet
Partial Public Class swglobals

    ''' <summary>
    ''' Walks the rows in display order and compares value with each row's second column
    ''' (SubItems(1)), returning True at the first match and False for an empty list or no match; a
    ''' row with fewer than two subitems throws.
    ''' </summary>
    Public Shared Function DecisionStatusExist(ByVal value As String, ByVal list As ListView) As Boolean
        Dim p As ListViewItem
        For Each p In list.Items
            If value = p.SubItems(1).Text Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Matches on the same second column as DecisionStatusExist and returns the fourth column
    ''' (SubItems(3)) of the first matching row. When nothing matches it returns the text "False",
    ''' not an empty string, so callers must compare against that text; a matching row whose fourth
    ''' column holds "False" gives the same result.
    ''' </summary>
    Public Shared Function GetDismissInfo(ByVal value As String, ByVal list As ListView) As String
        Dim p As ListViewItem
        For Each p In list.Items
            If value = p.SubItems(1).Text Then
                Return p.SubItems(3).Text
            End If
        Next
        Return "False"
    End Function
#Region "Function Catalog"
    'PARTIAL CLASS
#End Region
#Region "Function"
    ''' <summary>
    ''' Sends one T-SQL batch that makes the placeholder row reflect the patient's real medications,
    ''' with three outcomes. If any other medication is still open, any placeholder rows are set
    ''' InActive with closed_dt '1/1/2000'. Otherwise an existing placeholder is set back to Active
    ''' with a null closed_dt. If there is no placeholder at all, a new Active one is inserted. For
    ''' example, a patient with one Ibuprofen row whose closed_dt is null takes the first branch.
    ''' </summary>
    Public Shared Function FixNoKnowMedications(ByVal PatientId As Integer) As Boolean
        Dim sQuery As String

        ' A medication counts as open when closed_dt is null or later than today. Today is written
        ' as the first ten characters of the "u" format, which is yyyy-MM-dd, so the literal does
        ' not depend on the machine's culture.
        sQuery = "     IF EXISTS (SELECT * FROM patient_medications WHERE patient_id = " & PatientId.ToString & " AND (closed_dt is null or closed_dt > '" & Today.ToString("u").Substring(0, 10) & "') AND medication != 'No Known Medications') "
        sQuery = sQuery & "    BEGIN "
        sQuery = sQuery & "        UPDATE patient_medications SET status = 'InActive', closed_dt = '1/1/2000' WHERE patient_id = " & PatientId.ToString & " AND medication = 'No Known Medications' "
        sQuery = sQuery & "    END"
        sQuery = sQuery & "    ELSE "
        sQuery = sQuery & "        IF EXISTS (SELECT * FROM patient_medications WHERE patient_id = " & PatientId.ToString & " AND medication = 'No Known Medications') "
        sQuery = sQuery & "        BEGIN "
        sQuery = sQuery & "            UPDATE patient_medications SET status = 'Active', closed_dt = null WHERE medication = 'No Known Medications' AND patient_id = " & PatientId.ToString
        sQuery = sQuery & "        END "
        sQuery = sQuery & "        ELSE "
        sQuery = sQuery & "        BEGIN "
        ' The new medications_id is the largest id in the whole table plus one, not per patient:
        ' with a table maximum of 118 the row gets 119, and on an empty table MAX returns null so
        ' the row gets 1.
        sQuery = sQuery & "            DECLARE @nMedications_id int"
        sQuery = sQuery & "            SELECT @nMedications_id = max(medications_id)"
        sQuery = sQuery & "            FROM patient_medications"
        sQuery = sQuery & "                IF @nMedications_id is null"
        sQuery = sQuery & "                    SELECT @nMedications_id = 1"
        sQuery = sQuery & "                ELSE"
        sQuery = sQuery & "                    SELECT @nMedications_id = @nMedications_id + 1"
        sQuery = sQuery & "            INSERT INTO patient_medications(patient_id, medications_id, medication, dose, form, route, frequency, status, closed_dt)"
        sQuery = sQuery & "            VALUES (" & PatientId.ToString & ", @nMedications_id, 'No Known Medications', '', '', '', '', 'Active', null)"
        sQuery = sQuery & "        END"
        ExecuteNonQuery(gDBConnection1, CommandType.Text, sQuery)
    End Function


    ''' <summary>
    ''' Appends each option's description in sequence_no order without clearing the combo first, so
    ''' calling it twice on the same combo lists every option twice.
    ''' </summary>
    Public Shared Sub LoadLearningCombo(ByVal DynamicId As Integer, ByRef combo As ComboBox, ByVal PopulateFrom As Integer)
        Dim dataReader As SqlDataReader
        Dim sSQL As String
        sSQL = "select description from dynamic_combos_options where dynamic_combo_id  = " & DynamicId.ToString
        sSQL = sSQL & " order by sequence_no "
        ' When PopulateFrom is 1, the whole query is replaced to read
        ' exam_of_systems_dynamic_combos by option_id. Any other value keeps the
        ' dynamic_combos_options query keyed on dynamic_combo_id.
        If PopulateFrom = 1 Then
            'exam of systems dynamic combos
            sSQL = "select description from exam_of_systems_dynamic_combos where option_id  = " & DynamicId.ToString
            sSQL = sSQL & " order by sequence_no "
        End If

        dataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While dataReader.Read()
            combo.Items.Add(dataReader("description"))
        Loop
        dataReader.Close()
    End Sub


    ''' <summary>
    ''' Runs in three reads: the patient's ids, then the case's eclipse case number and provider,
    ''' then the export paths from system_settings. It then either inserts an export_kiosk row (PMP)
    ''' or appends one line to KioskArrived.txt in the chosen folder. Any exception is logged to
    ''' file and not rethrown, so callers never learn that an export failed.
    ''' </summary>
    Public Shared Sub ExportCheckinToExternalSystems(ByVal PatientId As Integer, ByVal CaseId As Integer)
        Dim sSQL As String
        Dim dataReader As SqlDataReader = Nothing
        Dim nEclipse_patient_id As Integer
        Dim sExportPath As String
        Dim sFileName As String = "KioskArrived.txt"
        Dim sPatientId As String
        Dim nCaseId As Integer
        Dim sExternalPatientNo As String
        Dim nProviderId As Integer
        Dim nPresRXProviderId As Integer

        Dim file As StreamWriter
        Try
            ' Get Patient Information
            sSQL = "select eclipse_patient_id, external_patient_id, external_patient_no from patient where patient_id = " & PatientId.ToString
            dataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            ' The result of Read() is not checked; if the patient row is missing, the column
            ' access throws, control goes to the Catch, and nothing is exported.
            dataReader.Read()
            nEclipse_patient_id = intNullToEmpty(dataReader("eclipse_patient_id"))
            sPatientId = sNullToEmpty(dataReader("external_patient_id"))
            sExternalPatientNo = sNullToEmpty(dataReader("external_patient_no"))
            dataReader.Close()
            ' With Eclipse enabled, the patient's eclipse id replaces the external id as the
            ' identifier written to the file.
            If gEclipseEnabled Then
                sPatientId = nEclipse_patient_id.ToString
            End If

            'Get Case Information
            sSQL = "select eclipse_case_no, provider_id from cases where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString
            dataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            dataReader.Read()
            ' The case number written out always comes from eclipse_case_no, whichever external
            ' system is enabled.
            nCaseId = intNullToEmpty(dataReader("eclipse_case_no"))
            nProviderId = intNullToEmpty(dataReader("provider_id"))
            nPresRXProviderId = nProviderId
            dataReader.Close()


            'Get Export Path
            sSQL = "select eclipse_path, ezbis_export_path,  linkrunner_export_path, inphase_export_path, generic_export_path, genius_export_path, pmp_import_path, pmp_export_path from system_settings"
            dataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            dataReader.Read()
            ' The ElseIf order sets the priority when several flags are on: Ezbis, then Eclipse,
            ' LinkRunner, InPhase, Generic, Genius, and finally PMP.
            If gEzbisEnabled Then
                sExportPath = sNullToEmpty(dataReader("ezbis_export_path"))
            ElseIf gEclipseEnabled Then
                sExportPath = sNullToEmpty(dataReader("eclipse_path"))
            ElseIf gLinkRunnerEnabled Then
                sExportPath = sNullToEmpty(dataReader("linkrunner_export_path"))
            ElseIf gInPhaseEnabled Then
                sExportPath = sNullToEmpty(dataReader("inphase_export_path"))
            ElseIf gGenericImportEnabled Then
                sExportPath = sNullToEmpty(dataReader("generic_export_path"))
            ElseIf gGeniusImportEnabled Then
                sExportPath = sNullToEmpty(dataReader("genius_export_path"))
            ElseIf gPMPEnabled Then

                ' The reader is closed here because this branch leaves the method before the
                ' common Close below.
                dataReader.Close()
                sSQL = "insert into export_kiosk (external_patient_id, external_provider_caseid, create_dt) values ("
                ' Apostrophes in the patient id are doubled so that the quoted SQL literal stays
                ' intact. The case column is always the literal '0', and create_dt comes from
                ' dbo.offsetdate with the global time offset.
                sSQL = sSQL & "'" & Replace(sPatientId, "'", "''") & "','0',dbo.offsetdate(" & gTimeOffset.ToString & "))"
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
                Exit Sub
            Else
                ' With no system enabled, the file lands at C:\KioskArrived.txt.
                sExportPath = "C:"
            End If
            dataReader.Close()

            ' Write Export
            file = New StreamWriter(sExportPath & "\" & sFileName, True)
            file.Write("""" & sPatientId & """")
            file.Write(",""" & nCaseId.ToString & """")
            file.Write(",""" & Today.ToString("u").Substring(0, 10) & """")
            file.Write(",""" & Now.ToShortTimeString & """")
            file.WriteLine()
            file.Close()

        Catch ex As Exception
            ' The reader may already be closed, or never opened, depending on where the exception
            ' was thrown, so it is closed only when it is still open.
            If dataReader IsNot Nothing AndAlso Not dataReader.IsClosed Then dataReader.Close()
            LogErrorToFile("ExportCheckinToExternalSystems: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Removes every row tied to one visit, issuing each table's delete as its own command with
    ''' nothing grouping them in this code. A failure part-way therefore leaves the earlier deletes
    ''' applied and skips the rest, and GlobalErrorHandler receives the exception. ScreenId,
    ''' PatientId, CaseId and VisitDateToDelete are used only for the audit entry.
    ''' </summary>
    Public Shared Sub DeletePatientVisit(ByVal VisitIdToDelete As String, ByVal VisitDateToDelete As String, ByVal ScreenId As Integer, ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal DeleteSubjectiveInfo As Boolean)
        Dim sSQL As String
        Try
            ' Integer.Parse makes the id numeric before it is spliced into SQL. For example,
            ' "0057" becomes "57", while a non-numeric value throws before any row is deleted.
            VisitIdToDelete = Integer.Parse(VisitIdToDelete).ToString
            'delete from complaints
            If DeleteSubjectiveInfo Then
                sSQL = "delete from patient_complaints_detail where complaint_id in (select complaint_id from patient_complaints where visit_id = " & VisitIdToDelete & ")"
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
                sSQL = "delete from patient_complaints where visit_id = " & VisitIdToDelete
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
                sSQL = "delete from daily_living where visit_id = " & VisitIdToDelete
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
                sSQL = "delete from roland_morris where visit_id = " & VisitIdToDelete
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
                sSQL = "delete from daily_living_1_to_10 where visit_id = " & VisitIdToDelete
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
                'Reset Vital biometrics visit
                sSQL = "update visit_biometrics set visit_id = 0 where visit_id = " & VisitIdToDelete
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            End If
            ' A & P
            sSQL = "delete from visits where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)

            ' The visit's SOAP text is removed from both soap tables.
            sSQL = "delete from soap where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from soap2 where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)


            sSQL = "delete from visits where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phy_exam_neuro where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phy_exam_ortho where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phy_exam_rom where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phy_exam_vital_men_post where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_additional_details where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_charges where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_daily_treatments where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_daily_treatments_detail where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_diagnosis where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_diagnostic_requests where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_foot where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_ortho_II where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_pictures where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_systems_review where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_treatments where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from external_visit_map where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_subluxation where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from visits_large_text where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_additional_notes where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_xray where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from visit_output where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from visits2 where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_custom where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_daily_treatments_log where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_diagnosis_status where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_quality_measures where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_dynamic_combos where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from visit_screens where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from visit_changes where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)

            ' The medical-exam review-of-systems and exam-of-systems tables and the remaining
            ' phys_exam detail tables are cleared the same way, one table per command.
            sSQL = "delete from med_exam_ros where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from med_exam_ros_general where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from med_exam_eos where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from med_exam_comments where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from med_exam_eos_general where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_red_yellow_flags where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_detailed_goals where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_function_limits where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_function_prior where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_duties_duress where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_loss_enjoyment where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            sSQL = "delete from phys_exam_fixation where visit_id = " & VisitIdToDelete
            ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
            ' An audit entry with action "D" is written only when subjective information was
            ' deleted as well, with the visit date in its description.
            If DeleteSubjectiveInfo Then
                AuditInsert(ScreenId, PatientId, CaseId, CInt(VisitIdToDelete), "Delete Visit", "Delete Visit: " & VisitDateToDelete, "visits", "", "D")
            End If
        Catch ex As Exception
            GlobalErrorHandler(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Records a patient's check-in state. State "In" inserts a CheckedIn row unless a matching one
    ''' exists, "Out" marks open rows CheckedOut, "Remove" deletes rows for an appointment, and any
    ''' other State does nothing. Visit types listed in gVisitTypesIgnored leave before any SQL is
    ''' built.
    ''' </summary>
    Public Shared Sub CreateChiroWriteCheckin(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal ProviderId As Integer, ByVal VisitTypeId As Integer, ByVal AppointmentId As Integer, ByVal RoomId As Integer, ByVal State As String, Optional ByVal checkInTime As DateTime = Nothing, Optional ByVal checkOutTime As DateTime = Nothing)
        Dim sSQL As String
        Dim sAppointmentId As String
        Dim sRoomId As String
        Dim sCaseId As String
        Dim sProviderId As String
        Dim sVisitTypeId As String

        Dim sOfficeId As String
        Dim sCheckInDate As String
        Dim sCheckOutDate As String

        If gVisitTypesIgnored.Contains(VisitTypeId) Then
            Exit Sub
        End If
        sSQL = ""

        ' Ids of zero or less become the unquoted SQL keyword null. For example, CaseId 0 stores a
        ' null case_id, and the isnull(..., 0) tests below treat it like 0.
        If CaseId > 0 Then
            sCaseId = CaseId.ToString
        Else
            sCaseId = "null"
        End If
        If ProviderId > 0 Then
            sProviderId = ProviderId.ToString
        Else
            sProviderId = "null"
        End If

        If VisitTypeId > 0 Then
            sVisitTypeId = VisitTypeId.ToString
        Else
            sVisitTypeId = "null"
        End If
        If RoomId > 0 Then
            sRoomId = RoomId.ToString
        Else
            sRoomId = "null"
        End If
        If AppointmentId > 0 Then
            sAppointmentId = AppointmentId.ToString
        Else
            sAppointmentId = "null"
        End If
        sOfficeId = gSystemOfficeId.ToString

        If State = "In" Then
            ' An omitted optional DateTime is DateTime.MinValue, whose year is 1, so Year > 1
            ' means the caller passed a time. Only its yyyy-MM-dd date is kept, and the time of
            ' day is dropped.
            If checkInTime.Year > 1 Then
                sCheckInDate = "'" & checkInTime.ToString("u").Substring(0, 10) & "'"
                ' With an explicit date, the insert is skipped when the same patient and case
                ' already have a row whose create_dt equals that date. Without one, it is skipped
                ' when the patient and case already have a CheckedIn row, whatever its date.
                sSQL = " if not exists (select * from checked_in where patient_id = " & PatientId.ToString & " and isnull(case_id, 0) = isnull(" & sCaseId & ", 0) and create_dt =" & sCheckInDate & " ) "
            Else
                ' Without an explicit time, the database computes the check-in timestamp through
                ' dbo.offsetdate with the global time offset.
                sCheckInDate = "dbo.offsetdate(" & gTimeOffset.ToString & ")"
                sSQL = " if not exists (select * from checked_in where patient_id = " & PatientId.ToString & " and isnull(case_id, 0) = isnull(" & sCaseId & ", 0) and status = 'CheckedIn') "
            End If

            sSQL = sSQL & " insert into checked_in (patient_id, case_id, provider_id, visit_type_id, room_id, appointment_id, status, create_dt, office_id) "
            sSQL = sSQL & " values (" & PatientId.ToString & "," & sCaseId & "," & sProviderId & "," & sVisitTypeId & "," & sRoomId & "," & sAppointmentId & ",'CheckedIn', " & sCheckInDate & "," & sOfficeId & " ) "
        ElseIf State = "Out" Then
            If checkOutTime.Year > 1 Then
                sCheckOutDate = "'" & checkOutTime.ToString("u").Substring(0, 10) & "'"
            Else
                sCheckOutDate = "dbo.offsetdate(" & gTimeOffset.ToString & ")"
            End If
            ' Check-out is keyed on patient only, so every open CheckedIn row for the patient is
            ' closed, across all cases.
            sSQL = " update checked_in set status = 'CheckedOut', checked_out_dt = " & sCheckOutDate & " where patient_id = " & PatientId.ToString & " and status = 'CheckedIn' "
        ElseIf State = "Remove" Then
            ' Both sides are wrapped in isnull(..., 0), so an AppointmentId of zero or less
            ' removes the patient's rows whose appointment_id is null or 0.
            sSQL = " delete from checked_in where patient_id = " & PatientId.ToString & " and isnull(appointment_id, 0) = isnull(" & sAppointmentId & ", 0)"
        End If

        ' sSQL is still empty only when State matched none of the three values, so nothing is sent
        ' to the database.
        If sSQL = "" Then
            Exit Sub
        End If
        ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
    End Sub

#End Region
End Class
