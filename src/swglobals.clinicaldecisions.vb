' Finds which active decision rules with no stored decision SQL apply to one patient, and returns
' their ids. Every rule id is read first. For each rule, the patient's status rows are checked. A
' rule that already has a status row is reported unless its dismissed flag is "Y". Any other rule
' has its diagnosis codes, medications, lab criteria and demographic and date settings loaded and
' turned into one SELECT over patient. If the patient id is in that result, the rule is reported
' and a status row is inserted, so later runs take the first path. SqlNumber and SqlComparison
' normalise lab values, ages and operators before they are spliced into that text.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Globalization

Imports melralin.solutions.swdbhelper

Partial Public Class swglobals


#Region "Clinical Decisions"

    'Formats a numeric rule value for use in decision sql
    Private Shared Function SqlNumber(ByVal value As Object) As String
        ' Null and DBNull both come back as "". Callers treat "" as "no value", so an empty
        ' age_begin drops the age filter entirely.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        If TypeOf value Is String Then
            Dim text As String = CStr(value)
            ' Only the exact empty string returns early. Whitespace-only text trims to "" and then
            ' makes Decimal.Parse throw FormatException.
            If text = "" Then Return text
            ' Parsing and printing both use the invariant culture, so the result always uses "."
            ' no matter what the machine culture is. For example, " 18.50 " becomes "18.50". Text
            ' such as "18,5" has a comma, which NumberStyles.Float does not allow, so it throws
            ' FormatException.
            Return Decimal.Parse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        End If
        ' Numeric types such as Integer or Double go through Convert.ToDecimal. A value outside
        ' Decimal's range throws OverflowException, and non-numeric objects throw as well.
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    'Returns the sql comparison operator of a lab result rule
    Private Shared Function SqlComparison(ByVal measure As String) As String
        ' This is a whitelist of operators, returned trimmed, so " >= " is spliced as ">=". Any
        ' other text, an empty measure included, throws FormatException. A Nothing measure fails
        ' at Trim.
        Select Case measure.Trim()
            Case "=", "<", ">", "<=", ">=", "<>", "!="
                Return measure.Trim()
            Case Else
                Throw New FormatException("Unsupported comparison operator: " & measure)
        End Select
    End Function

    'Function that runs clinical decisions that have no decision sql
    Public Shared Function RunClinicalDecisions(ByVal patientId As Integer) As ArrayList
        ' i indexes decisionIDs and is advanced by hand. Every branch of the loop body adds
        ' exactly one, so each rule is visited once.
        Dim i As Integer
        Dim diagnosisCodeIDs As ArrayList = New ArrayList
        Dim decisionIDs As ArrayList = New ArrayList
        Dim sql As String = ""
        Dim rdr As SqlClient.SqlDataReader
        Dim medications As ArrayList = New ArrayList
        Dim medication As String
        Dim currentDecisionID As String = ""
        Dim ageType As String = ""
        Dim sex As String = ""
        Dim ageBegin As String = ""
        Dim ageEnd As String = ""
        Dim raceID As String = ""
        Dim ethnicityID As String = ""
        Dim languageID As String = ""
        Dim decisionDescription As String = ""
        Dim includeDates As String = ""
        Dim exists As Boolean = False
        Dim clinicalDecisions As ArrayList = New ArrayList
        Dim lvClinicalDecisionsStatus As ListView = New ListView
        Dim dismissed As String = ""
        Dim LabResultList As ListView = New ListView
        Dim myListViewItem As ListViewItem
        Dim fromDate As String = ""
        Dim toDate As String = ""

        'First need to find all the active clinical decisions that have no decision sql
        sql = "SELECT decision_id from clinical_decisions where status = 'Active' and rule_type='Decision' and decision_sql is null "
        ' All rule ids are read and the reader closed before the loop opens further readers on the
        ' same connection.
        rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

        While rdr.Read()
            decisionIDs.Add(CStr(rdr("decision_id")))
        End While
        rdr.Close()

        ' Each pass evaluates one rule. Results accumulate in clinicalDecisions, which is the
        ' returned list.
        While i < decisionIDs.Count
            currentDecisionID = CStr(decisionIDs.Item(i))

            ' The criteria lists and the date range are reset for each decision so one rule's
            ' conditions never carry into the next.
            diagnosisCodeIDs = New ArrayList
            medications = New ArrayList
            LabResultList = New ListView
            lvClinicalDecisionsStatus = New ListView
            fromDate = ""
            toDate = ""
            includeDates = ""

            ' This query depends only on the patient, yet it is rerun for every rule. Rebuilding
            ' the list each pass makes it include status rows inserted by earlier passes of this
            ' same loop.
            sql = "SELECT status_id, decision_id, patient_id, dismissed from clinical_decisions_status where patient_id = " & patientId.ToString
            rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

            While rdr.Read()
                myListViewItem = New ListViewItem(CStr(rdr("status_id")))
                myListViewItem.SubItems.Add(CStr(rdr("decision_id")))
                myListViewItem.SubItems.Add(CStr(rdr("patient_id")))
                myListViewItem.SubItems.Add(sNullToEmpty(rdr("dismissed")))
                lvClinicalDecisionsStatus.Items.Add(myListViewItem)
            End While
            rdr.Close()

            ' The answer picks the path. An existing status row means the rule's criteria are not
            ' evaluated again.
            exists = DecisionStatusExist(currentDecisionID, lvClinicalDecisionsStatus)

            If exists Then
                dismissed = GetDismissInfo(currentDecisionID, lvClinicalDecisionsStatus)
                ' Only "Y" suppresses the rule. Any other dismissed text, empty included, still
                ' reports it.
                If dismissed = "Y" Then
                    i = i + 1
                Else
                    clinicalDecisions.Add(currentDecisionID)
                    i = i + 1
                End If
            Else
                'First need to collect all the diagnosis codes associated with this decision
                sql = "SELECT diagnosis_code_id from clinical_decisions_conditions WHERE decision_id = " & currentDecisionID
                ' Each diagnosis id is spliced later into an IN list without quotes.
                rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

                While rdr.Read()
                    diagnosisCodeIDs.Add(CStr(rdr("diagnosis_code_id")))
                End While
                rdr.Close()

                'Collect all the medications associated with this decision
                sql = "SELECT DISTINCT medication from clinical_decisions_medications WHERE decision_id= " & currentDecisionID
                rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

                While rdr.Read()
                    ' Doubling single quotes lets the name sit inside a quoted SQL literal.
                    ' DISTINCT keeps a repeated medication from adding a second identical
                    ' subquery.
                    medications.Add(sNullToEmpty(rdr("medication")).Replace("'", "''"))
                End While
                rdr.Close()

                'Collect all the labresults associated with this decision
                sql = "SELECT DISTINCT test_name, measure, value, and_or from clinical_decisions_laboratory WHERE decision_id=" & currentDecisionID
                rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

                ' Finally closes the reader even when SqlComparison or SqlNumber throws. The
                ' exception still propagates out of RunClinicalDecisions.
                Try
                    While rdr.Read()
                        ' Sub-item layout is 0 test name, 1 operator, 2 value and 3 and_or. The
                        ' lab clause builders below read them by these positions.
                        myListViewItem = New ListViewItem(CStr(rdr("test_name")).Replace("'", "''"))
                        myListViewItem.SubItems.Add(SqlComparison(sNullToEmpty(rdr("measure"))))
                        myListViewItem.SubItems.Add(SqlNumber(rdr("value")))
                        myListViewItem.SubItems.Add(sNullToEmpty(rdr("and_or")))
                        LabResultList.Items.Add(myListViewItem)
                    End While
                Finally
                    rdr.Close()
                End Try

                'Collect sex, age, race and other information for this current decision
                sql = "SELECT  sex, age_condition,age_begin,age_end,race,ethnicity_id,language_id, description,from_date,to_date,include_dates FROM clinical_decisions WHERE decision_id=" & currentDecisionID
                rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

                ' If more than one row came back, each column takes the last row's value.
                While rdr.Read()

                    sex = sNullToEmpty(rdr("sex")).Replace("'", "''")
                    ageType = sNullToEmpty(rdr("age_condition"))
                    ageBegin = SqlNumber(rdr("age_begin"))
                    ageEnd = SqlNumber(rdr("age_end"))
                    raceID = sNullToEmpty(rdr("race")).Replace("'", "''")

                    ' Ordinals 5, 6, 8, 9 and 10 are positions in the SELECT list above:
                    ' ethnicity_id, language_id, from_date, to_date and include_dates. Reordering
                    ' that list changes which column these checks test.
                    If rdr.IsDBNull(5) Then
                        ' In VB, Nothing compared with "" counts as equal, so a null ethnicity
                        ' skips the ethnicity filter below. The same holds for language.
                        ethnicityID = Nothing
                    Else
                        ' The id is spliced later as an unquoted number.
                        ethnicityID = CType(intNullToEmpty(rdr("ethnicity_id")), String)
                    End If

                    If rdr.IsDBNull(6) Then
                        languageID = Nothing
                    Else
                        languageID = CType(intNullToEmpty(rdr("language_id")), String)
                    End If

                    If Not rdr.IsDBNull(8) Then
                        fromDate = sNullToEmpty(rdr("from_date")).Replace("'", "''")
                    End If

                    If Not rdr.IsDBNull(9) Then
                        toDate = sNullToEmpty(rdr("to_date")).Replace("'", "''")
                    End If

                    ' Only emptiness matters later. Any non-empty include_dates text turns on the
                    ' from_date to to_date range for visits, medications and labs.
                    If Not rdr.IsDBNull(10) Then
                        includeDates = sNullToEmpty(rdr("include_dates"))
                    End If

                    decisionDescription = sNullToEmpty(rdr("description"))

                End While
                rdr.Close()

                'Start off generated where clause here
                Dim Where As String = " Where "
                ' Where keeps its initial " Where " text until a condition is added. Each block
                ' compares against it to decide whether its clause needs a leading "AND ".
                Dim FromStatement As String = " FROM patient p"
                Dim JoinStatement As String = ""

                'Start buidling new dynamic where clause to run sql
                sql = "SELECT Distinct p.patient_id "

                ' The sex test runs first, so it never needs an AND prefix. Empty or "All" means
                ' no sex filter.
                If (sex <> "" And sex <> "All") Then
                    Where &= "p.sex = '" & sex & "' "
                End If

                ' Nothing is added without ageBegin, or for an age_condition text not listed here.
                ' "Between" is inclusive at both ends, so 18 and 65 give ">= 18 AND ... <= 65"; with
                ' no age_end it is ">= 18" alone.
                If (ageType <> "" And ageBegin <> "") Then

                    ' Age is computed in SQL for each patient from Date_Of_Birth, using
                    ' dbo.offsetdate with gTimeOffset as the reference date.
                    If ageType = "Between" And ageEnd <> "" Then
                        If Where = " Where " Then
                            Where &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) >= " & ageBegin & " AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) <= " & ageEnd & " "
                        Else
                            Where &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) >= " & ageBegin & " AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) <= " & ageEnd & " "
                        End If
                    ElseIf ageType = "Greater than or equal to" Or ageType = "Between" Then
                        If Where = " Where " Then
                            Where &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) >= " & ageBegin & " "
                        Else
                            Where &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) >= " & ageBegin & " "
                        End If
                    ElseIf ageType = "Less than or equal to" Then
                        ' Here ageBegin is the upper bound and ageEnd is ignored. For example, 12
                        ' gives "<= 12".
                        If Where = " Where " Then
                            Where &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) <= " & ageBegin & " "
                        Else
                            Where &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) <= " & ageBegin & " "
                        End If
                    ElseIf ageType = "Equal to" Then
                        If Where = " Where " Then
                            Where &= "dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) = " & ageBegin & " "
                        Else
                            Where &= "AND dbo.GetAge(p.Date_Of_Birth, dbo.offsetdate(" & gTimeOffset.ToString() & ")) = " & ageBegin & " "
                        End If
                    End If

                End If

                ' Race is compared as quoted text. Ethnicity and language below are compared as
                ' bare numbers.
                If raceID <> "" Then
                    If Where = " Where " Then
                        Where &= "p.race = '" & raceID & "' "
                    Else
                        Where &= "AND p.race = '" & raceID & "' "
                    End If
                End If

                If ethnicityID <> "" Then
                    If Where = " Where " Then
                        Where &= "p.ethnicity_id = " & ethnicityID & " "
                    Else
                        Where &= "AND p.ethnicity_id = " & ethnicityID & " "
                    End If
                End If

                If languageID <> "" Then
                    If Where = " Where " Then
                        Where &= "p.language_id = " & languageID & " "
                    Else
                        Where &= "AND p.language_id = " & languageID & " "
                    End If
                End If

                ' Each code adds its own IN subquery, and the subqueries are joined by AND, so the
                ' patient needs every listed code on some visit. For example, codes 10 and 20 give
                ' two subqueries, and a patient with only 10 fails.
                If diagnosisCodeIDs.Count > 0 Then
                    For Each sDiagnosisCodeID As String In diagnosisCodeIDs
                        If Where = " Where " Then
                            Where &= "p.patient_id IN (SELECT v.patient_id FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC WHERE v.patient_id = p.patient_id AND pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id AND pED.diagnostic_id IN (" & sDiagnosisCodeID & ") "

                            ' The date range applies to visit_date. BETWEEN includes both ends.
                            If includeDates <> Nothing Then
                                Where &= " AND v.visit_date BETWEEN '" & fromDate & "' AND '" & toDate & "'"
                            End If

                            Where &= ") "

                        Else
                            Where &= "AND p.patient_id IN (SELECT v.patient_id FROM visits v, phys_exam_diagnosis pED, diagnostic_codes dC WHERE v.patient_id = p.patient_id AND pED.visit_id = v.visit_id AND pED.diagnostic_id = dC.diagnostic_id AND pED.diagnostic_id IN (" & sDiagnosisCodeID & ") "

                            If includeDates <> Nothing Then
                                Where &= " AND v.visit_date BETWEEN '" & fromDate & "' AND '" & toDate & "'"
                            End If

                            Where &= ") "

                        End If
                    Next
                End If

                ' As with diagnoses, each medication adds its own AND-ed subquery, so every listed
                ' medication must appear. It is matched by exact text, with the range applied to
                ' effective_dt.
                If medications.Count > 0 Then
                    For Each medication In medications
                        If Where = " Where " Then
                            Where &= "p.patient_id IN (SELECT p_meds.patient_id FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & medication & "' "

                            If includeDates <> Nothing Then
                                Where &= "AND p_meds.effective_dt BETWEEN '" & fromDate & "' AND '" & toDate & "') "
                            Else
                                Where &= ") "
                            End If

                        Else
                            Where &= "AND p.patient_id IN (SELECT p_meds.patient_id FROM patient_medications p_meds WHERE p_meds.patient_id = p.patient_id AND p_meds.medication = '" & medication & "' "

                            If includeDates <> Nothing Then
                                Where &= "AND p_meds.effective_dt BETWEEN '" & fromDate & "' AND '" & toDate & "') "
                            Else
                                Where &= ") "
                            End If

                        End If
                    Next
                End If

                'This is for handling multiple lab results
                If LabResultList.Items.Count > 0 Then
                    Dim labSeparator As String
                    ' The join mode comes only from the first lab row's and_or. "OR" builds one
                    ' subquery in which any listed test may match. Any other value, an empty one
                    ' included, joins a separate aliased copy of patient_lab_results per row, so
                    ' every test must match. and_or on later rows is never read.
                    If LabResultList.Items(0).SubItems(3).Text = "OR" Then

                        labSeparator = "OR "

                        ' OR mode builds a single correlated subquery with one parenthesised group
                        ' per row. For example, rows Glucose > 126 and A1C >= 6.5 give
                        ' "((test_name = 'Glucose' AND value > 126) OR (test_name = 'A1C' AND
                        ' value >= 6.5))". Only result rows flagged numeric_result='Y' are
                        ' converted to float and compared.
                        If Where = " Where " Then
                            Where &= "p.patient_id IN (SELECT p_results.patient_id FROM patient_lab_results p_results WHERE p_results.patient_id = p.patient_id AND p_results.numeric_result='Y' AND ("
                            ' The first row gets no separator. Later rows are prefixed with
                            ' labSeparator, and each row's optional date test stays inside its own
                            ' parentheses.
                            For Each myListViewItem In LabResultList.Items
                                If myListViewItem.Index = 0 Then
                                    Where &= "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If includeDates <> Nothing Then
                                        Where &= " AND p_results.test_date BETWEEN '" & fromDate & "' AND '" & toDate & "') "
                                    Else
                                        Where &= ") "
                                    End If
                                Else
                                    Where &= labSeparator & "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If includeDates <> Nothing Then
                                        Where &= " AND p_results.test_date BETWEEN '" & fromDate & "' AND '" & toDate & "') "
                                    Else
                                        Where &= ") "
                                    End If
                                End If
                            Next
                            Where &= "))"
                        Else
                            Where &= " AND p.patient_id IN (SELECT p_results.patient_id FROM patient_lab_results p_results WHERE p_results.patient_id = p.patient_id AND p_results.numeric_result='Y' AND ("
                            ' This repeats the text built above, with " AND " in front because
                            ' earlier conditions already exist.
                            For Each myListViewItem In LabResultList.Items
                                If myListViewItem.Index = 0 Then
                                    Where &= "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If includeDates <> Nothing Then
                                        Where &= " AND p_results.test_date BETWEEN '" & fromDate & "' AND '" & toDate & "') "
                                    Else
                                        Where &= ") "
                                    End If
                                Else
                                    Where &= labSeparator & "(p_results.test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results.test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text
                                    If includeDates <> Nothing Then
                                        Where &= " AND p_results.test_date BETWEEN '" & fromDate & "' AND '" & toDate & "') "
                                    Else
                                        Where &= ") "
                                    End If
                                End If
                            Next
                            Where &= "))"
                        End If

                    Else
                        ' AND mode adds one comma-joined copy of patient_lab_results per row,
                        ' aliased by the row index. For example, two rows give "FROM patient p,
                        ' patient_lab_results p_results0,  patient_lab_results p_results1". Each
                        ' alias must find its own matching result row for the same patient.
                        For Each myListViewItem In LabResultList.Items
                            If Where = " Where " Then
                                ' The FROM addition is the same in both branches. Only whether the
                                ' row's first condition starts with AND differs.
                                FromStatement &= ",  patient_lab_results p_results" & myListViewItem.Index.ToString()
                                If myListViewItem.Index = 0 Then
                                    Where &= "p_results" & myListViewItem.Index.ToString() & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString() & ".numeric_result='Y' AND p_results" & myListViewItem.Index.ToString() & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results" & myListViewItem.Index.ToString() & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If includeDates <> Nothing Then
                                        Where &= "AND p_results" & myListViewItem.Index.ToString() & ".test_date BETWEEN '" & fromDate & "' AND '" & toDate & "'"
                                    End If
                                Else
                                    Where &= "AND p_results" & myListViewItem.Index.ToString() & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString() & ".numeric_result='Y' "
                                    Where &= "AND p_results" & myListViewItem.Index.ToString() & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results" & myListViewItem.Index.ToString() & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If includeDates <> Nothing Then
                                        Where &= "AND p_results" & myListViewItem.Index.ToString() & ".test_date BETWEEN '" & fromDate & "' AND '" & toDate & "'"
                                    End If
                                End If
                            Else
                                ' This path is taken once Where already holds a condition, so even
                                ' row 0 is prefixed with AND.
                                FromStatement &= ",  patient_lab_results p_results" & myListViewItem.Index.ToString()
                                If myListViewItem.Index = 0 Then
                                    Where &= "AND p_results" & myListViewItem.Index.ToString() & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString() & ".numeric_result='Y' AND p_results" & myListViewItem.Index.ToString() & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results" & myListViewItem.Index.ToString() & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If includeDates <> Nothing Then
                                        Where &= "AND p_results" & myListViewItem.Index.ToString() & ".test_date BETWEEN '" & fromDate & "' AND '" & toDate & "'"
                                    End If
                                Else
                                    Where &= "AND p_results" & myListViewItem.Index.ToString() & ".patient_id = p.patient_id AND p_results" & myListViewItem.Index.ToString() & ".numeric_result='Y' "
                                    Where &= "AND p_results" & myListViewItem.Index.ToString() & ".test_name = '" & myListViewItem.SubItems(0).Text & "' AND convert(float, p_results" & myListViewItem.Index.ToString() & ".test_result_value) " & myListViewItem.SubItems(1).Text & " " & myListViewItem.SubItems(2).Text & " "
                                    If includeDates <> Nothing Then
                                        Where &= "AND p_results" & myListViewItem.Index.ToString() & ".test_date BETWEEN '" & fromDate & "' AND '" & toDate & "'"
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' With no criteria at all, no WHERE is emitted. The query then returns every
                ' patient, so the rule matches any patient.
                If Where = " Where " Then
                    Where = String.Empty
                End If

                ' The joined lab copies multiply result rows. DISTINCT on patient_id collapses
                ' them back to one row per patient.
                sql = sql & FromStatement & Where & JoinStatement
                exists = False

                ' The query lists all matching patients, and the loop only looks for this
                ' patient's id among them.
                rdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
                While rdr.Read()
                    If rdr(0) = patientId Then exists = True
                End While
                rdr.Close()

                If exists Then
                    clinicalDecisions.Add(currentDecisionID)
                    ' GetKey supplies the new status_id. The row starts with viewed and dismissed
                    ' set to 'N', so the next run reports this rule without evaluating it again.
                    sql = "insert into clinical_decisions_status (status_id, decision_id, patient_id, viewed, dismissed ) VALUES (" & GetKey("clinical_decisions_status", "status_id").ToString() & "," & currentDecisionID & "," & patientId.ToString & ",'N','N')"
                    dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
                End If

                i = i + 1
            End If
        End While
        ' RunClinicalDecisions2 receives the same ArrayList instance that is returned next, so any
        ' change it makes to the list shows in the result.
        RunClinicalDecisions2(patientId, clinicalDecisions)
        Return clinicalDecisions
    End Function

#End Region

End Class
