' Shared billing helpers on swglobals look up a provider signature, count weekdays, total
' insurance-side distributions, sum deductibles, apply and reverse patient payments, roll detail
' figures up into patient_claims, and find the current pay period.
' ApplyPatientPaymentToPatientResponsibility spreads a payment over open patient_payment_detail
' balances, oldest first, and logs each slice in insurance_payment_distribution with
' orig_payment_id and orig_detail_id. It then calls UpdateClaimBalances for each claim it touched,
' and ReversePatientPayment undoes slices by matching those same columns. Reads mostly use
' gDBConnection1, and writes issued while one of its readers is still open go through
' gDBConnection2, because a SqlClient connection serves one open reader at a time.
Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper

Partial Public Class swglobals

    'Select a signature image for a provider, and return the image and the first and last name
    'of the provider obtained from the provider table.
    Public Shared Sub GetProviderSignature(ByVal ProviderId As Integer, ByRef SignatureImage As Image,
                                    ByRef FirstName As String, ByRef LastName As String)
        ' Set to Nothing first so the Catch block can tell whether a reader was ever opened before
        ' closing it.
        Dim objRdr As SqlDataReader = Nothing
        Dim objEx As Exception
        Dim sSQL As String
        Dim sFileName As String
        Dim picker As SelectSomething
        ' A ProviderId of 0 opens a picker dialog, and the chosen id is read from gTempInteger1
        ' after the dialog closes.
        If ProviderId = 0 Then
            picker = New SelectSomething(5)
            picker.ShowDialog()
            ProviderId = gTempInteger1
        End If
        ' If no id was picked, the sub returns and leaves the three ByRef outputs as the caller
        ' passed them.
        If ProviderId = 0 Then Exit Sub
        Try
            ' Column order matters, because the image bytes are read below by position 1, which is
            ' signature_image.
            sSQL = "select provider_id, signature_image, signature_file, signature_text, first_name, last_name from providers where provider_id = " & ProviderId.ToString
            objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If objRdr.Read Then

                sFileName = sNullToEmpty(objRdr("signature_file"))
                ' A stored file path takes priority over the stored bytes: if a path is set but
                ' the file is absent, nothing is returned even when signature_image holds data.
                If sFileName <> "" Then
                    If System.IO.File.Exists(sFileName) Then
                        Try
                            ' Image.FromFile keeps the file locked for as long as the returned
                            ' image is alive.
                            SignatureImage = Image.FromFile(sFileName)
                            ' Names are filled only after the image loads, so a failed load leaves
                            ' FirstName and LastName unchanged.
                            FirstName = sNullToEmpty(objRdr("first_name"))
                            LastName = sNullToEmpty(objRdr("last_name"))
                            Exit Try
                        Catch objEx
                            MessageBox.Show("Error opening signature file")
                            MessageBox.Show(objEx.ToString)
                            Exit Try
                        End Try
                    End If
                Else
                    If Not objRdr.IsDBNull(1) Then
                        Dim bArray() As Byte
                        bArray = objRdr.Item(1)
                        Dim s As New System.IO.MemoryStream(bArray)
                        ' A copy, since an image read from a stream needs that stream open.
                        SignatureImage = New Bitmap(Image.FromStream(s))
                        s.Close()

                        FirstName = sNullToEmpty(objRdr("first_name"))
                        LastName = sNullToEmpty(objRdr("last_name"))
                    End If
                End If

            End If
            ' Closes the reader on the normal path, and the Catch block covers the failure path.
            objRdr.Close()
        Catch objEx
            If objRdr IsNot Nothing AndAlso Not objRdr.IsClosed Then objRdr.Close()
            MessageBox.Show("Error getting provider signature")
            MessageBox.Show(objEx.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Counts Monday to Friday days from StartDate up to but not including EndDate, and returns 0
    ''' when StartDate is not before EndDate.
    ''' </summary>
    Public Shared Function WorkingDays(ByVal StartDate As Date, ByVal EndDate As Date) As Integer
        Dim nDays As Integer = 0
        Do While StartDate < EndDate
            ' Weekday gives 1 for Sunday through 7 for Saturday, so after subtracting 1, cases 0
            ' and 6 are the weekend. Example: Friday to the next Monday counts only the Friday,
            ' giving 1.
            Select Case Weekday(StartDate) - 1
                Case 0, 6
                    'do nothing on weekends
                Case 1, 2, 3, 4, 5
                    nDays += 1
            End Select
            StartDate = StartDate.AddDays(1)
        Loop
        WorkingDays = nDays
    End Function

    ''' <summary>
    ''' Adds to the caller's RunningTotal, not replacing it, the amounts of insurance-side
    ''' distribution rows on this patient's claims whose payments have calc_level 0.
    ''' </summary>
    Public Shared Sub AdjustBalanceWithInsurance(ByVal PatientId As Integer, ByRef RunningTotal As Decimal)
        Dim objRdr As SqlDataReader
        Dim sSQL As String
        Dim sCode As String
        Dim sTo As String = ""
        Dim sCPT As String = ""
        Dim nAmount As Decimal

        sSQL = "select distrib_dt, transfer_to, trans_code, trans_amt, description, cpt_code "
        sSQL = sSQL & " from patient_claims a, insurance_payment_distribution b, patient_claims_payments c, patient_payment d "
        ' The four tables are chained: patient claims, their distribution rows, the claim-payment
        ' links, and the payment header that carries calc_level.
        sSQL = sSQL & " where a.claim_id = b.claim_id and b.payment_id = c.payment_id and a.patient_id = " & PatientId.ToString
        sSQL = sSQL & " and a.claim_id = c.claim_id and c.payment_id = d.payment_id and d.calc_level = 0 "
        objRdr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

        Do While objRdr.Read
            sCode = sNullToEmpty(objRdr.Item("trans_code"))
            sTo = sNullToEmpty(objRdr.Item("transfer_to"))
            nAmount = decNullToZero(objRdr.Item("trans_amt"))

            ' A row counts only if its code is none of the seven patient-side codes and
            ' transfer_to is empty or Writeoff. Example: a PatientCoIns row is skipped whatever
            ' its amount, while another code with transfer_to Writeoff and trans_amt 25 adds 25.
            If sCode <> "PatientResp" And sCode <> "PatientDeductible" And sCode <> "PatientCoIns" And sCode <> "PatCoPayment" And sCode <> "PatientPayment" _
                And sCode <> "IncreasePatBalance" And sCode <> "DecreasePatBalance" And (sTo = "" Or sTo = "Writeoff") Then
                RunningTotal += nAmount
            End If
        Loop
        objRdr.Close()
    End Sub

    ''' <summary>
    ''' Returns the patient deductible from unreversed payments plus external deductibles within the
    ''' date range. CaseId 0 means all cases, and ToDt left as Nothing means no upper bound.
    ''' </summary>
    Public Shared Function CalculateDeductible(ByVal PatientId As Integer,
                        ByVal CaseId As Integer, ByVal FromDt As Date, ByVal ToDt As Date, ByVal PaymentIdToSkip As Integer) As Decimal

        Dim objRdr As SqlDataReader
        Dim sSQL As String
        Dim nAmount As Decimal

        ' An unset FromDt, which is Date's default value, returns 0 without querying.
        If FromDt = Nothing Then
            CalculateDeductible = 0
            Exit Function
        End If

        sSQL = " select sum(deductible_amt) "
        sSQL = sSQL & " from patient_deductibles a, patient_payment b "
        sSQL = sSQL & " where a.patient_id = b.patient_id and a.payment_id = b.payment_id and b.reversed is null and a.patient_id = " & PatientId.ToString
        ' CaseId 0 sums every case, here and in the external deductible query below.
        If CaseId > 0 Then sSQL = sSQL & " and a.case_id = " & CaseId.ToString
        ' Format "u" begins with yyyy-MM-dd, so the first 10 characters give the date alone as a
        ' SQL literal.
        sSQL = sSQL & " and a.transaction_date >= '" & FromDt.ToString("u").Substring(0, 10) & "' "
        If ToDt <> Nothing Then sSQL = sSQL & " and a.transaction_date <= '" & ToDt.ToString("u").Substring(0, 10) & "' "
        ' PaymentIdToSkip removes one payment's deductible rows from this first sum only, because
        ' the external query has no payment filter.
        If PaymentIdToSkip > 0 Then sSQL = sSQL & " and a.payment_id != " & PaymentIdToSkip.ToString
        objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While objRdr.Read
            ' The sum query yields a single row, and a NULL sum from no matching rows becomes 0.
            nAmount = decNullToZero(objRdr.Item(0))
        Loop
        objRdr.Close()

        sSQL = "select sum(amt) from patient_external_deductibles "
        sSQL = sSQL & " where patient_id = " & PatientId.ToString
        If CaseId > 0 Then sSQL = sSQL & " and case_id = " & CaseId.ToString
        sSQL = sSQL & " and effective_dt >= '" & FromDt.ToString("u").Substring(0, 10) & "' "
        If ToDt <> Nothing Then sSQL = sSQL & " and effective_dt <= '" & ToDt.ToString("u").Substring(0, 10) & "' "
        objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While objRdr.Read
            ' Adds the external sum to the first. Example: 150 from payments plus 50 external
            ' returns 200.
            nAmount = nAmount + decNullToZero(objRdr.Item(0))
        Loop
        objRdr.Close()

        CalculateDeductible = nAmount
    End Function

    ' ===============================================
    ' Reverse the insurance ins/pat distributions identified in patient_payment
    ' ===============================================
    Public Shared Sub ReversePatientPayment(ByVal PatientIdToReverse As Integer, ByVal PaymentIdToReverse As Integer)
        ' Works in two phases, each reading rows and then deleting them. Phase one undoes slices
        ' this payment gave to other details, and phase two returns slices other payments gave to
        ' this payment's details.
        Dim objRdr As SqlDataReader
        Dim sSQL As String
        Dim sCode As String
        Dim nInsId As Integer  'insurance payment id (distribution record to reverse)
        Dim nDetailId As Integer
        Dim nOrigDetailId As Integer
        Dim nOrigPmtId As Integer
        Dim nPmtId As Integer
        Dim nAmount As Decimal

        sSQL = "select insurance_payment_distrib_id, payment_id, detail_id, trans_code, trans_amt "
        sSQL = sSQL & " from insurance_payment_distribution "
        sSQL = sSQL & " where orig_payment_id = " & PaymentIdToReverse.ToString
        objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        ' Rows with orig_payment_id equal to the reversed payment are slices it paid out.
        Do While objRdr.Read
            nInsId = intNullToEmpty(objRdr.Item("insurance_payment_distrib_id"))
            nPmtId = intNullToEmpty(objRdr("payment_id"))
            nDetailId = intNullToEmpty(objRdr("detail_id"))
            sCode = sNullToEmpty(objRdr("trans_code"))
            nAmount = decNullToZero(objRdr("trans_amt"))

            If sCode = "PatientPayment" Then
                ' Each PatientPayment slice is handed back to the detail it paid. Example: a 30
                ' slice raises pat_balance by 30 and lowers pat_payments by 30.
                sSQL = "update patient_payment_detail set pat_balance = pat_balance + " & nAmount.ToString & " ,pat_payments = pat_payments - " & nAmount.ToString
                sSQL = sSQL & " where payment_id = " & nPmtId.ToString & " and detail_id = " & nDetailId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
            End If
        Loop
        objRdr.Close()

        ' The delete comes after the reader loop because the loop needs these rows. It also runs
        ' before the second select, so a row whose payment_id and orig_payment_id are both this
        ' payment is handled only once, in phase one.
        sSQL = "delete from insurance_payment_distribution where orig_payment_id = " & PaymentIdToReverse.ToString
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)

        sSQL = "select insurance_payment_distrib_id, payment_id, detail_id, trans_code, trans_amt, orig_payment_id, orig_detail_id "
        sSQL = sSQL & " from insurance_payment_distribution "
        ' Rows with payment_id equal to the reversed payment record money that other payments
        ' applied to its details.
        sSQL = sSQL & " where payment_id = " & PaymentIdToReverse.ToString
        objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While objRdr.Read
            nInsId = intNullToEmpty(objRdr("insurance_payment_distrib_id"))
            nPmtId = intNullToEmpty(objRdr("payment_id"))
            nDetailId = intNullToEmpty(objRdr("detail_id"))
            nOrigPmtId = intNullToEmpty(objRdr("orig_payment_id"))
            nOrigDetailId = intNullToEmpty(objRdr("orig_detail_id"))
            sCode = sNullToEmpty(objRdr("trans_code"))
            nAmount = decNullToZero(objRdr("trans_amt"))

            If sCode = "PatientPayment" Then
                ' The amount goes back to the originating payment's detail as unused credit, and
                ' isnull treats an empty unused_payment_amt as 0.
                sSQL = "update patient_payment_detail set unused_payment_amt = isnull(unused_payment_amt,0) + " & nAmount.ToString
                sSQL = sSQL & " where payment_id = " & nOrigPmtId.ToString & " and detail_id = " & nOrigDetailId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
            End If
        Loop
        objRdr.Close()

        sSQL = "delete from insurance_payment_distribution where payment_id = " & PaymentIdToReverse.ToString
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
    End Sub

    ''' <summary>
    ''' Returns the start date of the pay period that contains today, stepping from the configured
    ''' cycle start in blocks of days_in_period.
    ''' </summary>
    Public Shared Function CalculateCurrentPayPeriod() As Date
        Dim dCycleStart As Date      'pay period start date
        Dim dToday As Date = Today.Date
        Dim dPayPeriod As Date
        Dim nDaysInPeriod As Integer = 0
        Dim objRdr As SqlDataReader
        Dim sSQL As String


        sSQL = "SELECT pay_period_start_dt, days_in_period FROM system_settings "
        objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        ' If system_settings has several rows, the last one read wins. A days_in_period of 0 or
        ' NULL keeps the earlier value.
        Do While objRdr.Read
            dCycleStart = dtNullToEmpty(objRdr("pay_period_start_dt"))
            dPayPeriod = dCycleStart
            If intNullToEmpty(objRdr.Item("days_in_period")) <> 0 Then
                nDaysInPeriod = intNullToEmpty(objRdr.Item("days_in_period"))
            End If
        Loop
        objRdr.Close()

        If dCycleStart <> Nothing And nDaysInPeriod <> 0 And dCycleStart <= Today Then
            ' Steps past today and then back one period. Example: start D, 14-day periods, today
            ' D+20 gives D, D+14, D+28, then back to D+14. When today is exactly D+14, the result
            ' is also D+14.
            Do While dPayPeriod <= Today
                dPayPeriod = dPayPeriod.AddDays(nDaysInPeriod)
            Loop
            dPayPeriod = dPayPeriod.AddDays(-nDaysInPeriod)
            CalculateCurrentPayPeriod = dPayPeriod

        Else
            ' With no start date or period length, or a start still to come, today is returned.
            CalculateCurrentPayPeriod = Today.Date
        End If
    End Function

    ' ===============================================
    ' Update all of the payment amount fields in patient_claims based on
    ' the detail record data in patient_payment_detail.
    ' ===============================================
    Public Shared Sub UpdateClaimBalances(ByVal ClaimId As Integer)
        Dim sSQL As String

        ' Sends one T-SQL batch that totals the detail rows of every payment linked to the claim
        ' and writes the totals to patient_claims. The decimal(7,2) variables hold values up to
        ' 99,999.99.
        sSQL = "declare @nBalance decimal(7,2),@nPayments decimal(7,2),@nAdjustWriteoff decimal(7,2),@nInsPayments decimal(7,2),@nInsBalance decimal(7,2),@nPatPayments decimal(7,2),@nPatBalance decimal(7,2),@nWriteoff decimal(7,2) "
        sSQL = sSQL & " declare @nDetAdjustWriteoff decimal(7,2),@nDetInsPayments decimal(7,2),@nDetInsBalance decimal(7,2),@nDetPatPayments decimal(7,2),@nDetPatBalance decimal(7,2),@nDetWriteoff decimal(7,2), @sCloseClaimsWhenInsZero varchar(3) "
        ' A missing close_claims_when_ins_zero setting is read as N.
        sSQL = sSQL & " select @sCloseClaimsWhenInsZero = close_claims_when_ins_zero from billing_settings "
        sSQL = sSQL & " if @sCloseClaimsWhenInsZero is null select @sCloseClaimsWhenInsZero = 'N' "
        sSQL = sSQL & " select @nBalance = 0,@nPayments = 0,@nAdjustWriteoff = 0,@nInsPayments = 0,@nInsBalance = 0,@nPatPayments = 0,@nPatBalance = 0,@nWriteoff = 0"
        sSQL = sSQL & " declare main cursor for "
        ' Each fetched row also reloads the claim's total_amt into @nBalance, so the last fetch
        ' leaves it as the claim total. If there are no detail rows, it stays 0 and every sum
        ' stays 0.
        sSQL = sSQL & " select isnull(c.ins_payments,0), isnull(c.ins_balance,0), isnull(c.pat_payments,0), isnull(c.pat_balance,0), isnull(c.adjust_writeoff,0), isnull(c.writeoff,0), isnull(a.total_amt,0) "
        sSQL = sSQL & " from patient_claims a, patient_claims_payments b, patient_payment_detail c"
        sSQL = sSQL & " where a.claim_id = " & ClaimId.ToString & " and a.claim_id = b.claim_id and b.payment_id = c.payment_id "
        sSQL = sSQL & " open main "
        sSQL = sSQL & " fetch next from main into @nDetInsPayments, @nDetInsBalance, @nDetPatPayments, @nDetPatBalance, @nDetAdjustWriteoff, @nDetWriteoff, @nBalance"
        sSQL = sSQL & " while @@FETCH_STATUS = 0 "
        sSQL = sSQL & " begin "
        sSQL = sSQL & "   select @nInsBalance = @nInsBalance + @nDetInsBalance "
        sSQL = sSQL & "   select @nInsPayments = @nInsPayments + @nDetInsPayments "
        sSQL = sSQL & "   select @nPatBalance = @nPatBalance + @nDetPatBalance "
        sSQL = sSQL & "   select @nPatPayments = @nPatPayments + @nDetPatPayments "
        sSQL = sSQL & "   select @nAdjustWriteoff = @nAdjustWriteoff + @nDetAdjustWriteoff "
        sSQL = sSQL & "   select @nWriteoff = @nWriteoff + @nDetWriteoff "
        sSQL = sSQL & "   select @nPayments = @nPayments + @nDetInsPayments + @nDetPatPayments "
        sSQL = sSQL & "   fetch next from main into @nDetInsPayments, @nDetInsBalance, @nDetPatPayments, @nDetPatBalance, @nDetAdjustWriteoff, @nDetWriteoff, @nBalance "
        sSQL = sSQL & " end "
        sSQL = sSQL & " close main deallocate main "
        ' Example: total 200, insurance payments 120, patient payments 30 and adjustment write-off
        ' 50 give a balance of 0.
        sSQL = sSQL & " select @nBalance = @nBalance - @nInsPayments - @nPatPayments - @nAdjustWriteoff - @nWriteoff"
        ' When both the insurance and patient balances are zero, the remaining balance is forced
        ' to 0 whatever the subtraction gave.
        sSQL = sSQL & " if @nInsBalance = 0 and @nPatBalance = 0 select @nBalance = 0"
        ' A claim is settled when its balance and insurance balance are both 0, or when the
        ' setting is Y and the insurance balance is 0. A claim with no detail rows therefore
        ' settles.
        sSQL = sSQL & " if (@nBalance = 0 and @nInsBalance = 0) or (@sCloseClaimsWhenInsZero = 'Y' and @nInsBalance = 0) "
        sSQL = sSQL & " begin "
        sSQL = sSQL & "   update patient_claims set status = 'Settled', paid_dt = dbo.offsetdate(" & gTimeOffset.ToString & "), ins_balance = @nInsBalance, ins_payments = @nInsPayments, pat_balance = @nPatBalance, pat_payments = @nPatPayments, balance = @nBalance, payments = @nPayments, adjust_writeoff = @nAdjustWriteoff, writeoff = @nWriteoff where claim_id = " & ClaimId.ToString
        ' Each settling call adds a new Settled history row, even for a claim that is already
        ' settled.
        sSQL = sSQL & " insert into patient_claims_status(claim_id,status, create_employee_id, create_dt) values (" & ClaimId.ToString & ",'Settled'," & gnEmployeeId.ToString & ",dbo.offsetdate(" & gTimeOffset.ToString & "))"
        sSQL = sSQL & " end else "
        sSQL = sSQL & " begin "
        sSQL = sSQL & "   update patient_claims set ins_balance = @nInsBalance, ins_payments = @nInsPayments, pat_balance = @nPatBalance, pat_payments = @nPatPayments, balance = @nBalance, payments = @nPayments, adjust_writeoff = @nAdjustWriteoff, writeoff = @nWriteoff where claim_id = " & ClaimId.ToString
        sSQL = sSQL & " end  "
        dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
    End Sub

    ''' <summary>
    ''' Spreads PaymentAmt over open patient balances, records each slice, recalculates the affected
    ''' claims, and stores any leftover as unused credit on PaymentId/DetailId.
    ''' </summary>
    Public Shared Sub ApplyPatientPaymentToPatientResponsibility(ByVal PatientId As Integer, ByVal CaseId As Integer,
                            ByVal PaymentId As Integer, ByVal DetailId As Integer, ByVal PaymentDt As Date,
                            ByVal PaymentAmt As Decimal, ByVal PrepaidCredit As Boolean)

        Dim objRdr As SqlDataReader, sSQL As String
        Dim nLoop As Integer, nAmount As Decimal
        Dim alPayments As New ArrayList
        Dim nPayId As Integer, nDetId As Integer, nClaimId As Integer
        Dim dPatBalance As Decimal
        Dim nStillAvailable As Decimal
        Dim sCPTCode As String

        ' Credits and zero amounts skip distribution and go to
        ' ApplyUnusedPatientPaymentToPatientResponsibility. The nDetId passed there still holds
        ' its initial 0.
        If PrepaidCredit Or PaymentAmt = 0 Then
            'this is just a credit issued to the patient.  No Distribution is required.
            ApplyUnusedPatientPaymentToPatientResponsibility(PatientId, CaseId, True, PrepaidCredit, nDetId)
            Exit Sub
        End If

        nStillAvailable = PaymentAmt

        ' The first part of the union covers detail rows with a CPT code, and the second covers
        ' rows with cpt_code_id -1, whose cpt_code comes back NULL.
        sSQL = "select a.payment_id, detail_id, payment_dt, b.pat_balance, c.cpt_code "
        sSQL = sSQL & " from patient_payment a, patient_payment_detail b, cpt_codes c"
        sSQL = sSQL & " where a.patient_id = " & PatientId.ToString & " and a.case_id = " & CaseId.ToString
        sSQL = sSQL & " and a.payment_id = b.payment_id and b.pat_balance > 0 and a.calc_level > 0 and a.reversed is null "
        sSQL = sSQL & " and b.cpt_code_id = c.cpt_code_id "
        If PaymentId > 0 Then
            ' With PaymentId set, Default limits the CPT part to that payment's Other-type codes,
            ' and Current takes all of that payment's rows. Any other posting order leaves every
            ' open balance on the case eligible.
            If gPatientPaymentPostingOrder = "Default" Then
                sSQL = sSQL & " and a.payment_id = " & PaymentId.ToString & " and c.type = 'Other' "
            ElseIf gPatientPaymentPostingOrder = "Current" Then
                sSQL = sSQL & " and a.payment_id = " & PaymentId.ToString
            End If
        End If

        sSQL = sSQL & " union all "
        sSQL = sSQL & "select a.payment_id, detail_id, payment_dt, b.pat_balance, null "
        sSQL = sSQL & " from patient_payment a, patient_payment_detail b"
        sSQL = sSQL & " where a.patient_id = " & PatientId.ToString & " and a.case_id = " & CaseId.ToString
        sSQL = sSQL & " and a.payment_id = b.payment_id and b.pat_balance > 0 and a.calc_level > 0 and a.reversed is null "
        sSQL = sSQL & " and b.cpt_code_id = -1 "
        If PaymentId > 0 Then
            If gPatientPaymentPostingOrder = "Default" Then
                sSQL = sSQL & " and a.payment_id = " & PaymentId.ToString
            ElseIf gPatientPaymentPostingOrder = "Current" Then
                sSQL = sSQL & " and a.payment_id = " & PaymentId.ToString
            End If

        End If

        ' Ordering by payment date and detail id makes the oldest balances absorb the money first.
        sSQL = sSQL & " order by payment_dt,detail_id "

        objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While objRdr.Read
            nPayId = intNullToEmpty(objRdr("payment_id"))
            nDetId = intNullToEmpty(objRdr("detail_id"))
            dPatBalance = decNullToZero(objRdr("pat_balance"))
            sCPTCode = sNullToEmpty(objRdr("cpt_code"))
            ' Every returned payment is collected before the amount check, so claims on rows that
            ' received nothing are still recalculated.
            If Not alPayments.Contains(nPayId) Then
                alPayments.Add(nPayId)
            End If
            If nStillAvailable > 0 Then
                ' Fills each balance in turn. Example: 100 against balances of 60 then 70 gives
                ' 60, then 40, leaving 30 owed on the second and 0 available.
                If dPatBalance < nStillAvailable Then
                    nAmount = dPatBalance
                    nStillAvailable = nStillAvailable - dPatBalance
                    dPatBalance = 0
                Else
                    nAmount = nStillAvailable
                    dPatBalance = dPatBalance - nStillAvailable
                    nStillAvailable = 0
                End If
                sSQL = "update patient_payment_detail "
                sSQL = sSQL & " set pat_balance = " & dPatBalance.ToString & ", pat_payments = pat_payments + " & nAmount.ToString
                sSQL = sSQL & " where payment_id = " & nPayId.ToString & " and detail_id = " & nDetId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

                sSQL = "declare @nInsurancePaymentDistribId int"
                ' The new distribution id is the current maximum plus 1, or 1 on an empty table.
                sSQL = sSQL & " select @nInsurancePaymentDistribId = max(insurance_payment_distrib_id) from insurance_payment_distribution"
                sSQL = sSQL & " if @nInsurancePaymentDistribId is null select @nInsurancePaymentDistribId = 0 "
                sSQL = sSQL & " select @nInsurancePaymentDistribId = @nInsurancePaymentDistribId + 1 "
                sSQL = sSQL & " insert into insurance_payment_distribution(insurance_payment_distrib_id,insurance_payment_id,claim_id, payment_id, detail_id, distrib_dt,trans_amt,trans_code, create_employee_id,description, create_dt,orig_payment_id,orig_detail_id,cpt_code) values ("
                ' orig_payment_id and orig_detail_id take PaymentId and DetailId, the keys
                ' ReversePatientPayment later matches on. Quotes in the CPT code are doubled so
                ' the SQL literal stays intact.
                sSQL = sSQL & " @nInsurancePaymentDistribId, 0, 0," & nPayId.ToString & "," & nDetId.ToString & ",'" & PaymentDt.ToString("u").Substring(0, 10) & "'," & nAmount.ToString & ",'PatientPayment'," & gnEmployeeId.ToString & ",'',dbo.offsetdate(" & gTimeOffset.ToString & ")," & PaymentId.ToString & "," & DetailId.ToString & ",'" & sCPTCode.Replace("'", "''") & "')"
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

            End If
        Loop
        objRdr.Close()

        For nLoop = 0 To alPayments.Count - 1
            nPayId = CInt(alPayments(nLoop))
            nClaimId = 0
            sSQL = "select claim_id from patient_claims_payments where payment_id = " & nPayId.ToString
            objRdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            ' Only the first claim linked to each payment is recalculated.
            If objRdr.Read Then
                nClaimId = intNullToEmpty(objRdr("claim_id"))
            End If
            objRdr.Close()

            If nClaimId > 0 Then
                UpdateClaimBalances(nClaimId)
            End If
        Next

        ' This condition holds unless PaymentAmt was negative, in which case nothing was allocated
        ' and the update is skipped. Otherwise the leftover overwrites unused_payment_amt,
        ' including 0 when the payment was fully used.
        If nStillAvailable >= 0 And Not PrepaidCredit Then
            'Put the unused amount back to the patient payment.
            sSQL = "update patient_payment_detail set unused_payment_amt = " & nStillAvailable.ToString
            sSQL = sSQL & " where payment_id = " & PaymentId.ToString & " and detail_id = " & DetailId.ToString
            dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
        End If

    End Sub

End Class
