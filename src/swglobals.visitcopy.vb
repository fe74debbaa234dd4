' Copies one patient visit's rows into another visit by running per-table "insert ... select"
' statements whose text carries the placeholders visit_id_old, visit_id_new and visit_date_new.
' BuildVisitCopySql produces such a statement for one table by listing that table's columns from
' the SQL Server catalog, leaving out columns and screens that the shared copy settings exclude.
' CopyPriorVisit fills the placeholders in the shared gSQL_ templates, runs them in a fixed order
' against gDBConnection1, and then hands complaint rows to CopyPatientComplaints, which copies
' them one at a time under freshly issued keys. ApplySqlFileToDb runs a script file chunk by
' chunk, splitting on a marker string, and GetUNCPath turns a path into UNC form when the shared
' setting asks for it.
Imports melralin.solutions.swdbhelper
Imports Melralin.Solutions.sharplibrary
Imports System.IO

Partial Public Class swglobals

#Region "Data Fields"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Copies a prior visit into a new visit, or into VisitIdToOverlayOn when it is greater than 0.
    ''' Each gSQL_ template gets plain text replacement of visit_id_old, visit_id_new and
    ''' visit_date_new. No transaction is opened here, and errors go to GlobalErrorHandler and
    ''' return False, so statements that ran before a failure are not undone here.
    ''' </summary>
    Public Shared Function CopyPriorVisit(ByVal VisitIdToCopy As Integer, ByVal VisitIdToOverlayOn As Integer) As Boolean
        ' Stays False unless every statement up to the end of the Try block completes, so any
        ' exception, including one thrown from CopyPatientComplaints, makes the function return
        ' False.
        Dim CopyPriorVisitSuccessful As Boolean = False
        Dim sql As String
        Dim newVisit As Integer

        Dim sqlReviewOfSystems As String
        Dim sqlReviewOfSystemsGen As String
        Dim sqlExamsOfSystems As String
        Dim sqlExamsOfSystemsGen As String

        Dim sqlPhysExamNeuro As String
        Dim sqlPhysExamOrtho As String
        Dim sqlPhysExamRom As String
        Dim sqlPhysExamVitalMenPost As String
        Dim sqlPhysExamCharges As String
        Dim sqlPhysExamDiagnosis As String
        Dim sqlPhysExamOrtho2 As String
        Dim sqlPhysExamPictures As String
        Dim sqlPhysExamTreatments As String
        Dim sqlPhysExamFoot As String
        Dim sqlPhysExamDailyTreats As String
        Dim sqlPhysExamDailyTreatsDetail As String
        Dim sqlPhysExamSystemsReview As String
        Dim sqlPhysExamSubluxation As String
        Dim sqlPhysExamAdditionalNotes As String
        Dim sqlPhysExamXray As String
        Dim sqlPhysExamCustom As String
        Dim sqlVisit2 As String
        Dim sqlVisits1Text As String
        Dim sqlPhysExamDailyTreatsLog As String
        Dim sqlVisitScreens As String
        Dim sqlPhysExamFlags As String
        Dim sqlPhysExamDetGoals As String
        Dim sqlFunctionLimits As String
        Dim sqlDynamicCombos As String
        Dim sqlfixationint As String

        Try
            ' A new key is always requested, but the overlay branch below replaces it with the
            ' target visit's own id.
            newVisit = GetKey("visits", "visit_id")

            ' When overlaying, the target's child rows are deleted first so the inserts below
            ' don't stack onto old data; its complaints are kept, which is why
            ' CopyPatientComplaints runs only when VisitIdToOverlayOn is 0.
            If VisitIdToOverlayOn > 0 Then
                newVisit = VisitIdToOverlayOn
                ' Delete the Existing Visit(Basically all children) but leave the patient complaints.
                DeletePatientVisit(CStr(VisitIdToOverlayOn), "", 0, 0, 0, False)
            End If

            ' The shared field is set before any statement runs, so after a failure it still holds
            ' the id that the copy was aimed at.
            gLastCopyVisitId = newVisit

            ' ScenarioAll picks a separate visits template; the same level also moves the visit2
            ' and large-text copies to the end of the method.
            If gComplaintCopyLevel = "ScenarioAll" Then
                sql = gSQL_visit_scenario_verion.Replace("visit_id_old", VisitIdToCopy.ToString())
            Else
                sql = gSQL_visit.Replace("visit_id_old", VisitIdToCopy.ToString())
            End If
            sql = sql.Replace("visit_id_new", newVisit.ToString())
            ' Format "u" begins with year-month-day, so its first ten characters are the date
            ' alone, wrapped here in single quotes to form an SQL string literal.
            sql = sql.Replace("visit_date_new", "'" + System.DateTime.Today.ToString("u").Substring(0, 10) + "'")

            ' Each template gets the same two plain-text replacements, old id first and then new
            ' id. For example, copying visit 10 into 25 turns "where visit_id = visit_id_old" into
            ' "where visit_id = 10" and "select visit_id_new" into "select 25".
            sqlPhysExamNeuro = gSQL_phy_exam_neuro.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamNeuro = sqlPhysExamNeuro.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamOrtho = gSQL_phy_exam_ortho.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamOrtho = sqlPhysExamOrtho.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamRom = gSQL_phy_exam_rom.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamRom = sqlPhysExamRom.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamVitalMenPost = gSQL_phy_exam_vital_men_post.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamVitalMenPost = sqlPhysExamVitalMenPost.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamCharges = gSQL_phys_exam_charges.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamCharges = sqlPhysExamCharges.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamDiagnosis = gSQL_phys_exam_diagnosis.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamDiagnosis = sqlPhysExamDiagnosis.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamOrtho2 = gSQL_phys_exam_ortho_II.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamOrtho2 = sqlPhysExamOrtho2.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamPictures = gSQL_phys_exam_pictures.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamPictures = sqlPhysExamPictures.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamTreatments = gSQL_phys_exam_treatments.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamTreatments = sqlPhysExamTreatments.Replace("visit_id_new", newVisit.ToString())

            Dim sqlSoap = gSQL_soap.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlSoap = sqlSoap.Replace("visit_id_new", newVisit.ToString())

            Dim sqlSoap2 = gSQL_soap2.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlSoap2 = sqlSoap2.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamFoot = gSQL_phys_exam_foot.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamFoot = sqlPhysExamFoot.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamDailyTreats = gSQL_phys_exam_daily_treatments.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamDailyTreats = sqlPhysExamDailyTreats.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamDailyTreatsDetail = gSQL_phys_exam_daily_treatments_detail.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamDailyTreatsDetail = sqlPhysExamDailyTreatsDetail.Replace("visit_id_new", newVisit.ToString())

            Dim sqlDailyLiving = gSQL_daily_living.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlDailyLiving = sqlDailyLiving.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamSystemsReview = gSQL_phys_exam_systems_review.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamSystemsReview = sqlPhysExamSystemsReview.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamSubluxation = gSQL_phys_exam_subluxation.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamSubluxation = sqlPhysExamSubluxation.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamAdditionalNotes = gSQL_phys_exam_additional_notes.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamAdditionalNotes = sqlPhysExamAdditionalNotes.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamXray = gSQL_phys_exam_xray.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamXray = sqlPhysExamXray.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamCustom = gSQL_phys_exam_custom.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamCustom = sqlPhysExamCustom.Replace("visit_id_new", newVisit.ToString())

            sqlVisit2 = gSQL_visit2.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlVisit2 = sqlVisit2.Replace("visit_id_new", newVisit.ToString())

            sqlVisits1Text = gSQL_visits_large_text.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlVisits1Text = sqlVisits1Text.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamDailyTreatsLog = gSQL_phys_exam_daily_treatments_log.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamDailyTreatsLog = sqlPhysExamDailyTreatsLog.Replace("visit_id_new", newVisit.ToString())

            sqlVisitScreens = gSQL_visit_screens.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlVisitScreens = sqlVisitScreens.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamFlags = gSQL_phys_exam_red_yellow_flags.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamFlags = sqlPhysExamFlags.Replace("visit_id_new", newVisit.ToString())

            sqlPhysExamDetGoals = gSQL_phys_exam_detailed_goals.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlPhysExamDetGoals = sqlPhysExamDetGoals.Replace("visit_id_new", newVisit.ToString())

            sqlReviewOfSystems = gSQL_Copy_Review_Of_Systems.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlReviewOfSystems = sqlReviewOfSystems.Replace("visit_id_new", newVisit.ToString())

            sqlReviewOfSystemsGen = gSQL_Copy_Review_Of_Systems_General.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlReviewOfSystemsGen = sqlReviewOfSystemsGen.Replace("visit_id_new", newVisit.ToString())

            sqlExamsOfSystems = gSQL_Copy_Exams_of_Systems.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlExamsOfSystems = sqlExamsOfSystems.Replace("visit_id_new", newVisit.ToString())

            sqlExamsOfSystemsGen = gSQL_Copy_Exams_of_Systems_General.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlExamsOfSystemsGen = sqlExamsOfSystemsGen.Replace("visit_id_new", newVisit.ToString())

            sqlFunctionLimits = gSQL_phys_exam_function_limits.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlFunctionLimits = sqlFunctionLimits.Replace("visit_id_new", newVisit.ToString())

            sqlDynamicCombos = gSQL_phys_exam_dynamic_combos.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlDynamicCombos = sqlDynamicCombos.Replace("visit_id_new", newVisit.ToString())

            sqlfixationint = gSQL_phys_exam_fixation.Replace("visit_id_old", VisitIdToCopy.ToString())
            sqlfixationint = sqlfixationint.Replace("visit_id_new", newVisit.ToString())

            ' These optional groups run before the main visits row and its children, and each
            ' depends only on its own shared flag.
            If gCopyReviewOfSystems Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlReviewOfSystems)
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlReviewOfSystemsGen)
            End If

            If gCopyExamsOfSystems Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlExamsOfSystems)
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlExamsOfSystemsGen)
            End If

            If gCopyFunctionalLimitations Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlFunctionLimits)
            End If

            ' This condition and the one at 226 cannot both be true, so the large-text copy runs
            ' at most once per call: here for a fresh, non-scenario copy when MRI or x-ray results
            ' are flagged, and there for scenario or overlay copies.
            If gComplaintCopyLevel <> "ScenarioAll" And VisitIdToOverlayOn = 0 And (gCopyMriResults Or gCopyXrayResults) Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlVisits1Text)
            End If

            ' From here on the statements run one at a time in this order. Because no transaction
            ' is opened, a failure partway through leaves the earlier rows in place.
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlDynamicCombos)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamNeuro)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamOrtho)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamRom)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamVitalMenPost)
            ' Charges, today's treatment details and the treatment log can each be left out by
            ' their own shared flag, while their neighbours are always copied.
            If Not gNotCopyCharges Then dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamCharges)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamDiagnosis)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamOrtho2)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamTreatments)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlSoap)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlSoap2)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamFoot)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamDailyTreats)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlVisitScreens)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamFlags)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamDetGoals)
            If Not gNoCopyTodayTreatments Then dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamDailyTreatsDetail)
            If Not gNoCopyTodayTreatmentLog Then dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamDailyTreatsLog)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamSystemsReview)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamSubluxation)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamAdditionalNotes)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamXray)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamCustom)
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlfixationint)
            ' Picture rows are copied last among the exam tables, and only when gCopyImageData is
            ' set.
            If gCopyImageData Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlPhysExamPictures)
            End If

            ' Complaints are copied only into a brand-new visit, since an overlaid visit keeps its
            ' existing complaints.
            If VisitIdToOverlayOn = 0 Then
                CopyPatientComplaints(VisitIdToCopy, newVisit)
            End If

            ' On the scenario or overlay path, visit2 and the large-text row are copied after all
            ' other tables.
            If (gComplaintCopyLevel = "ScenarioAll") Or VisitIdToOverlayOn > 0 Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlVisit2)
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sqlVisits1Text)
            End If
            CopyPriorVisitSuccessful = True

        Catch ex As Exception
            ' The exception is passed on only to GlobalErrorHandler, and the function then returns
            ' False.
            GlobalErrorHandler(ex)
        End Try

        Return CopyPriorVisitSuccessful
    End Function

    ''' <summary>
    ''' Builds an "insert into T(cols) select vals from T where visit_id = visit_id_old" template
    ''' for one table by reading its column names from sysobjects and syscolumns. In the select
    ''' list, visit_id becomes visit_id_new and visit_date becomes visit_date_new, so the output has
    ''' the same placeholders that CopyPriorVisit replaces. Columns ruled out by the shared copy
    ''' settings are removed from the catalog query itself, so they appear in neither list.
    ''' </summary>
    Public Shared Function BuildVisitCopySql(ByVal TableName As String) As String
        Dim noCopyColumns As String = ""
        Dim noCopyScreens As String = ""

        Dim sqlColumns As String = ""
        Dim sqlValues As String = ""
        Dim rdr As SqlClient.SqlDataReader
        Dim copyVisitXray As Boolean = gCopyXrayResults
        Dim copyFunctionalLimitations As Boolean = gCopyFunctionalLimitations
        Dim idx As Integer = 0
        Dim fields As String

        ' visits_scenario is not a real table name here: it builds a visits statement with x-ray
        ' text always included, whatever gCopyXrayResults says.
        If TableName = "visits_scenario" Then
            TableName = "visits"
            copyVisitXray = True
        End If

        sqlColumns = "insert into " + TableName + "("
        sqlValues = "select "

        ' The catalog query matches the table by name, and each filter below adds another
        ' condition on b.name.
        fields = "select b.name from sysobjects a, syscolumns b where a.name = '" + TableName + "' and a.id = b.id "
        ' ScenarioAll only skips the visits_large_text exclusions in this If block; the
        ' table-specific exclusions further down still apply at that level.
        If gComplaintCopyLevel = "ScenarioAll" Then
            ' copy everything
        ElseIf TableName = "visits_large_text" Then
            fields = fields + " and b.name not in ('function_prior_comments') "
            fields = fields + " and b.name not in ('duties_duress_comments') "
            fields = fields + " and b.name not in ('loss_enjoyment_comments') "

            If Not gCopyMriResults Then
                fields = fields + "and b.name not in ('mri_results')"
            End If

            If Not gCopyFunctionalLimitations Then
                fields = fields + "and b.name not in ('function_limits_comments')"
            End If
        End If

        If TableName = "phys_exam_function_limits" Then
            fields = fields + ""
        End If

        ' These tables each drop one id column, so the copied rows don't carry the source row's
        ' value for it.
        If TableName = "phys_exam_daily_treatments_detail" Or TableName = "phys_exam_daily_treatments_log" Or TableName = "phys_exam_detailed_goals" Then
            fields = fields + " and b.name != 'daily_id'"
        End If

        If TableName = "phys_exam_subluxation" Then
            fields = fields + " and b.name != 'phys_exam_subluxation_id'"
        End If

        If TableName = "phys_exam_fixation" Then
            fields = fields + " and b.name != 'phys_exam_fixation_id'"
        End If

        If TableName = "phys_exam_diagnosis" Then
            ' this is for the snomed lookup id.
            fields = fields + " and b.name != 'changed_dt' and b.name != 'prior_snomed_ct_id' and b.name != 'phys_exam_diagnosis_id' "
        End If

        ' The soap exclusions come in two forms: a fixed list that is always left out, and
        ' flag-driven names gathered into noCopyColumns for one combined "not in" at the end.
        If TableName = "soap" Then
            fields = fields + " and b.name not in ('xray_desc','onset', 'palliative', 'provocative', 'quality_sharp','quality_dull' ,'quality_stabbing', 'quality_other','quality_other_loc', 'radiating', 'radiating_where', 'sight','severity', 'timing', 'timing_other', 'nc_last','notablesymp')"
            If gNoCopySubjectiveComments Then
                noCopyColumns += "'Subjective_Comments',"
            End If

            If gNoCopyObjectiveComments Then
                noCopyColumns += "'swellcerar','swellthorar','swelllumar','swellsacar','swellpelar','swellshoar','swellelbar','swellwriar','swellknear','swellfoot','sublux_notes',"
            End If

            If gNoCopyAssessmentComments Then
                noCopyColumns += "'ExacerbationText','NewConditionText','OtherText',"
            End If

            If gNoCopySubjectiveComments Then
                noCopyColumns += "'Subjective_Comments',"
            End If
        End If

        If TableName = "soap2" Then
            If gNoCopyPlanComments Then
                noCopyColumns += "'plan_comments',"
            End If

            If gNoCopyPlanGoals Then
                noCopyColumns += "'plan_goals',"
            End If
        End If

        ' copyVisitXray is the shared x-ray flag, except for visits_scenario, where it was forced
        ' to True above.
        If TableName = "visits" And Not copyVisitXray Then
            fields = fields + " and b.name not in ('xray_desc')"
        End If

        ' don't copy certain fields...
        If TableName = "visits" Then
            ' These visits columns are never copied, at any copy level.
            fields = fields + " and b.name not in ('charges_sent','signed_date','appointment_id','locked')"
        End If

        ' don't copy certain fields...
        If TableName = "phys_exam_daily_treatments" Then
            If gNoCopyTreatmentComments Then
                noCopyColumns += "'notes',"
            End If

            ' The empty branch means the second-provider columns are copied only when
            ' gCopy2ndProviderDailyTreatments is set; otherwise they join the exclusion list.
            If gCopy2ndProviderDailyTreatments Then
            Else
                noCopyColumns += " 'treating_provider2_id', 'treating_provider2_sign_date',"
            End If
        End If

        If TableName = "phys_exam_charges" Then
            ' don't copy certain fields...
            fields = fields + " and b.name not in ('charge_id')"
        End If

        If TableName = "phys_exam_treatments" Then
            ' don't copy certain fields...
            fields = fields + " and b.name not in ('plan_order')"
        End If

        ' Every flag-driven name is added with a trailing comma, so one trim is enough. For
        ' example, with both soap2 flags set, "'plan_comments','plan_goals'," becomes " and b.name
        ' not in ('plan_comments','plan_goals')".
        If noCopyColumns <> "" Then
            ' removes the last comma...
            noCopyColumns = noCopyColumns.Substring(0, noCopyColumns.Length - 1)
            fields = fields + " and b.name not in (" + noCopyColumns + ")"
        End If

        ' The column list and the value list are built in the same pass over the reader, so they
        ' stay aligned whatever order the catalog returns the names in.
        rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, fields)
        While rdr.Read
            If idx <> 0 Then
                sqlColumns = sqlColumns + ","
                sqlValues = sqlValues + ","
            End If
            sqlColumns = sqlColumns + rdr("name")
            ' Only these names are swapped, compared in lower case; every other column copies its
            ' own value from the source row.
            If rdr.GetString(0).ToLower = "visit_id" Then
                sqlValues = sqlValues + "visit_id_new"
            ElseIf rdr.GetString(0).ToLower = "visit_date" Then
                sqlValues = sqlValues + "visit_date_new"
            ElseIf rdr.GetString(0).ToLower = "objectiveplan" Then
                ' The objectiveplan column is never copied; each new row gets this fixed text
                ' instead.
                sqlValues = sqlValues + "'Proceed with Therapies as directed'"
            Else
                sqlValues = sqlValues + rdr("name")
            End If

            idx += 1
        End While
        rdr.Close()

        sqlColumns = sqlColumns + ") "
        ' For a table with columns visit_id, a and b, the result is "insert into T(visit_id,a,b)
        ' select visit_id_new,a,b from T where visit_id = visit_id_old".
        sqlValues = sqlValues + " from " + TableName + " where visit_id = visit_id_old"

        ' Custom-screen exclusions filter source rows by screen_id, so they are added to the WHERE
        ' clause after the visit condition, not to the column lists.
        If TableName = "phys_exam_custom" Then
            ' Don't copy the rows of the excluded custom screens
            If gNoCopyCustomScreen1 Then
                noCopyScreens += "75,"
            End If
            If gNoCopyCustomScreen2 Then
                noCopyScreens += "77,"
            End If
            If gNoCopyCustomScreen3 Then
                noCopyScreens += "78,"
            End If
            If gNoCopyCustomScreen4 Then
                noCopyScreens += "161,"
            End If
            If gNoCopyCustomScreen5 Then
                noCopyScreens += "162,"
            End If
            If gNoCopyCustomScreen6 Then
                noCopyScreens += "163,"
            End If
            If gNoCopyCustomScreen7 Then
                noCopyScreens += "164,"
            End If
            If gNoCopyCustomScreen8 Then
                noCopyScreens += "165,"
            End If
            If gNoCopyCustomScreen9 Then
                noCopyScreens += "166,"
            End If
            If gNoCopyCustomScreen10 Then
                noCopyScreens += "167,"
            End If
            If gNoCopyCustomExamScreen1 Then
                noCopyScreens += "79,"
            End If
            If gNoCopyCustomExamScreen2 Then
                noCopyScreens += "80,"
            End If
            If gNoCopyCustomExamScreen3 Then
                noCopyScreens += "81,"
            End If
            If gNoCopyCustomExamScreen4 Then
                noCopyScreens += "168,"
            End If
            If gNoCopyCustomExamScreen5 Then
                noCopyScreens += "169,"
            End If
            If gNoCopyCustomExamScreen6 Then
                noCopyScreens += "170,"
            End If
            If gNoCopyCustomExamScreen7 Then
                noCopyScreens += "171,"
            End If
            If gNoCopyCustomExamScreen8 Then
                noCopyScreens += "172,"
            End If
            If gNoCopyCustomExamScreen9 Then
                noCopyScreens += "173,"
            End If
            If gNoCopyCustomExamScreen10 Then
                noCopyScreens += "174,"
            End If
            ' The screen ids are joined with commas and trimmed the same way as noCopyColumns;
            ' with no flags set, no screen filter is added.
            If noCopyScreens <> "" Then
                ' removes the last comma...
                noCopyScreens = noCopyScreens.Substring(0, noCopyScreens.Length - 1)
                sqlValues = sqlValues + " and screen_id not in (" + noCopyScreens + ")"
            End If
        End If

        ' Charge rows are selected in charge_id order, so the copies are inserted in the source's
        ' order.
        If TableName = "phys_exam_charges" Then
            sqlValues = sqlValues + " order by charge_id "
        End If

        Return sqlColumns + sqlValues
    End Function

    ''' <summary>
    ''' Copies each complaint of the source visit, and for the All and ScenarioAll levels its detail
    ''' rows, giving every copy a new complaint_id. Exceptions are not caught here, so inside
    ''' CopyPriorVisit they reach its handler and make it return False.
    ''' </summary>
    Public Shared Sub CopyPatientComplaints(ByVal VisitIdToCopy As Integer, ByVal NewVisitId As Integer)
        Dim sql As String
        Dim rdr As SqlClient.SqlDataReader
        Dim sqlPatientComplaints As String
        Dim sqlPatientComplaintsSelect As String
        Dim sqlPatientComplaintsDetail As String
        Dim sqlPatientComplaintsDetailSelect As String

        Dim newComplaintId As Integer
        Dim oldComplaintId As Integer

        sql = "select patient_id,case_id,visit_id,image_areas_id,complaint_id from patient_complaints where visit_id = " + VisitIdToCopy.ToString()

        ' The reader keeps gDBConnection2 busy for the whole loop, while the inserts go through
        ' gDBConnection1, so reads and writes never share one connection.
        rdr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sql)

        Try
            While rdr.Read
                oldComplaintId = rdr.GetInt32(4)
                ' Each source complaint gets its own key. For example, complaint 7 on visit 10
                ' copied to visit 25 with new key 31 becomes "select
                ' patient_id,case_id,25,image_areas_id,31,... where visit_id = 10 and complaint_id
                ' = 7".
                newComplaintId = GetKey("patient_complaints", "complaint_id")

                sqlPatientComplaints = "insert into patient_complaints (patient_id,case_id,visit_id,image_areas_id,complaint_id,sequence_no,feeling_today,assessment_today,location,pain_level,pain_type,body_side"
                sqlPatientComplaintsSelect = "select patient_id,case_id," + NewVisitId.ToString() + ",image_areas_id," + newComplaintId.ToString() + ",sequence_no,feeling_today,assessment_today,location,pain_level,pain_type,body_side"

                ' Lower copy levels carry only the base columns; All and ScenarioAll add the
                ' descriptive and comment columns and the original complaint id.
                If gComplaintCopyLevel = "All" Or gComplaintCopyLevel = "ScenarioAll" Then
                    sqlPatientComplaints = sqlPatientComplaints + ",onset,severity,frequency,overall_comments,onset_comments,pallative_comments,provocative_comments,quality_comments,radiating_comments,site_comments,timing_comments,side_effects_comments,specifics_comments, original_complaint_id"
                    sqlPatientComplaintsSelect = sqlPatientComplaintsSelect + ",onset,severity,frequency,overall_comments,onset_comments,pallative_comments,provocative_comments,quality_comments,radiating_comments,site_comments,timing_comments,side_effects_comments,specifics_comments, original_complaint_id"
                End If

                ' Copied rows always start with row_version 1, whatever the source row held.
                sqlPatientComplaints = sqlPatientComplaints + ",row_version) "
                sqlPatientComplaintsSelect = sqlPatientComplaintsSelect + ",1 from patient_complaints where visit_id = " + VisitIdToCopy.ToString() + " and complaint_id = " + oldComplaintId.ToString()
                sql = sqlPatientComplaints + " " + sqlPatientComplaintsSelect
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)

                ' Detail rows are moved under the new complaint id, and only at the two full copy
                ' levels.
                If gComplaintCopyLevel = "All" Or gComplaintCopyLevel = "ScenarioAll" Then
                    sqlPatientComplaintsDetail = "insert into patient_complaints_detail (complaint_id,option_id,option_type_id,row_version)"
                    sqlPatientComplaintsDetailSelect = "select " + newComplaintId.ToString() + ",option_id,option_type_id,1 from patient_complaints_detail where complaint_id = " + oldComplaintId.ToString()
                    sql = sqlPatientComplaintsDetail + " " + sqlPatientComplaintsDetailSelect
                    dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
                End If

            End While
        Finally
            ' The reader is opened before the Try block, so Finally closes it only when it was
            ' actually obtained, even when an insert throws.
            rdr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' With gUseUNCPaths off, the path comes back unchanged; otherwise ShareCollection.PathToUnc
    ''' converts it.
    ''' </summary>
    Public Shared Function GetUNCPath(ByVal Path As String) As String
        If Not gUseUNCPaths Then
            Return Path
        Else
            Dim unc_path As String
            unc_path = ShareCollection.PathToUnc(Path)
            Return unc_path
        End If
    End Function

    ''' <summary>
    ''' Runs a script file as separate statements split on a marker, then optionally renames the
    ''' file so it is marked as applied. It returns False on the first failed chunk or on a failed
    ''' rename, and chunks that ran before a failure stay applied.
    ''' </summary>
    Public Shared Function ApplySqlFileToDb(ByVal SqlFile As String, ByVal RenameFile As Boolean, ByVal DefaultEncoding As Boolean) As Boolean
        Dim renamedFileName As String
        Dim fileInfo As FileInfo = Nothing
        Dim sr As StreamReader
        Dim sw As StreamWriter = Nothing
        Dim query As String = ""
        Dim sql As String
        Dim endChar As String
        Dim foundAt As Integer

        ' The marker is built from two pieces, 23 characters in all, and is searched for as plain
        ' text.
        endChar = "PPT_GO_NOW!" + "_PPT_GO_NOW!"

        gMdiStatusBar.Text = "Updating Database with file: " + SqlFile

        ' With DefaultEncoding the file is read in the system's default encoding; otherwise
        ' StreamReader's own default, UTF-8 with byte-order-mark detection, is used.
        If DefaultEncoding Then
            sr = New StreamReader(SqlFile, System.Text.Encoding.Default)
        Else
            sr = New StreamReader(SqlFile)
        End If
        sql = sr.ReadToEnd
        sr.Close()

        If gSystemDebugLevel > 0 Then MessageBox.Show("Length: " + sql.Length.ToString)

        ' InStr is 1-based and returns 0 when the marker is absent, which ends the loop. Text
        ' after the last marker is never executed, and a file with no marker runs nothing but
        ' still returns True.
        foundAt = InStr(sql, endChar)

        While foundAt <> 0
            Try
                If gSystemDebugLevel > 0 Then
                    ' In debug mode each chunk reopens update_debug.txt in append mode in the
                    ' current directory and closes it at the end of that pass.
                    sw = New StreamWriter("update_debug.txt", True)
                    sw.WriteLine("Top of Loop")
                End If

                ' foundAt - 1 is the number of characters before the marker. With the marker at
                ' position 11, the query is the first 10 characters.
                query = sql.Substring(0, foundAt - 1)
                If gSystemDebugLevel > 0 Then sw.WriteLine(query)

                ' Each chunk runs as its own command, so a chunk must be a complete batch on its
                ' own.
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, query)
                If gSystemDebugLevel > 0 Then sw.WriteLine("After Execute")
                ' Drops foundAt + 23 characters: the foundAt - 1 before the marker, the
                ' 23-character marker, and one more character after it, if there is one. With the
                ' marker at position 11, 34 characters go.
                sql = sql.Remove(0, Math.Min(foundAt + endChar.Length, sql.Length))
                foundAt = InStr(sql, endChar)

                If gSystemDebugLevel > 0 Then
                    sw.Flush()
                    sw.Close()
                End If
            Catch ex As Exception
                MessageBox.Show(SqlFile + ": There was a problem updating the ChiroWrite database.  Please contact Melralin Solutions for assistance.")
                MessageBox.Show("SQL: " + query)
                MessageBox.Show(ex.ToString)
                If gSystemDebugLevel > 0 Then
                    sw.Flush()
                    sw.Close()
                End If
                Return False
            End Try
        End While

        If gSystemDebugLevel > 0 Then MessageBox.Show("File applied to database")

        If RenameFile Then
            Try
                ' The applied file is renamed to carry a .sqo suffix; an existing file with that
                ' name is deleted first, because File.Move throws when the destination already
                ' exists.
                renamedFileName = SqlFile + ".sqo"
                If System.IO.File.Exists(renamedFileName) Then
                    System.IO.File.Delete(renamedFileName)
                End If
                System.IO.File.Move(SqlFile, renamedFileName)
            Catch ex As Exception
                MessageBox.Show(SqlFile + ": There was a problem renaming the file.  Please contact Melralin Solutions for assistance.")
                MessageBox.Show(ex.ToString)
                Return False
            End Try
        End If

        If gSystemDebugLevel > 0 Then MessageBox.Show("End of SQL File")

        ' True means every chunk before the last marker ran and, when asked for, the rename
        ' succeeded.
        Return True
    End Function

#End Region

End Class
