' Links visits to scheduled appointments and computes patient account balances from payment and
' payment-detail rows, using direct SQL on the shared gDBConnection1 connection.
' LinkVisitWithAppointment reads a visit and keeps or replaces its appointment link by matching
' the visit's calendar day and case. When gAutoCreateAppointments is set, it can call
' SchedulerAppointmentCheckIn to create an appointment, and it writes every link on both the
' visits and appointments rows. The CalculateCurrentBalance overloads all lead into the
' six-argument version, which walks payment lines in payment-date order and returns a
' running-balance result plus insurance and patient splits. CalculatePatientBalance is a separate,
' simpler patient-only computation whose result has the opposite sign.
Imports System.ComponentModel

Imports melralin.solutions.swdbhelper

Imports System.Security.Cryptography
Imports Microsoft.Win32

Partial Public Class swglobals

    ''' <summary>
    ''' Resolves which appointment a visit belongs to. A visit already linked to an appointment on
    ''' its own calendar day keeps that link and only has the case synced. Otherwise a same-day
    ''' appointment is searched for, first for the visit's case and then for any case, and one may
    ''' be auto-created. When an appointment id is finally chosen, both visits.appointment_id and
    ''' appointments.visit_id are updated so the link is two-way.
    ''' </summary>
    Public Shared Sub LinkVisitWithAppointment(VisitId As Integer, PatientName As String)
        Dim vPatientId As Integer
        Dim apptCaseId As Integer, vCaseId As Integer
        Dim apptDate As Date
        Dim apptId As Integer, visitDate As Date
        Dim prevApptFound As Boolean, otherAppts As ArrayList = New ArrayList, otherApptcases As ArrayList = New ArrayList
        ' autoCreated starts True and is cleared only when the auto-create branch below runs.
        ' While it is True the linked-appointment branch returns early; once it is False, control
        ' falls through to the general same-day search.
        Dim autoCreated As Boolean = True, newAppointmentId As Integer, checkInResult As String
        Dim sql As String = "select patient_id, case_id, visit_date, appointment_id from visits where visit_id = " & VisitId.ToString
        Dim dr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        ' If no visit row is found, the variables keep their defaults (0 ids and Date.MinValue),
        ' so apptId is 0 and the linked-appointment branch is skipped.
        If dr.Read Then
            vPatientId = intNullToEmpty(dr("patient_id"))
            vCaseId = intNullToEmpty(dr("case_id"))
            apptId = intNullToEmpty(dr("appointment_id"))
            visitDate = dtNullToEmpty(dr("visit_date"))
        End If
        dr.Close()

        If apptId > 0 Then
            sql = "select case_id, start_dt from appointments where appointment_id = " & apptId.ToString
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
            If dr.Read Then
                apptCaseId = intNullToEmpty(dr("case_id"))
                apptDate = dtNullToEmpty(dr("start_dt"))
            End If
            ' Next, format "u" begins with yyyy-MM-dd, so the first 10 characters compare only the
            ' calendar day and ignore the time. The same trick builds the half-open range from the
            ' visit day up to the next day for the start_dt searches below.
            dr.Close()
            'If appointment date matches visit date then return 
            If apptDate.ToString("u").Substring(0, 10) <> visitDate.ToString("u").Substring(0, 10) Then
                'check if there is an appointment with the same date as visit date
                sql = "select appointment_id, case_id from appointments where patient_id = " & vPatientId.ToString & " and " &
                "case_id = " & vCaseId.ToString & " and start_dt >= '" & visitDate.ToString("u").Substring(0, 10) & "' and start_dt < '" & visitDate.AddDays(1).ToString("u").Substring(0, 10) & "'"
                ' Only the first matching row is read, and this search is limited to the visit's
                ' own case, unlike the any-case search further down.
                dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
                If dr.Read Then
                    newAppointmentId = intNullToEmpty(dr("appointment_id"))
                    prevApptFound = True
                End If
                dr.Close()
                ' A same-day appointment for this case exists, so the visit is relinked to it in
                ' both tables.
                If prevApptFound Then
                    'there is another appointment on the same date 
                    sql = "update visits set appointment_id = " & newAppointmentId.ToString & " where visit_id = " & VisitId.ToString
                    dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
                    sql = "update appointments set visit_id = " & VisitId.ToString & " where appointment_id = " & newAppointmentId.ToString
                    dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
                Else
                    'if autocreate current appointment is true, then create appointment
                    If gAutoCreateAppointments = True Then
                        ' Clearing the flag skips both the case sync and the early return below,
                        ' sending control into the general search. That search can still replace
                        ' the id returned by the check-in if it finds a same-day appointment for
                        ' the visit's case.
                        autoCreated = False
                        checkInResult = SchedulerAppointmentCheckIn(vPatientId, PatientName, vCaseId, visitDate, VisitId)
                        ' An empty result leaves newAppointmentId at 0; a non-empty result must be
                        ' an integer string or CInt throws.
                        If checkInResult <> "" Then
                            newAppointmentId = CInt(checkInResult)
                        End If
                    End If
                End If
            End If

            ' Keeps the originally linked appointment's case equal to the visit's case. This runs
            ' whenever the auto-create branch did not, including after relinking to another
            ' appointment, and it updates apptId, not newAppointmentId.
            If vCaseId <> apptCaseId And autoCreated Then
                sql = "update appointments set case_id = " & vCaseId.ToString & " where appointment_id = " & apptId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
            End If

            If autoCreated Then
                Return
            End If
        End If

        'Check if there is an appointment on same date
        sql = "select appointment_id, case_id from appointments where patient_id = " & vPatientId.ToString & " " &
                "and start_dt >= '" & visitDate.ToString("u").Substring(0, 10) & "' and start_dt < '" & visitDate.AddDays(1).ToString("u").Substring(0, 10) & "'"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        ' Reads every appointment the patient has on the visit day, in any case. When several
        ' share the visit's case the last row read wins, and any row at all sets prevApptFound.
        ' Example: rows (id 7, case 2) and (id 9, case 3) with vCaseId 3 give newAppointmentId 9.
        Do While dr.Read
            otherAppts.Add(intNullToEmpty(dr("appointment_id")))
            otherApptcases.Add(intNullToEmpty(dr("case_id")))
            If vCaseId = intNullToEmpty(dr("case_id")) Then
                newAppointmentId = intNullToEmpty(dr("appointment_id"))
            End If
            prevApptFound = True
        Loop
        dr.Close()

        'If appointment was not found and auto-create appt is true then create an appointment
        If newAppointmentId = 0 Then
            ' Same-day appointments exist but none for this case, so nothing is linked and no
            ' appointment is created.
            If prevApptFound Then
                'Do not auto-create current time visit
            ElseIf gAutoCreateAppointments = True Then
                checkInResult = SchedulerAppointmentCheckIn(vPatientId, PatientName, vCaseId, visitDate, VisitId)
                If checkInResult <> "" Then
                    newAppointmentId = CInt(checkInResult)
                End If
            End If
        End If

        ' A value still at 0 means no match and no creation (auto-create is off or the check-in
        ' returned empty), so neither table is touched.
        If newAppointmentId = 0 Then
            Return
        End If

        ' Links in both directions, the same way as the relink branch above.
        sql = "update visits set appointment_id = " & newAppointmentId.ToString & " where visit_id = " & VisitId.ToString
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
        sql = "update appointments set visit_id = " & VisitId.ToString & " where appointment_id = " & newAppointmentId.ToString
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)

    End Sub

    ''' <summary>
    ''' Deletes the appointment only while it is still linked to the given visit, so an appointment
    ''' linked to another visit survives. If the appointment row is not found, visId stays 0 and the
    ''' delete runs only when VisitId is also 0; it then matches no row, because that id does not
    ''' exist.
    ''' </summary>
    Public Shared Sub CheckIfShouldDeleteAppointment(AppointmentId As Integer, VisitId As Integer)
        Dim visId As Integer
        Dim sql As String = "select visit_id from appointments where appointment_id = " & AppointmentId.ToString
        Dim dr As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
        If dr.Read Then
            visId = intNullToEmpty(dr("visit_id"))
        End If
        dr.Close()

        If visId = VisitId Then
            sql = "delete from appointments where appointment_id = " & AppointmentId.ToString
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
        End If

    End Sub

    ''' <summary>
    ''' Switches the WinForms cursor between the wait cursor and the default; any earlier custom
    ''' cursor is not restored.
    ''' </summary>
    Public Shared Sub HourGlass(ByVal Show As Boolean)
        If Show = True Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Convenience overloads: each supplies throw-away locals for the outputs it does not expose
    ''' and delegates to the six-argument version.
    ''' </summary>
    Public Shared Sub CalculateCurrentBalance(ByVal PatientId As Integer, ByRef CurrBal As Decimal)
        Dim DateWentPassDue As String = ""
        CalculateCurrentBalance(PatientId, CurrBal, DateWentPassDue)
    End Sub

    Public Shared Sub CalculateCurrentBalance(ByVal PatientId As Integer, ByRef CurrBal As Decimal, ByRef DateWentPassDue As String)
        Dim InsBal As Decimal = 0, PatBal As Decimal = 0
        CalculateCurrentBalance(PatientId, CurrBal, DateWentPassDue, InsBal, PatBal, 0)
    End Sub

    ''' <summary>
    ''' CaseId is passed through; a value of 0 or below disables the case filter, so every case of
    ''' the patient is included.
    ''' </summary>
    Public Shared Sub CalculateCurrentBalance(ByVal PatientId As Integer, ByRef CurrBal As Decimal, ByRef DateWentPassDue As String, CaseId As Integer)
        Dim InsBal As Decimal = 0, PatBal As Decimal = 0
        CalculateCurrentBalance(PatientId, CurrBal, DateWentPassDue, InsBal, PatBal, CaseId)
    End Sub

    Public Shared Sub CalculateCurrentBalance(ByVal PatientId As Integer, ByRef CurrBal As Decimal, ByRef DateWentPassDue As String, ByRef InsBal As Decimal, ByRef PatBal As Decimal)
        CalculateCurrentBalance(PatientId, CurrBal, DateWentPassDue, InsBal, PatBal, 0)
    End Sub

    ''' <summary>
    ''' Walks every payment-detail line of the patient (optionally for one case) in payment-date
    ''' order and accumulates owed and paid amounts. Lines with calc_level 0, or any line when
    ''' insurance billing is off, use the legacy formula from units, unit amount and tax; other
    ''' lines use the stored pat_balance and ins_balance. CurrBal is AmtPaid minus AmtOwed, so a
    ''' negative value means money owed.
    ''' </summary>
    Public Shared Sub CalculateCurrentBalance(ByVal PatientId As Integer, ByRef CurrBal As Decimal, ByRef DateWentPassDue As String, ByRef InsBal As Decimal, ByRef PatBal As Decimal, CaseId As Integer)
        Dim sql As String = ""
        Dim dr As SqlClient.SqlDataReader
        sql = "select a.payment_dt, cpt_code, alternate_code, c.description, b.amt, b.units, a.payment_id, a.case_id, fee_profile_id, a.tax_rate, c.taxable, b.cpt_code_id, a.reversed, b.original, " &
                "b.description payment_description, b.returned, a.payment_dt, b.unused_payment_amt, a.calc_level, b.pat_balance, b.ins_balance, " &
                "b.ins_payments, b.adjust_writeoff, b.writeoff, a.claim_generated, b.pat_payments, b.pat_due_amt, b.ins_due_amt, a.membership_payment, a.patient_membership_bill_id "
        sql &= " from patient_payment a "
        sql &= " inner join patient_payment_detail b on a.payment_id = b.payment_id "
        sql &= " left join cpt_codes c on b.cpt_code_id = c.cpt_code_id "
        sql &= " where a.patient_id = " & PatientId.ToString & " "
        If CaseId > 0 Then
            sql &= " and a.case_id = " & CaseId.ToString & " "
        End If

        ' The ordering matters for the past-due date, which comes from the first row of the latest
        ' run of non-zero running balance.
        sql += " order by a.payment_dt "
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

        Dim UnitAmount As Decimal, InsPayNumber As Decimal, AdjwoNumber As Decimal, InsPayWo As Decimal
        Dim TaxRate As Decimal, TaxCharged As Decimal, Units As Integer
        Dim AmtOwed As Decimal = 0, AmtPaid As Decimal = 0, InsAmtOwed As Decimal = 0, PatAmtOwed As Decimal = 0
        Dim tmpDate As Date
        Dim TotalCharged As Decimal = 0, TotalPaid As Decimal = 0
        Dim PassDueDate As String = ""
        ' The Finally closes the reader even if a conversion inside the loop throws.
        Try
            While dr.Read()
                Dim vCalcLevel As Integer = smallintNullToEmpty(dr("calc_level"))

                If vCalcLevel = 0 Or Not gInsuranceBillingEnabled Then
                    TaxRate = decNullToZero(dr("tax_rate")) * 0.01
                    ' A line with no CPT or alternate code and a cpt_code_id other than -1 is
                    ' treated as a payment; every other line is a charge.
                    If sNullToEmpty(dr("cpt_code")) = "" And sNullToEmpty(dr("alternate_code")) = "" And intNullToEmpty(dr("cpt_code_id")) <> -1 Then
                        ' Reversed payments and Prepaid Credit lines do not count as paid.
                        If sNullToEmpty(dr("reversed")) = "" And sNullToEmpty(dr("payment_description")) <> "Prepaid Credit" Then
                            ' A null amt reads as 0.
                            AmtPaid = AmtPaid + decNullToZero(dr("amt"))
                            TotalPaid = TotalPaid + decNullToZero(dr("amt"))
                        End If
                    Else
                        Units = intNullToEmpty(dr("units"))
                        UnitAmount = decNullToZero(dr("amt"))
                        InsPayNumber = decNullToZero(dr("ins_payments"))
                        AdjwoNumber = decNullToZero(dr("adjust_writeoff"))
                        InsPayWo = decNullToZero(dr("writeoff"))
                        If sNullToEmpty(dr("taxable")) = "Y" Then
                            ' tax_rate is a percent. With 2 units at 50.00 and a tax_rate of 8.25,
                            ' TaxRate is 0.0825 and TaxCharged is round(100 x 0.0825, 2) = 8.25.
                            TaxCharged = Math.Round(Units * UnitAmount * TaxRate, 2)
                        Else
                            TaxCharged = 0
                        End If

                        'If transaction is original and not returned or voided, then add to balance
                        If sNullToEmpty(dr("reversed")) = "" And (sNullToEmpty(dr("original")) = "Y" Or sNullToEmpty(dr("original")) = "") Then
                            If sNullToEmpty(dr("returned")) <> "Y" Then
                                ' The net charge is gross plus tax, minus insurance payments,
                                ' adjustment write-off and write-off. Continuing the example with
                                ' 40.00 of insurance payments adds 68.25 to AmtOwed. TotalCharged
                                ' gets the same amount so the rounding check below can compare it
                                ' with TotalPaid.
                                AmtOwed = AmtOwed + (Units * UnitAmount) + TaxCharged
                                AmtOwed = AmtOwed - InsPayNumber - AdjwoNumber - InsPayWo
                                TotalCharged = TotalCharged + (Units * UnitAmount) + TaxCharged
                                TotalCharged = TotalCharged - InsPayNumber - AdjwoNumber - InsPayWo
                            End If
                        End If
                    End If
                Else
                    'If is original and not returned or voided then add to balance
                    If sNullToEmpty(dr("reversed")) = "" And (sNullToEmpty(dr("original")) = "Y" Or sNullToEmpty(dr("original")) = "") Then
                        If sNullToEmpty(dr("returned")) <> "Y" Then
                            ' Uses the stored per-line splits. Example: pat_balance 20,
                            ' ins_balance 30 and unused 5 give PatAmtOwed +15, InsAmtOwed +30,
                            ' AmtOwed +50 and AmtPaid +5, a net change of -45 in the running
                            ' balance.
                            PatAmtOwed = PatAmtOwed + decNullToZero(dr("pat_balance"))
                            PatAmtOwed = PatAmtOwed - decNullToZero(dr("unused_payment_amt"))
                            InsAmtOwed = InsAmtOwed + decNullToZero(dr("ins_balance"))
                            AmtOwed = AmtOwed + decNullToZero(dr("pat_balance"))
                            AmtOwed = AmtOwed + decNullToZero(dr("ins_balance"))
                            AmtPaid = AmtPaid + decNullToZero(dr("unused_payment_amt"))

                            ' A charge line whose split columns are all zero and which has a
                            ' positive cpt_code_id is charged in full to the patient at its amt
                            ' value, without units or tax.
                            If decNullToZero(dr("pat_balance")) = 0 And decNullToZero(dr("ins_balance")) = 0 And
                                    decNullToZero(dr("pat_payments")) = 0 And decNullToZero(dr("ins_payments")) = 0 And
                                    decNullToZero(dr("adjust_writeoff")) = 0 And decNullToZero(dr("pat_due_amt")) = 0 And
                                    decNullToZero(dr("ins_due_amt")) = 0 And decNullToZero(dr("unused_payment_amt")) = 0 And
                                    decNullToZero(dr("writeoff")) = 0 And Not sNullToEmpty(dr("payment_description")) = "Prepaid Credit" And
                                    intNullToEmpty(dr("cpt_code_id")) > 0 Then
                                PatAmtOwed = PatAmtOwed + decNullToZero(dr("amt"))
                                AmtOwed = AmtOwed + decNullToZero(dr("amt"))
                            End If
                        End If
                    End If

                    'calculate total of patient payments and tax including previous amount paid
                    TaxRate = decNullToZero(dr("tax_rate")) * 0.01
                    ' This block only feeds TotalPaid and TotalCharged for the rounding check; it
                    ' repeats the legacy formula but leaves AmtOwed and AmtPaid unchanged.
                    If sNullToEmpty(dr("cpt_code")) = "" And sNullToEmpty(dr("alternate_code")) = "" And intNullToEmpty(dr("cpt_code_id")) <> -1 Then
                        If sNullToEmpty(dr("reversed")) = "" And sNullToEmpty(dr("payment_description")) <> "Prepaid Credit" Then
                            TotalPaid = TotalPaid + decNullToZero(dr("amt"))
                        End If
                    Else
                        Units = intNullToEmpty(dr("units"))
                        UnitAmount = decNullToZero(dr("amt"))
                        InsPayNumber = decNullToZero(dr("ins_payments"))
                        AdjwoNumber = decNullToZero(dr("adjust_writeoff"))
                        InsPayWo = decNullToZero(dr("writeoff"))
                        If sNullToEmpty(dr("taxable")) = "Y" Then
                            TaxCharged = Math.Round(Units * UnitAmount * TaxRate, 2)
                        Else
                            TaxCharged = 0
                        End If
                        If sNullToEmpty(dr("reversed")) = "" And (sNullToEmpty(dr("original")) = "Y" Or sNullToEmpty(dr("original")) = "") Then
                            If sNullToEmpty(dr("returned")) <> "Y" Then
                                TotalCharged = TotalCharged + (Units * UnitAmount) + TaxCharged
                                TotalCharged = TotalCharged - InsPayNumber - AdjwoNumber - InsPayWo
                            End If
                        End If
                    End If
                End If

                ' After each row, the payment_dt of the first row with a non-zero running balance
                ' is kept, and a return to exactly zero clears it. The final value is therefore
                ' the date the current unbroken non-zero stretch began.
                If AmtPaid - AmtOwed <> 0 Then
                    If PassDueDate = "" Then
                        tmpDate = dtNullToEmpty(dr("payment_dt"))
                        PassDueDate = tmpDate.ToShortDateString
                    End If
                Else
                    PassDueDate = ""
                End If
            End While
        Finally
            dr.Close()
        End Try

        CurrBal = AmtPaid - AmtOwed
        InsBal = InsAmtOwed
        PatBal = PatAmtOwed

        'Handle balance rounding errors
        If TotalPaid - TotalCharged = 0 Then
            ' When the legacy totals match exactly, every output is forced to zero even if the
            ' stored splits left small residues.
            CurrBal = 0
            InsBal = 0
            PatBal = 0
        End If

        ' A zero balance leaves the caller's DateWentPassDue unchanged rather than blanking it.
        If CurrBal <> 0 Then
            DateWentPassDue = PassDueDate
        End If

    End Sub

    ''' <summary>
    ''' Patient-only balance, reported as a positive amount owed. Only non-reversed payments are
    ''' read, in no particular order, and the insurance billing setting is not consulted. Lines with
    ''' calc_level 0 feed legacy charge and payment totals; other lines add pat_balance less
    ''' unused_payment_amt.
    ''' </summary>
    Public Shared Sub CalculatePatientBalance(ByVal PatientId As Integer, ByRef CurrBal As Decimal)
        Dim sql As String = ""
        Dim dr As SqlClient.SqlDataReader
        sql = "select a.payment_dt, cpt_code, alternate_code, c.description, b.amt, b.units, a.payment_id, a.case_id, fee_profile_id, a.tax_rate, c.taxable, b.cpt_code_id, a.reversed, b.original, " &
                "b.description payment_description, b.returned, b.unused_payment_amt, a.calc_level,b.pat_balance, b.ins_payments, b.adjust_writeoff, b.writeoff "
        sql &= " from patient_payment a "
        sql &= " inner join patient_payment_detail b on a.payment_id = b.payment_id "
        sql &= " left join cpt_codes c on b.cpt_code_id = c.cpt_code_id "
        sql &= " where a.patient_id = " & PatientId.ToString & " and a.reversed is null "
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)

        Dim UnitAmount As Decimal, TaxRate As Decimal, TaxCharged As Decimal, Units As Integer
        Dim AmtOwed As Decimal = 0, TotalCharged As Decimal = 0, TotalPaid As Decimal = 0

        Try
            While dr.Read()
                Dim vCalcLevel As Integer = smallintNullToEmpty(dr("calc_level"))

                If vCalcLevel = 0 Then
                    TaxRate = decNullToZero(dr("tax_rate")) * 0.01
                    If sNullToEmpty(dr("cpt_code")) = "" And sNullToEmpty(dr("alternate_code")) = "" And intNullToEmpty(dr("cpt_code_id")) <> -1 Then
                        If sNullToEmpty(dr("reversed")) = "" And sNullToEmpty(dr("payment_description")) <> "Prepaid Credit" Then
                            TotalPaid = TotalPaid + decNullToZero(dr("amt"))
                        End If
                    Else
                        Units = intNullToEmpty(dr("units"))
                        UnitAmount = decNullToZero(dr("amt"))
                        If sNullToEmpty(dr("taxable")) = "Y" Then
                            TaxCharged = Math.Round(Units * UnitAmount * TaxRate, 2)
                        Else
                            TaxCharged = 0
                        End If

                        'If transaction is original and not returned or voided, then add to balance
                        If sNullToEmpty(dr("reversed")) = "" And (sNullToEmpty(dr("original")) = "Y" Or sNullToEmpty(dr("original")) = "") Then
                            If sNullToEmpty(dr("returned")) <> "Y" Then
                                ' Unlike CalculateCurrentBalance, charges here are gross plus tax
                                ' only; ins_payments and write-offs are selected but not
                                ' subtracted.
                                TotalCharged = TotalCharged + (Units * UnitAmount) + TaxCharged
                            End If
                        End If
                    End If
                Else
                    'If is original and not returned or voided then add to balance
                    If sNullToEmpty(dr("reversed")) = "" And (sNullToEmpty(dr("original")) = "Y" Or sNullToEmpty(dr("original")) = "") Then
                        If sNullToEmpty(dr("returned")) <> "Y" Then
                            AmtOwed = AmtOwed + decNullToZero(dr("pat_balance"))
                            AmtOwed = AmtOwed - decNullToZero(dr("unused_payment_amt"))
                        End If
                    End If
                End If
            End While
        Finally
            dr.Close()
        End Try

        ' Stored patient balances take priority when non-zero, reduced by any legacy overpayment:
        ' AmtOwed 60 with TotalPaid 100 and TotalCharged 80 gives 60 - 100 + 80 = 40. When AmtOwed
        ' is 0, the result is legacy charges minus payments.
        If AmtOwed <> 0 Then
            CurrBal = AmtOwed
            If TotalPaid > TotalCharged Then
                CurrBal = CurrBal - TotalPaid + TotalCharged
            End If
        Else
            CurrBal = TotalCharged - TotalPaid
        End If

    End Sub

End Class
