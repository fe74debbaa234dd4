' Visits, complaints, check-in and clinical jobs, against the SQL Server stand-in.
Imports System.IO

''' <summary>
''' Each Fact empties the tables it touches with Clear before inserting rows, so counts and newly
''' assigned ids depend only on its own data; several shared flags are switched back off once the
''' call that needs them returns.
''' </summary>
Public Class VisitJobsTests

    ' Copy templates, one per table, as the application sets them from BuildVisitCopySql.
    Friend Shared Sub SetCopyTemplates()
        ' Two fields are set by hand because their names do not reduce to a table: gSQL_visit
        ' would give visit, and the other would give visit_scenario_verion.
        swglobals.gSQL_visit = swglobals.BuildVisitCopySql("visits")
        swglobals.gSQL_visit_scenario_verion = swglobals.BuildVisitCopySql("visits_scenario")
        ' Every public gSQL_ field that is still Nothing gets a template for the table named by
        ' the rest of its name, so gSQL_soap gets soap and gSQL_visit2 gets visits2; a field
        ' already holding text is left alone.
        For Each template As Reflection.FieldInfo In GetType(swglobals).GetFields()
            If template.Name.StartsWith("gSQL_") AndAlso template.GetValue(Nothing) Is Nothing Then
                Dim table As String = template.Name.Substring(5)
                template.SetValue(Nothing, swglobals.BuildVisitCopySql(If(table = "visit2", "visits2", table)))
            End If
        Next
    End Sub

    <Fact>
    Public Sub CopyPriorVisitCopiesRowsAndComplaints()
        Clear("visits", "soap", "phys_exam_diagnosis", "patient_complaints", "patient_complaints_detail", "visits_large_text")
        swglobals.gComplaintCopyLevel = "All"
        swglobals.gCopyReviewOfSystems = False
        swglobals.gCopyExamsOfSystems = False
        SetCopyTemplates()
        Exec("insert into visits (visit_id, patient_id, case_id, visit_date, notes) values (3, 1, 2, '1/5/2024', 'first visit')")
        Exec("insert into soap (visit_id, notes) values (3, 'tender L4')")
        Exec("insert into phys_exam_diagnosis (visit_id, notes) values (3, 'M54.5')")
        Exec("insert into patient_complaints (complaint_id, patient_id, case_id, visit_id, image_areas_id, sequence_no, location) values (8, 1, 2, 3, 4, 1, 'low back')")
        Exec("insert into patient_complaints_detail (complaint_id, option_id, option_type_id) values (8, 30, 2)")

        ' A second argument of 0 makes a new visit: with visit 3 the only row, the copy gets id 4,
        ' which is also left in gLastCopyVisitId.
        Assert.True(swglobals.CopyPriorVisit(3, 0))
        Assert.Equal(4, swglobals.gLastCopyVisitId)
        ' The copy is dated today, not 1/5/2024, while the notes and the soap and diagnosis rows
        ' carry over unchanged.
        Assert.Equal(Today, CDate(Scalar("select visit_date from visits where visit_id = 4")))
        Assert.Equal("first visit", Scalar("select notes from visits where visit_id = 4"))
        Assert.Equal("tender L4", Scalar("select notes from soap where visit_id = 4"))
        Assert.Equal("M54.5", Scalar("select notes from phys_exam_diagnosis where visit_id = 4"))
        ' Complaint 8 is copied as complaint 9, and its detail row follows the new complaint id.
        Assert.Equal("low back", Scalar("select location from patient_complaints where visit_id = 4 and complaint_id = 9"))
        Assert.Equal(30, Scalar("select option_id from patient_complaints_detail where complaint_id = 9"))
        ' A statement that fails ends the copy, which says so.
        swglobals.gSQL_soap = "insert into no_such_table values (visit_id_new)"
        Using closer As Timer = WindowJobsTests.CloseMessageBoxes()
            Assert.False(swglobals.CopyPriorVisit(3, 0))
        End Using
        ' A rebuilt template goes back in because SetCopyTemplates in later Facts fills only
        ' fields that are Nothing and would otherwise keep the broken statement.
        swglobals.gSQL_soap = swglobals.BuildVisitCopySql("soap")
        ' An overlay on visit 4 copies the large text once.
        Exec("insert into visits_large_text (visit_id, notes) values (3, 'MRI: normal')")
        swglobals.gCopyMriResults = True
        ' A second argument of 4 copies into the existing visit 4 instead of making a new one;
        ' gCopyMriResults is on only for this call.
        Assert.True(swglobals.CopyPriorVisit(3, 4))
        swglobals.gCopyMriResults = False
        Assert.Equal(1, Scalar("select count(*) from visits_large_text where visit_id = 4"))
    End Sub

    <Fact>
    Public Sub ExcludedCustomScreenIsNotCopied()
        Clear("visits", "phys_exam_custom", "patient_complaints")
        SetCopyTemplates()
        Exec("insert into visits (visit_id, patient_id, case_id) values (3, 1, 2)")
        Exec("insert into phys_exam_custom (visit_id, screen_id, notes) values (3, 75, 'custom 1')")
        Exec("insert into phys_exam_custom (visit_id, screen_id, notes) values (3, 76, 'kept')")
        swglobals.gNoCopyCustomScreen1 = True
        ' BuildVisitCopySql reads gNoCopyCustomScreen1 as it builds the text, so this template
        ' keeps the exclusion after the flag is switched off on the next line.
        swglobals.gSQL_phys_exam_custom = swglobals.BuildVisitCopySql("phys_exam_custom")
        swglobals.gNoCopyCustomScreen1 = False
        Using closer As Timer = WindowJobsTests.CloseMessageBoxes()
            swglobals.CopyPriorVisit(3, 0)
        End Using
        ' string_agg joins every copied note, so "custom 1,kept" would mean screen 75 had been
        ' copied; only screen 76 reaches visit 4.
        Assert.Equal("kept", Scalar("select string_agg(notes, ',') from phys_exam_custom where visit_id = 4"))
    End Sub

    <Fact>
    Public Sub DeleteVisitRemovesItsRowsAndAudits()
        Clear("visits", "soap", "patient_complaints", "patient_complaints_detail", "audit")
        Exec("insert into visits (visit_id, patient_id, case_id) values (5, 1, 2)")
        Exec("insert into visits (visit_id, patient_id, case_id) values (6, 1, 2)")
        Exec("insert into soap (visit_id, notes) values (5, 'x')")
        Exec("insert into patient_complaints (complaint_id, visit_id) values (1, 5)")
        Exec("insert into patient_complaints_detail (complaint_id, option_id) values (1, 1)")
        ' Auditing and the employee id are set so the delete writes an audit row naming employee
        ' 12 with action D.
        swglobals.gEnableAuditing = True
        swglobals.gnEmployeeId = 12
        ' The visit id arrives as text with a leading space and still selects visit 5; the date
        ' text ends up in the audit description.
        swglobals.DeletePatientVisit(" 5", "1/5/2024", 300, 1, 2, True)
        swglobals.gEnableAuditing = False
        ' Only visit 6 remains; visit 5's soap row goes, and so does the complaint detail, which
        ' has no visit_id and is tied to visit 5 only through complaint 1.
        Assert.Equal(1, Scalar("select count(*) from visits"))
        Assert.Equal(0, Scalar("select count(*) from soap"))
        Assert.Equal(0, Scalar("select count(*) from patient_complaints_detail"))
        Assert.Equal("Delete Visit: 1/5/2024", Scalar("select description from audit where visit_id = 5 and employee_id = 12 and action_type = 'D'"))
    End Sub

    <Fact>
    Public Sub VisitLinksToThatDaysAppointment()
        Clear("visits", "appointments")
        Exec("insert into visits (visit_id, patient_id, case_id, visit_date) values (7, 1, 2, '3/4/2024')")
        Exec("insert into appointments (appointment_id, patient_id, case_id, start_dt) values (20, 1, 2, '3/4/2024 10:00')")
        Exec("insert into appointments (appointment_id, patient_id, case_id, start_dt) values (21, 1, 2, '3/5/2024 10:00')")
        ' The visit is matched to the appointment of the same patient and case on its own date,
        ' 3/4/2024, so 20 is chosen over 21 on 3/5, and each row receives the other's id.
        swglobals.LinkVisitWithAppointment(7, "Doe, Jane")
        Assert.Equal(20, Scalar("select appointment_id from visits where visit_id = 7"))
        Assert.Equal(7, Scalar("select visit_id from appointments where appointment_id = 20"))
        ' Appointment 21 is not linked to visit 7 and survives; appointment 20, linked both ways
        ' above, is deleted.
        swglobals.CheckIfShouldDeleteAppointment(21, 7)
        swglobals.CheckIfShouldDeleteAppointment(20, 7)
        Assert.Equal(21, Scalar("select appointment_id from appointments"))
    End Sub

    <Fact>
    Public Sub SchedulerCheckInMakesAWalkInThenChecksItIn()
        Clear("cases", "scheduler_settings", "visit_type", "appointments", "patient")
        Exec("insert into cases (case_id, patient_id, provider_id) values (2, 1, 4)")
        Exec("insert into scheduler_settings (walkin_visit_type_id, scheduler_time_interval, appt_time_interval, walkin_appointment_variance) values (5, 15, 30, 10)")
        Exec("insert into visit_type (visit_type_id, description, visit_duration) values (5, 'Walk-in', 20)")
        Exec("insert into patient (patient_id, last_name, first_name, alert_on_checkin) values (1, 'Doe', 'Jane', 'Y')")
        swglobals.gTimeOffset = 0
        ' With no appointment today a walk-in is created: its id comes back as the string 1,
        ' provider 4 comes from case 2, status 1 marks it checked in, and the patient's
        ' alert_on_checkin value lands in kiosk_checkin_alert.
        Dim id As String = swglobals.SchedulerAppointmentCheckIn(1, "Doe, Jane", 2, Today, 0)
        Assert.Equal("1", id)
        Assert.Equal(1, Scalar("select status_id from appointments where appointment_id = 1 and patient_id = 1 and provider_id = 4"))
        Assert.Equal("Y", Scalar("select kiosk_checkin_alert from appointments where appointment_id = 1"))
        ' Clearing status and check-in time leaves appointment 1 booked but not arrived, so the
        ' second call checks that same row in and returns its id instead of adding a walk-in.
        Exec("update appointments set status_id = null, check_in_time = null")
        Assert.Equal("1", swglobals.SchedulerAppointmentCheckIn(1, "Doe, Jane", 2, Today, 0))
        Assert.Equal(1, Scalar("select count(*) from appointments where check_in_time is not null and status_id = 1"))
    End Sub

    <Fact>
    Public Sub CheckInBoardInOutRemove()
        Clear("checked_in")
        swglobals.gSystemOfficeId = 1
        swglobals.CreateChiroWriteCheckin(1, 2, 4, 5, 20, 3, "In")
        ' A second In with the same arguments leaves one CheckedIn row, not two.
        swglobals.CreateChiroWriteCheckin(1, 2, 4, 5, 20, 3, "In")
        Assert.Equal(1, Scalar("select count(*) from checked_in where status = 'CheckedIn' and room_id = 3"))
        ' Out keeps the row and changes its status; Remove then deletes it.
        swglobals.CreateChiroWriteCheckin(1, 2, 4, 5, 20, 3, "Out")
        Assert.Equal("CheckedOut", Scalar("select status from checked_in"))
        swglobals.CreateChiroWriteCheckin(1, 2, 4, 5, 20, 3, "Remove")
        Assert.Equal(0, Scalar("select count(*) from checked_in"))
    End Sub

    <Fact>
    Public Sub ArrivalExportLine()
        Clear("patient", "cases", "system_settings", "export_kiosk")
        ' A fresh folder per run keeps an older KioskArrived.txt from satisfying the check.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Exec("insert into patient (patient_id, external_patient_id) values (1, 'EXT-9')")
        Exec("insert into cases (case_id, patient_id, provider_id, eclipse_case_no) values (2, 1, 4, 77)")
        Exec("insert into system_settings (generic_export_path) values ('" & folder & "')")
        ' The arriving patient need not be the one open on screen.
        swglobals.gnCurrentPatientId = 3
        ' Finally switches gGenericImportEnabled back off even if the export throws.
        swglobals.gGenericImportEnabled = True
        Try
            swglobals.ExportCheckinToExternalSystems(1, 2)
        Finally
            swglobals.gGenericImportEnabled = False
        End Try
        ' Fields are comma-separated and each is in double quotes: external patient id EXT-9, case
        ' number 77, today's date as yyyy-MM-dd, then further fields.
        Assert.StartsWith("""EXT-9"",""77"",""" & Today.ToString("yyyy-MM-dd") & """,""", File.ReadAllText(Path.Combine(folder, "KioskArrived.txt")))
    End Sub

    <Fact>
    Public Sub WorkflowScreensWithData()
        Clear("visit_screens")
        swglobals.gnCurrentVisitId = 9
        ' With visit 9 current, True records work-flow item 40 for it, a repeated True adds no
        ' second row, and False deletes the row.
        swglobals.MaintainVisitScreenInfo(True, 40)
        swglobals.MaintainVisitScreenInfo(True, 40)
        Assert.Equal(1, Scalar("select count(*) from visit_screens where visit_id = 9 and wf_item_id = 40"))
        swglobals.MaintainVisitScreenInfo(False, 40)
        Assert.Equal(0, Scalar("select count(*) from visit_screens"))
    End Sub

End Class

Public Class NoteJobsTests

    <Fact>
    Public Sub ComplaintNarrativeOfAVisit()
        Clear("visits", "patient_complaints", "patient_complaints_detail", "image_areas", "image_areas_options", "image_areas_options_types", "image_option_types")
        Exec("insert into visits (visit_id, patient_id, case_id) values (3, 1, 2)")
        Exec("insert into image_areas (image_areas_id, description) values (4, 'Knee')")
        Exec("insert into patient_complaints (complaint_id, patient_id, case_id, visit_id, image_areas_id, sequence_no, severity, body_side) values (8, 1, 2, 3, 4, 1, 'Moderate', 'Left')")
        Exec("insert into image_option_types (option_type_id, option_type, description, print_desc1, print_desc2, print_desc3) values (2, 'Quality', 'Quality', 'q1', 'q2', 'q3')")
        Exec("insert into image_areas_options (option_id, description) values (30, 'Sharp')")
        Exec("insert into image_areas_options (option_id, description) values (31, 'Dull')")
        Exec("insert into image_areas_options_types (option_id, option_type_id, sequence_no) values (30, 2, 1)")
        Exec("insert into image_areas_options_types (option_id, option_type_id, sequence_no) values (31, 2, 2)")
        Exec("insert into image_option_types (option_type_id, option_type, description, print_desc1, print_desc2, print_desc3) values (3, 'Quality', 'sharp', 'sharp', 'sharp', 'sharp')")
        ' Option 30 is moved to option type 3, whose texts are all the lowercase sharp, and the
        ' detail row points at that type.
        Exec("update image_areas_options_types set option_type_id = 3 where option_id = 30")
        Exec("insert into patient_complaints_detail (complaint_id, option_id, option_type_id) values (8, 30, 3)")
        ' These current ids feed the overloads that are given fewer arguments.
        swglobals.gnCurrentPatientId = 1 : swglobals.gnCurrentCaseId = 2 : swglobals.gnCurrentVisitId = 3
        ' The three overloads, given full ids, the visit only or nothing, must all give the same
        ' single complaint.
        For Each complaints As ArrayList In {swglobals.PatientComplaintsPopulate(1, 2, 3), swglobals.PatientComplaintsPopulate(3), swglobals.PatientComplaintsPopulate()}
            Assert.Equal(1, complaints.Count)
            Dim complaint As swglobals.structPatientCompliants = CType(complaints(0), swglobals.structPatientCompliants)
            Assert.Equal("Left Knee", complaint.ComplaintOriginalArea)
            ' The area reads body side then area description, Left Knee; severity comes from the
            ' complaint row, and the second line takes its label from option_type and its value
            ' from option type 3, lowercase sharp, not option 30's own Sharp.
            Assert.Equal("Severity: Moderate" & vbCrLf & "Quality: sharp", complaint.FullText)
        Next
        ' Only the leading CRLF is removed; the one between a and b stays.
        Assert.Equal("a" & vbCrLf & "b", swglobals.ReplaceLeadingNewLineChar(vbCrLf & "a" & vbCrLf & "b"))
    End Sub

    <Fact>
    Public Sub DailyLivingWordingOnControls()
        Clear("language", "daily_living_text", "daily_living_text2", "daily_living_1_to_10_text")
        Exec("insert into language (language_id, description) values (1, 'English')")
        Exec("insert into language (language_id, description) values (2, 'Spanish')")
        ' screen_data splits on ~: the second and third fields become the two column names, and
        ' for the 1-to-10 row below the first field, 3, is the number shown.
        Exec("insert into daily_living_text (screen_id, statement_1, statement_2, screen_data, language_id) values (17, 'I can walk', '', 'x~walk_col~walk_col2', 1)")
        Exec("insert into daily_living_1_to_10_text (screen_id, question1, low_text, high_text, screen_data, language_id) values (18, 'Pain today?', 'none', 'worst', '3~pain_col', 1)")
        ' The arrays are sized before loading; VB upper bounds give 35 and 16 slots.
        swglobals.gDailyLivingText = New swglobals.structDailyLiving(34) {}
        swglobals.gDailyLivingText1To10 = New swglobals.structDailyLiving(15) {}
        swglobals.LoadDailyLiving()
        Dim labels As Label() = Enumerable.Range(0, 6).Select(Function(i) New Label).ToArray()
        Dim column As String = "", column2 As String = ""
        swglobals.DisplayDailyLiving(17, labels(0), labels(1), labels(2), labels(3), labels(4), labels(5), column, column2)
        Assert.Equal("I can walk", labels(0).Text)
        ' An empty statement_2 hides its label instead of showing blank text.
        Assert.False(labels(1).Visible)
        Assert.Equal("walk_col", column)
        Assert.Equal("walk_col2", column2)
        Dim question As New Label, low As New Label, high As New Label, number As New Label
        swglobals.DisplayDailyLiving1To10(18, 1, question, low, high, column, column2, number)
        Assert.Equal({"Pain today?", "none", "worst", "3", "pain_col"}, {question.Text, low.Text, high.Text, number.Text, column})

        ' With language 1 alone, every row still gets a slot.
        Exec("delete from language where language_id = 2")
        Exec("insert into daily_living_text2 (screen_id, statement_1, language_id) values (19, 'I can sit', 1)")
        Exec("insert into daily_living_1_to_10_text (screen_id, question1, language_id) values (20, 'Sleep?', 1)")
        ' Three slots each now; screen 19 is read from daily_living_text2, a second table feeding
        ' the same array.
        swglobals.gDailyLivingText = New swglobals.structDailyLiving(2) {}
        swglobals.gDailyLivingText1To10 = New swglobals.structDailyLiving(2) {}
        swglobals.LoadDailyLiving()
        swglobals.DisplayDailyLiving(19, labels(0), labels(1), labels(2), labels(3), labels(4), labels(5), column, column2)
        Assert.Equal("I can sit", labels(0).Text)
    End Sub

    <Fact>
    Public Sub MedicationsAndAllergiesForANote()
        Clear("visits", "patient_medications", "patient_medication_allergy")
        Exec("insert into visits (visit_id, patient_id, visit_date) values (3, 1, '3/4/2024')")
        Exec("insert into patient_medications (patient_id, medication, effective_dt) values (1, 'Ibuprofen', '1/1/2024')")
        Exec("insert into patient_medications (patient_id, medication, effective_dt, closed_dt) values (1, 'Aspirin', '3/4/2024', null)")
        Exec("insert into patient_medications (patient_id, medication, effective_dt, closed_dt) values (1, 'Codeine', '1/1/2023', '2/1/2023')")
        Exec("insert into patient_medication_allergy (patient_id, medication, effective_dt) values (1, 'Penicillin', '1/1/2020')")
        ' With both settings Both, Exam lists open medications as RTF paragraphs: Ibuprofen from
        ' before the visit and Aspirin started on the visit date, but not Codeine, closed in 2023.
        swglobals.gPrintMedications = "Both"
        swglobals.gPrintAllergies = "Both"
        Assert.Equal("Ibuprofen \par Aspirin", swglobals.GetMedications(1, 3, "Exam"))
        ' SOAP lists only what started on the visit date, 3/4/2024, with an Added: prefix.
        Assert.Equal("Added: Aspirin", swglobals.GetMedications(1, 3, "SOAP"))
        Assert.Contains("Penicillin", swglobals.GetAllergies(1, 3, "Exam"))
        swglobals.gPrintMedications = "Soap Notes"
        Assert.Equal("", swglobals.GetMedications(1, 3, "Exam"))
        ' With the connection down, the note gets neither list, and no error.
        Dim connection As SqlClient.SqlConnection = swglobals.gDBConnection1
        ' A new SqlConnection with no connection string replaces the shared one, so the queries
        ' cannot run; Finally puts the working connection back for later Facts.
        swglobals.gDBConnection1 = New SqlClient.SqlConnection()
        Try
            Assert.Equal("", swglobals.GetMedications(1, 3, "SOAP"))
            Assert.Equal("", swglobals.GetAllergies(1, 3, "Exam"))
        Finally
            swglobals.gDBConnection1 = connection
        End Try
    End Sub

    <Fact>
    Public Sub TreatmentTextWithDiagnosis()
        Clear("diagnostic_codes")
        Exec("insert into diagnostic_codes (diagnostic_id, code, description) values (12, 'M54.5', 'Low back pain')")
        ' Frequency 2 with Every~Week reads once every 2 Weeks, duration 3 with week reads 3
        ' weeks, and diagnosis id 12 is looked up for its code and description; the whole text is
        ' wrapped as an RTF document.
        Assert.Equal("{\rtf1 \b Massage \b0 \par      once every 2 Weeks for 15 minutes \par     duration of 3 weeks \par     for diagnosis M54.5 - Low back pain }",
                     swglobals.FormatSelectedTreatment("Massage", "2", "Every~Week", "15", "3", "week", "12", "", 1))
        ' Without a diagnosis and with 0 as the last argument the text has no RTF wrapper, and
        ' frequency 3 with day reads 3x per day.
        Assert.Equal("\b Heat \b0 \par      3x per day / duration of 1 week", swglobals.FormatSelectedTreatment("Heat", "3", "day", "", "1", "week", "", "", 0))
        ' Matches are counted without overlap: aa is found at 0 and 2 in aaaa, giving 2, not the 3
        ' overlapping starts.
        Assert.Equal(2, swglobals.CountDistinctIndexesOf("aa", "aaaa"))
    End Sub

    <Fact>
    Public Sub DynamicComboAndPaymentCategory()
        Clear("dynamic_combos_options", "scheduler_settings")
        Exec("insert into dynamic_combos_options (dynamic_combo_id, description, sequence_no) values (4, 'second', 2)")
        Exec("insert into dynamic_combos_options (dynamic_combo_id, description, sequence_no) values (4, 'first', 1)")
        Dim combo As New ComboBox
        ' Options of combo 4 are added in sequence_no order, so first precedes second although it
        ' was inserted later.
        swglobals.LoadLearningCombo(4, combo, 0)
        Assert.Equal(New Object() {"first", "second"}, combo.Items.Cast(Of Object).ToArray())
        ' With scheduler_settings empty the category is 0; once a row holds payment_category_id 6,
        ' that value is returned.
        Assert.Equal(0, swglobals.GetbillCodeCategory())
        Exec("insert into scheduler_settings (payment_category_id) values (6)")
        Assert.Equal(6, swglobals.GetbillCodeCategory())
    End Sub

    <Fact>
    Public Sub SignatureMainProviderAccidentDate()
        Clear("providers", "cases")
        Dim png As New IO.MemoryStream
        ' A 3 by 2 PNG is written to memory and stored as hex, so the size read back shows the
        ' image itself came through.
        Call New Bitmap(3, 2).Save(png, Imaging.ImageFormat.Png)
        Exec("insert into providers (provider_id, first_name, last_name, main_provider, status) values (2, 'Ann', 'Smith', 'Y', 'Active')")
        Exec("insert into providers (provider_id, first_name, last_name, status) values (3, 'Bo', 'Jones', 'Active')")
        Exec("update providers set signature_image = decode('" & BitConverter.ToString(png.ToArray()).Replace("-", "") & "', 'hex') where provider_id = 3")
        Exec("insert into cases (case_id, patient_id, accident_dt) values (2, 1, '6/7/2023')")
        Dim signature As Image = Nothing, first As String = "", last As String = ""
        swglobals.GetProviderSignature(3, signature, first, last)
        Assert.Equal(New Size(3, 2), signature.Size)
        Assert.Equal("Jones", last)
        ' Bytes that are no picture: the error is shown, and the connection stays usable.
        Exec("insert into providers (provider_id, first_name, last_name, signature_image) values (4, 'Cy', 'Lee', decode('0102', 'hex'))")
        Using closer As Timer = WindowJobsTests.CloseMessageBoxes()
            swglobals.GetProviderSignature(4, signature, first, last)
        End Using
        signature = Nothing
        swglobals.GetProviderSignature(3, signature, first, last)
        Assert.NotNull(signature)

        ' No provider: the picker lists slot 5 and the user picks Bo Jones. The dialog runs on a
        ' thread of its own, so no message left from another test's window can end it.
        swglobals.LoadComboBoxValues()
        signature = Nothing
        Dim user As New Threading.Thread(
            Sub()
                ' A Forms Timer ticks through the message loop of the thread that made it, and the
                ' modal picker runs such a loop on this thread, so the handler fires while
                ' GetProviderSignature is blocked.
                Dim picker As New Timer With {.Interval = 200}
                AddHandler picker.Tick, Sub()
                                            For Each f As SelectSomething In Application.OpenForms.OfType(Of SelectSomething).ToList()
                                                Dim list As ListBox = f.Controls.OfType(Of ListBox).First()
                                                ' Items are KeyValuePair(Of Long, String); selecting
                                                ' Jones, Bo and setting DialogResult to OK closes
                                                ' the modal dialog with that choice.
                                                list.SelectedItem = list.Items.Cast(Of KeyValuePair(Of Long, String)).First(Function(entry) entry.Value = "Jones, Bo")
                                                f.DialogResult = DialogResult.OK
                                            Next
                                        End Sub
                picker.Start()
                swglobals.GetProviderSignature(0, signature, first, last)
                picker.Dispose()
            End Sub)
        ' Forms dialogs need a single-threaded apartment, and Join waits for the dialog and the
        ' signature load to finish before the asserts.
        user.SetApartmentState(Threading.ApartmentState.STA)
        user.Start()
        user.Join()
        ' The picked provider id, 3, is left in gTempInteger1, and its first name comes back as
        ' Bo.
        Assert.Equal(3, swglobals.gTempInteger1)
        Assert.Equal("Bo", first)

        ' InitMainProvider picks the provider marked main_provider Y, id 2, rather than Bo Jones.
        swglobals.InitMainProvider()
        Assert.Equal(2, swglobals.gMainProviderId)
        ' GetCurrentAccidentDate returns case 2's accident date and also stores it in
        ' gCurrentAccidentDate.
        Assert.Equal(#6/7/2023#, swglobals.GetCurrentAccidentDate(2))
        Assert.Equal(#6/7/2023#, swglobals.gCurrentAccidentDate)
    End Sub

    ' The page goes to Process.Start, which can't open an address under Mono here (there is no
    ' shell to hand it to); the code logs the visit only after the page starts, so nothing is logged.
    <Fact>
    Public Sub PatientEducationPageHandedToTheShell()
        Clear("education", "patient_education")
        Exec("insert into education (education_id, description, status, external_source, launch_path, append_to_url) values (5, 'MedlinePlus', 'Active', 'Y', 'https://example.org/connect', '&lang=en')")
        Dim grid As New C1.Win.C1FlexGrid.C1FlexGrid
        ' One header row and one data row holding the diagnosis code; Row = 1 makes the data row
        ' current.
        grid.Rows.Count = 2
        grid.Cols.Count = 1
        grid.Cols(0).Name = "code"
        grid(1, "code") = "M54.5"
        grid.Row = 1
        swglobals.gnCurrentPatientId = 1
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() swglobals.LaunchMedline(0, grid))
        Assert.Equal(0, Scalar("select count(*) from patient_education"))
    End Sub

    <Fact>
    Public Sub UpdateScriptAppliedBatchByBatch()
        Clear("labels")
        swglobals.gMdiStatusBar = New StatusBar
        Dim script As String = Path.GetTempFileName()
        ' Batches are split at the marker lines and run in file order, so the update after the
        ' insert leaves uno.
        File.WriteAllText(script, "insert into labels (label_id, description) values (1, 'one')" & vbLf & "PPT_GO_NOW!_PPT_GO_NOW!" & vbLf &
                                  "update labels set description = 'uno' where label_id = 1" & vbLf & "PPT_GO_NOW!_PPT_GO_NOW!" & vbLf)
        Assert.True(swglobals.ApplySqlFileToDb(script, True, False))
        Assert.Equal("uno", Scalar("select description from labels where label_id = 1"))
        ' The run also leaves a file named after the script with .sqo appended.
        Assert.True(File.Exists(script & ".sqo"))
        ' A file that ends right after its last marker is applied whole.
        File.WriteAllText(script, "update labels set description = 'one' where label_id = 1" & vbLf & "PPT_GO_NOW!_PPT_GO_NOW!")
        Using closer As Timer = WindowJobsTests.CloseMessageBoxes()
            Assert.True(swglobals.ApplySqlFileToDb(script, False, False))
        End Using
        Assert.Equal("one", Scalar("select description from labels where label_id = 1"))
    End Sub

    <Fact>
    Public Sub StatusRowsDecideWhatIsShown()
        Clear("clinical_decisions", "clinical_decisions_status", "clinical_decisions_assign", "patient")
        Exec("insert into patient (patient_id, last_name) values (1, 'Doe')")
        ' XXXXXX in decision_sql is replaced by the patient id, so decision 6 finds patient 1,
        ' while decision 7 becomes patient_id = -1 and finds no row.
        Exec("insert into clinical_decisions (decision_id, status, rule_type, decision_sql) values (6, 'Active', 'Decision', 'select patient_id from patient where patient_id = XXXXXX')")
        Exec("insert into clinical_decisions (decision_id, status, rule_type, decision_sql) values (7, 'Active', 'Decision', 'select patient_id from patient where patient_id = -XXXXXX')")
        Exec("insert into clinical_decisions_assign (decision_id, security_id) values (6, 2)")
        Exec("insert into clinical_decisions_assign (decision_id, security_id) values (7, 2)")
        ' Both decisions are assigned to security id 2, the one set here.
        swglobals.gSecurityId = 2
        ' Patient 1 is asked about while another patient is on screen.
        swglobals.gnCurrentPatientId = 2
        Assert.Equal(New Object() {"6"}, swglobals.RunClinicalDecisions2(1, New ArrayList).ToArray())
        ' The status row is written for the patient id passed in, 1, not for patient 2.
        Assert.Equal(1, Scalar("select count(*) from clinical_decisions_status where decision_id = 6 and patient_id = 1"))
        ' Shown again from its status row until dismissed.
        Assert.Equal(New Object() {"6"}, swglobals.RunClinicalDecisions2(1, New ArrayList).ToArray())
        Exec("update clinical_decisions_status set dismissed = 'Y'")
        Assert.Empty(swglobals.RunClinicalDecisions2(1, New ArrayList))

        Dim list As New ListView
        list.Items.Add(New ListViewItem({"1", "6", "1", "Y"}))
        ' Only the second column holds 6 and only the fourth holds Y, so the lookups match the
        ' decision id in subitem 1 and read the dismiss flag from subitem 3.
        Assert.True(swglobals.DecisionStatusExist("6", list))
        Assert.False(swglobals.DecisionStatusExist("7", list))
        Assert.Equal("Y", swglobals.GetDismissInfo("6", list))
    End Sub

    <Fact>
    Public Sub ReloadsRefillTheirOwnSlots()
        Clear("categories", "alert_types", "patient_orders", "patient_medication_allergy")
        ' LoadComboBoxValues sets up the slot array before the reloads replace single slots.
        swglobals.LoadComboBoxValues()
        Exec("insert into categories (category_id, description, cat_type, sequence_no) values (1, 'Phrases A', 'Phrases', 1)")
        Exec("insert into alert_types (alert_type_id, description, status, message_type) values (2, 'Kiosk', 'Active', 'Kiosk Alert')")
        Exec("insert into alert_types (alert_type_id, description, status, message_type) values (3, 'Memo', 'Active', 'Reminder')")
        Exec("insert into patient_medication_allergy (patient_id, medication) values (1, 'Latex')")
        Exec("insert into alert_types (alert_type_id, description, status, message_type) values (4, 'Old', 'Inactive', 'Scheduled Alert')")
        swglobals.ReLoadPhraseCategories()
        ' Type 5 lists only Kiosk Alert types and type 4 only Reminder types; the inactive Old
        ' type never appears, not even in the list for type 0.
        swglobals.ReLoadAlertTypes(5)
        Assert.Equal(New String() {"Kiosk", ""}, swglobals.ComboBoxValues(23).Description)
        swglobals.ReLoadAlertTypes(4)
        swglobals.ReLoadAllergyCategories()
        ' Reloading alert types and allergies leaves slot 21 as ReLoadPhraseCategories filled it,
        ' slot 43 lists the allergy Latex, and each list ends with its empty entry.
        Assert.Equal(New String() {"Phrases A", ""}, swglobals.ComboBoxValues(21).Description)
        Assert.Equal(New String() {"Memo", ""}, swglobals.ComboBoxValues(23).Description)
        Assert.Equal(New String() {"Latex", ""}, swglobals.ComboBoxValues(43).Description)
        ' A type outside 1 to 5 lists every active alert type.
        swglobals.ReLoadAlertTypes(0)
        Assert.Equal(New String() {"Kiosk", "Memo", ""}, swglobals.ComboBoxValues(23).Description)
    End Sub

End Class
