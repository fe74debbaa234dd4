' Moves patient payment money between unused credits and detail lines that still owe a patient
' balance, and sends user and client requests to a remote web API.
' ApplyUnusedPatientPaymentToPatientResponsibility spends credits on owed lines, oldest first, and
' can log each slice as a 'PatientPayment' row in insurance_payment_distribution.
' AdjustPatientPaymentToPatientResponsibility later finds those rows by their orig ids to return
' or add money. UpdatePatientBalances runs the apply step and then nets negative line balances
' against positive ones inside each payment of a claim. Database work is spread over the shared
' connections gDBConnection1 to 3 so that an outer reader stays open while other queries run. Each
' web method stores a fresh bearer token in gPhysiotecToken, which getPhysiotecResponse then adds
' to its request.
Imports System.Math
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports Microsoft.Win32.Registry
Imports System.Runtime.InteropServices
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports System.Text
Imports System.Drawing
Imports System.Net.Sockets
Imports System.Net
Imports sharplibrary.DateCalc
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.swdbhelper.dbHelper
Imports Newtonsoft.Json

Partial Public Class swglobals

    ''' <summary>
    ''' Spends each unused patient credit (unused_payment_amt &gt; 0) on detail lines with a
    ''' positive pat_balance. Both lists are read in payment_dt, then detail_id order, so older
    ''' credits pay older charges first. PrepaidCredit adds the patient's case-0 membership credits
    ''' as sources. PaymentId narrows the search only under the "Default" or "Current" posting
    ''' order. IncludeTransactionLogging records every slice so it can be traced back to its source
    ''' credit.
    ''' </summary>
    Public Shared Sub ApplyUnusedPatientPaymentToPatientResponsibility(ByVal PatientId As Integer, _
                                                                       ByVal CaseId As Integer, _
                                                                       ByVal IncludeTransactionLogging As Boolean, _
                                                                       ByVal PrepaidCredit As Boolean, _
                                                                       ByVal PaymentId As Integer)
        Dim sSQL As String
        Dim sCPTCode As String
        ' The outer credit reader stays open on connection 1 for the whole loop. Target lines are
        ' read on connection 2 and all writes go through connection 3, so the readers are never
        ' shared with a write.
        Dim rstPatPayments, rstPatResp As SqlDataReader
        Dim decThisPayment, decUnpaidPatBal, decOrigBalAmt, decUnusedPaymentAmt As Decimal
        Dim nPaymentId, nDetailId, nOrigPaymentId, nOrigDetailId As Integer
        Dim PostDate As Date
        ' Holds every target payment_id touched by any source credit so their claims can be
        ' recalculated. It is never cleared, so it keeps growing as more sources are processed.
        Dim aClaimPayIds As ArrayList
        Dim i As Integer

        aClaimPayIds = New ArrayList()

        sSQL = "select a.payment_id, detail_id, unused_payment_amt, payment_dt "
        sSQL = sSQL + " from patient_payment a, patient_payment_detail b "
        sSQL = sSQL + " where a.patient_id = " & PatientId.ToString
        ' calc_level > 0 and reversed is null limit the sources to calculated, non-reversed
        ' payments. A CaseId of 0 leaves every case of the patient in scope.
        sSQL = sSQL + " and a.payment_id = b.payment_id and b.unused_payment_amt > 0 and a.calc_level > 0 and a.reversed is null "

        If CaseId > 0 Then sSQL = sSQL + " and a.case_id = " & CaseId.ToString

        ' Under any other posting order, PaymentId is ignored here and all of the patient's
        ' credits are used.
        If PaymentId > 0 Then
            If gPatientPaymentPostingOrder = "Default" Or gPatientPaymentPostingOrder = "Current" Then sSQL = sSQL + " and a.payment_id = " & PaymentId.ToString
        End If

        ' Membership credits sit on case 0. They are appended with union all so they are still
        ' found when CaseId restricts the first branch to another case.
        If PrepaidCredit = True Then
            sSQL = sSQL + " union all "
            sSQL = sSQL + "select a.payment_id, detail_id, unused_payment_amt, payment_dt "
            sSQL = sSQL + " from patient_payment a, patient_payment_detail b "
            sSQL = sSQL + " where a.patient_id = " + PatientId.ToString() + " and a.case_id = 0 and (a.patient_membership_bill_id is not null or a.membership_payment = 'Y') "
            sSQL = sSQL + " and a.payment_id = b.payment_id and b.unused_payment_amt > 0 and a.calc_level > 0 and a.reversed is null "
            If PaymentId > 0 Then
                If gPatientPaymentPostingOrder = "Default" Or gPatientPaymentPostingOrder = "Current" Then
                    sSQL = sSQL + " and a.payment_id = " & PaymentId.ToString
                End If
            End If
        End If

        ' Coming after union all, this ORDER BY sorts the combined rows, so membership and case
        ' credits interleave by date.
        sSQL = sSQL + " order by payment_dt,detail_id "

        rstPatPayments = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While rstPatPayments.Read
            nOrigPaymentId = intNullToEmpty(rstPatPayments("payment_id"))
            nOrigDetailId = intNullToEmpty(rstPatPayments("detail_id"))
            decOrigBalAmt = decNullToZero(rstPatPayments("unused_payment_amt"))
            PostDate = dtNullToEmpty(rstPatPayments("payment_dt"))
            ' decUnusedPaymentAmt is the running remainder of this one credit. decOrigBalAmt keeps
            ' its starting amount.
            decUnusedPaymentAmt = decOrigBalAmt

            ' The target lines are queried again for each source credit, so balances lowered by
            ' the previous credit are read fresh.
            sSQL = " SELECT a.payment_id, b.detail_id, a.payment_dt, b.pat_balance, c.cpt_code "
            sSQL += " FROM patient_payment a "
            sSQL += " INNER JOIN patient_payment_detail b ON a.payment_id = b.payment_id "
            sSQL += " LEFT OUTER JOIN cpt_codes c ON b.cpt_code_id = c.cpt_code_id "
            sSQL += " WHERE a.patient_id = " & PatientId.ToString()
            sSQL += " AND b.pat_balance > 0 AND a.calc_level > 0 AND a.reversed IS NULL "

            If CaseId > 0 Then
                sSQL += " AND a.case_id = " & CaseId.ToString()
            End If

            If PaymentId > 0 Then
                ' Under "Default", only lines of that payment whose CPT type is 'Other' receive
                ' credit. Because c.type is tested in the WHERE clause, lines without a CPT code
                ' drop out of the left join too. "Current" takes every owed line of that payment.
                If gPatientPaymentPostingOrder = "Default" Then
                    sSQL += " AND a.payment_id = " & PaymentId.ToString() + " AND c.type = 'Other' "
                ElseIf gPatientPaymentPostingOrder = "Current" Then
                    sSQL += " AND a.payment_id = " & PaymentId.ToString()
                End If
            End If

            sSQL += " ORDER BY a.payment_dt, b.detail_id "

            rstPatResp = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

            While rstPatResp.Read
                nPaymentId = intNullToEmpty(rstPatResp("payment_id"))
                nDetailId = intNullToEmpty(rstPatResp("detail_id"))
                decUnpaidPatBal = decNullToZero(rstPatResp("pat_balance"))
                sCPTCode = sNullToEmpty(rstPatResp("cpt_code"))

                ' The payment id is queued even when this credit is already spent, so later lines
                ' still have their claim recalculated.
                If aClaimPayIds.Contains(nPaymentId) = False Then
                    aClaimPayIds.Add(nPaymentId)
                End If

                ' Example: with a credit of 50 and balances of 30 then 40, the first line is paid
                ' 30 (balance 0, remainder 20). The second line is paid 20 (balance 20, remainder
                ' 0). Further lines are read but skip this block.
                If decUnusedPaymentAmt > 0 Then
                    ' When the balance equals the remainder, the Else branch runs and both end at
                    ' 0.
                    If decUnpaidPatBal < decUnusedPaymentAmt Then
                        decThisPayment = decUnpaidPatBal
                        decUnusedPaymentAmt = decUnusedPaymentAmt - decUnpaidPatBal
                        decUnpaidPatBal = 0
                    Else
                        decThisPayment = decUnusedPaymentAmt
                        decUnpaidPatBal = decUnpaidPatBal - decUnusedPaymentAmt
                        decUnusedPaymentAmt = 0
                    End If

                    sSQL = "update patient_payment_detail "
                    ' The new balance is written as an absolute value computed from the row just
                    ' read, while pat_payments is incremented inside SQL.
                    sSQL = sSQL + " set pat_balance = " & decUnpaidPatBal.ToString
                    sSQL = sSQL + ", pat_payments = pat_payments + " & decThisPayment.ToString
                    sSQL = sSQL + " where payment_id = " & nPaymentId.ToString
                    sSQL = sSQL + " and detail_id = " & nDetailId.ToString

                    dbHelper.ExecuteNonQuery(gDBConnection3, CommandType.Text, sSQL)

                    If IncludeTransactionLogging = True Then
                        ' The next id is the current maximum plus one, computed in the same batch
                        ' as the insert. On an empty table it starts at 1.
                        sSQL = "declare @nInsurancePaymentDistribId int"
                        sSQL = sSQL + " select @nInsurancePaymentDistribId = max(insurance_payment_distrib_id) from insurance_payment_distribution"
                        sSQL = sSQL + " if @nInsurancePaymentDistribId is null select @nInsurancePaymentDistribId = 0 "
                        sSQL = sSQL + " select @nInsurancePaymentDistribId = @nInsurancePaymentDistribId + 1 "
                        ' insurance_payment_id and claim_id are written as 0. orig_payment_id and
                        ' orig_detail_id tie the row to the source credit. distrib_dt is the
                        ' source's payment date cut to yyyy-MM-dd from the "u" format, and
                        ' create_dt comes from dbo.offsetdate with gTimeOffset.
                        sSQL = sSQL + " insert into insurance_payment_distribution(insurance_payment_distrib_id,insurance_payment_id,claim_id, payment_id, detail_id, distrib_dt,trans_amt,trans_code, create_employee_id,description, create_dt,orig_payment_id,orig_detail_id,cpt_code) values (" & _
                                      " @nInsurancePaymentDistribId," & _
                                      " 0, 0," & _
                                      "" & nPaymentId.ToString & "," & _
                                      "" & nDetailId.ToString & "," & _
                                      "'" & PostDate.ToString("u").Substring(0, 10) & "'," & _
                                      "" & decThisPayment.ToString & "," & _
                                      "'PatientPayment'," & _
                                      "" & gnEmployeeId.ToString & ",'',dbo.offsetdate(" & gTimeOffset.ToString & ")," & _
                                      "" & nOrigPaymentId.ToString & "," & _
                                      "" & nOrigDetailId.ToString & ",'" & sCPTCode.Replace("'", "''") & "')"

                        dbHelper.ExecuteNonQuery(gDBConnection3, CommandType.Text, sSQL)
                    End If
                End If
            End While

            rstPatResp.Close()

            ' Every payment id queued so far has its claim recalculated after each credit.
            i = 0
            ' Only the first claim_id row of each payment is used. A payment with no row, or with
            ' claim_id 0, is skipped and UpdateClaimBalances is not called for it.
            While i < aClaimPayIds.Count
                nPaymentId = CInt(aClaimPayIds(i))
                Dim claimid As Integer = 0

                sSQL = "select claim_id from patient_claims_payments where payment_id = " + nPaymentId.ToString

                rstPatResp = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                If rstPatResp.Read Then
                    claimid = intNullToEmpty(rstPatResp("claim_id"))
                End If

                rstPatResp.Close()

                If claimid > 0 Then
                    UpdateClaimBalances(claimid)
                End If

                i = i + 1
            End While

            ' The remainder cannot drop below zero in the loop above, so it is always written back
            ' to the source credit. The value is 0 when the credit is fully spent, and the
            ' starting amount when no line owed anything.
            If decUnusedPaymentAmt >= 0 Then
                sSQL = "update patient_payment_detail set unused_payment_amt = " & decUnusedPaymentAmt.ToString
                sSQL = sSQL + " where payment_id = " & nOrigPaymentId.ToString & " and detail_id = " & nOrigDetailId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
            End If
        End While

        rstPatPayments.Close()

    End Sub


    ''' <summary>
    ''' Returns patient-payment distributions recorded against one detail line to their source
    ''' credits after its patient responsibility changes. The "Decrease" path trims or deletes
    ''' distributions; any other AdjustType takes AdjustAmt once from a source credit for the line.
    ''' </summary>
    Public Shared Sub AdjustPatientPaymentToPatientResponsibility(ByVal PaymentId As Integer, _
                                                             ByVal DetailId As Integer, _
                                                             ByVal AdjustType As String, _
                                                             ByVal PaymentDt As Date, _
                                                             ByVal AdjustAmt As Decimal)
        Dim sSQL As String
        Dim rstUnusedAmts As SqlDataReader
        Dim decUnpaidRespAdjustAmt, decUnusedPaymentAmt, decAdjustAmt As Decimal
        Dim nPatInsPaymentId, nPatInsDetailId, nInsurancePaymentDistribId As Integer

        sSQL = "select pat_due_amt, pat_balance "
        sSQL = sSQL + " from patient_payment_detail "
        sSQL = sSQL + " where payment_id = " & PaymentId.ToString
        sSQL = sSQL + " and detail_id = " & DetailId.ToString

        rstUnusedAmts = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        ' pat_due_amt sets how much the line's distributions may keep. If the detail row is
        ' missing it stays 0, and every distribution is then fully returned.
        If rstUnusedAmts.Read Then
            decUnpaidRespAdjustAmt = decNullToZero(rstUnusedAmts("pat_due_amt"))
            decAdjustAmt = decNullToZero(rstUnusedAmts("pat_balance"))
        End If

        rstUnusedAmts.Close()

        sSQL = "select orig_payment_id, orig_detail_id, trans_amt,  insurance_payment_distrib_id "
        sSQL = sSQL + " from insurance_payment_distribution"
        sSQL = sSQL + " where payment_id = " & PaymentId.ToString
        sSQL = sSQL + " and detail_id = " & DetailId.ToString
        ' Only rows with trans_code 'PatientPayment' are read. Their orig ids name the credit each
        ' slice came from.
        sSQL = sSQL + " and trans_code = 'PatientPayment' "

        rstUnusedAmts = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While rstUnusedAmts.Read
            nPatInsPaymentId = intNullToEmpty(rstUnusedAmts("orig_payment_id"))
            nPatInsDetailId = intNullToEmpty(rstUnusedAmts("orig_detail_id"))
            decUnusedPaymentAmt = decNullToZero(rstUnusedAmts("trans_amt"))
            nInsurancePaymentDistribId = intNullToEmpty(rstUnusedAmts("insurance_payment_distrib_id"))

            If AdjustType = "Decrease" Then
                ' A due amount of zero means the line should hold no patient payment. Each
                ' distribution's full trans_amt goes back to its source credit's
                ' unused_payment_amt, and the distribution row is deleted.
                If decUnpaidRespAdjustAmt = 0 Then
                    sSQL = "update patient_payment_detail "
                    sSQL = sSQL + " set unused_payment_amt = isnull(unused_payment_amt,0) + " & decUnusedPaymentAmt.ToString
                    sSQL = sSQL + " where payment_id = " & nPatInsPaymentId.ToString
                    sSQL = sSQL + " and detail_id = " & nPatInsDetailId.ToString
                    dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

                    sSQL = "delete from insurance_payment_distribution "
                    sSQL = sSQL + " where insurance_payment_distrib_id = " & nInsurancePaymentDistribId.ToString
                    dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
                Else
                    ' Distributions use up the due amount in read order, and once one goes past
                    ' it, only the excess is returned. Example: with a due amount of 50 and
                    ' distributions of 30 and 40, the first leaves 20 and the second gives -20. So
                    ' 20 returns to its credit and that row drops to 20. The remainder then
                    ' becomes 0, so any later rows take the branch above and are fully returned
                    ' and deleted.
                    decUnpaidRespAdjustAmt = decUnpaidRespAdjustAmt - decUnusedPaymentAmt

                    If decUnpaidRespAdjustAmt < 0 Then
                        decUnpaidRespAdjustAmt = decUnpaidRespAdjustAmt * -1
                        sSQL = "update patient_payment_detail "
                        sSQL = sSQL + " set unused_payment_amt = isnull(unused_payment_amt,0) + " & decUnpaidRespAdjustAmt.ToString
                        sSQL = sSQL + " where payment_id = " & nPatInsPaymentId.ToString
                        sSQL = sSQL + " and detail_id = " & nPatInsDetailId.ToString
                        dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

                        ' The payment_id and detail_id tests keep this edit on the line being
                        ' adjusted.
                        sSQL = "update insurance_payment_distribution "
                        sSQL = sSQL + " set trans_Amt = isnull(trans_amt,0) - " & decUnpaidRespAdjustAmt.ToString
                        sSQL = sSQL + " where insurance_payment_distrib_id = " & nInsurancePaymentDistribId.ToString
                        sSQL = sSQL + " and payment_id = " & PaymentId.ToString
                        sSQL = sSQL + " And detail_id = " & DetailId.ToString
                        dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

                        decUnpaidRespAdjustAmt = 0
                    End If
                End If
            Else
                ' AdjustAmt is taken once, from the first distribution row's source credit, and
                ' paid to this detail line through that distribution.
                sSQL = "update patient_payment_detail "
                sSQL = sSQL + " set unused_payment_amt = isnull(unused_payment_amt,0) - " & AdjustAmt.ToString
                sSQL = sSQL + " where payment_id = " & nPatInsPaymentId.ToString
                sSQL = sSQL + " and detail_id = " & nPatInsDetailId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

                sSQL = "update insurance_payment_distribution "
                sSQL = sSQL + " set trans_amt = isnull(trans_amt,0) + " & AdjustAmt.ToString
                sSQL = sSQL + " where insurance_payment_distrib_id = " & nInsurancePaymentDistribId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)

                sSQL = "update patient_payment_detail "
                ' The line's balance and its payments move by the same AdjustAmt, so their sum
                ' stays the same.
                sSQL = sSQL + " set pat_balance = isnull(pat_balance,0) - " & AdjustAmt.ToString & ", pat_payments = isnull(pat_payments,0) + " & AdjustAmt.ToString
                sSQL = sSQL + " where payment_id = " & PaymentId.ToString
                sSQL = sSQL + " and detail_id = " & DetailId.ToString
                dbHelper.ExecuteNonQuery(gDBConnection2, CommandType.Text, sSQL)
                ' Exit While stops after the first row. If the line has no 'PatientPayment'
                ' distributions, the loop never runs and AdjustAmt is applied nowhere.
                Exit While
            End If
        End While

        rstUnusedAmts.Close()
    End Sub

    ''' <summary>
    ''' Finds the patient and case from ClaimPaymentId and spends that patient's unused credits on
    ''' the case. Then, within each payment linked to ClaimId, it lets negative pat_balance lines
    ''' absorb positive ones. Without a payment row, PatId and CaseId stay 0, and a CaseId of 0
    ''' turns off the case filter in the apply step.
    ''' </summary>
    Public Shared Sub UpdatePatientBalances(ByVal ClaimId As Integer, ByVal ClaimPaymentId As Integer)
        Dim i As Integer
        Dim sSQL As String
        Dim rstPats, rstUnPats As SqlDataReader
        Dim PatId As Integer = 0
        Dim CaseId As Integer = 0
        Dim nPaymentId As Integer
        Dim nDetailId As Integer
        Dim nUnDetailId As Integer
        Dim decPatCurBal As Decimal
        Dim decCurBal As Decimal
        Dim decPatCurPay As Decimal
        Dim decCurPay As Decimal
        Dim decBalAmt As Decimal
        Dim aClaimPayIds As ArrayList

        aClaimPayIds = New ArrayList()

        sSQL = "select patient_id, case_id from patient_payment "
        sSQL = sSQL + " where payment_id = " & ClaimPaymentId.ToString

        rstPats = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        If rstPats.Read Then
            PatId = intNullToEmpty(rstPats("patient_id"))
            CaseId = intNullToEmpty(rstPats("case_id"))
        End If

        rstPats.Close()

        ' Logging is on and membership credits are left out. PaymentId 0 means the posting order
        ' does not narrow the search.
        ApplyUnusedPatientPaymentToPatientResponsibility(PatId, CaseId, True, False, 0)

        sSQL = "select payment_id from patient_claims_payments "
        sSQL = sSQL + " where claim_id = " & ClaimId.ToString

        rstPats = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While rstPats.Read
            aClaimPayIds.Add(intNullToEmpty(rstPats.Item(0)))
        End While

        rstPats.Close()

        For i = 0 To aClaimPayIds.Count - 1
            nPaymentId = CInt(aClaimPayIds.Item(i))

            sSQL = "select detail_id, pat_balance, pat_payments from patient_payment_detail "
            sSQL = sSQL + " where payment_id = " & nPaymentId.ToString
            sSQL = sSQL + " and pat_balance < 0 "

            rstPats = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

            While rstPats.Read
                nDetailId = intNullToEmpty(rstPats("detail_id"))
                decPatCurPay = decNullToZero(rstPats("pat_payments"))
                decPatCurBal = decNullToZero(rstPats("pat_balance"))

                ' Positive lines are queried again for each negative line, so each one sees
                ' balances already lowered by the one before.
                sSQL = "select detail_id, pat_balance, pat_payments from patient_payment_detail "
                sSQL = sSQL + " where payment_id = " & nPaymentId.ToString
                sSQL = sSQL + " and pat_balance > 0 "

                rstUnPats = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSQL)

                While rstUnPats.Read
                    nUnDetailId = intNullToEmpty(rstUnPats("detail_id"))
                    decCurPay = decNullToZero(rstUnPats("pat_payments"))
                    decCurBal = decNullToZero(rstUnPats("pat_balance"))

                    ' Example: a line at -30 against positive lines of 20 and 25. The first
                    ' positive is set to 0 and the negative becomes -10. The second gives 15, so
                    ' it is set to 15 and the negative to 0. Once the negative reaches 0, later
                    ' positive lines are left alone.
                    If decPatCurBal < 0 Then
                        If decPatCurBal + decCurBal >= 0 Then
                            decBalAmt = decPatCurBal + decCurBal
                            decPatCurBal = 0
                        Else
                            decPatCurBal = decPatCurBal + decCurBal
                            decBalAmt = 0
                        End If

                        ' Only pat_balance is rewritten here; pat_payments is left as it is.
                        sSQL = "update patient_payment_detail "
                        sSQL = sSQL + " set pat_balance = " & decBalAmt.ToString
                        sSQL = sSQL + " where payment_id = " & nPaymentId.ToString
                        sSQL = sSQL + " and detail_id = " & nUnDetailId.ToString

                        dbHelper.ExecuteNonQuery(gDBConnection3, CommandType.Text, sSQL)
                    End If
                End While
                rstUnPats.Close()

                ' This runs even when no positive line exists, in which case the negative balance
                ' is stored back unchanged.
                sSQL = "update patient_payment_detail "
                sSQL = sSQL + " set pat_balance = " & decPatCurBal.ToString
                sSQL = sSQL + " where payment_id = " & nPaymentId.ToString
                sSQL = sSQL + " and detail_id = " & nDetailId.ToString

                dbHelper.ExecuteNonQuery(gDBConnection3, CommandType.Text, sSQL)

            End While

            rstPats.Close()

        Next

    End Sub

    ''' <summary>
    ''' Maps a distribution trans_code to its display text. Empty input returns an empty string, and
    ''' an unlisted code returns "UNKNOWN - " followed by the code, so callers always get text back.
    ''' </summary>
    Public Shared Function TranslateTransCode(ByVal Transcode As String) As String
        TranslateTransCode = ""

        If Transcode = "" Then Exit Function

        Select Case Transcode
            Case "PrimInsPayment"
                TranslateTransCode = "Primary Insurance Payment"
            Case "SecInsPayment"
                TranslateTransCode = "Secondary Insurance Payment"
            Case "TerInsPayment"
                TranslateTransCode = "Tertiary Insurance Payment"
            Case "PrimInsAdjust"
                TranslateTransCode = "Primary Insurance Adjustment"
            Case "SecInsAdjust"
                TranslateTransCode = "Secondary Insurance Adjustment"
            Case "TerInsAdjust"
                TranslateTransCode = "Tertiary Insurance Adjustment"
            Case "PatientResp"
                TranslateTransCode = "Patient Responsibility"
            Case "PatientCoIns"
                TranslateTransCode = "Patient Co-Insurance"
            Case "PatientDeductible"
                TranslateTransCode = "Patient Deductible"
            Case "PatientPayment"
                TranslateTransCode = "Patient Payment"
            Case "TransferPatient"
                TranslateTransCode = "Transfer Patient"
            Case "TransferInsWriteoff"
                TranslateTransCode = "Transfer Insurance Writeoff"
            Case "TransferPatWriteoff"
                TranslateTransCode = "Transfer Patient Writeoff"
            Case "TransferNextIns"
                TranslateTransCode = "Transfer Next Insurance"
            Case "PatCoPayment"
                TranslateTransCode = "Patient Copay"
            Case "IncreasePatBalance"
                TranslateTransCode = "Increase Patient Balance"
            Case "DecreasePatBalance"
                TranslateTransCode = "Decrease Patient Balance"
            Case "PatientPaymentAdjDec"
                TranslateTransCode = "Patient Payment Adjustment Decrease"
            Case "PatientPaymentAdjInc"
                TranslateTransCode = "Patient Payment Adjustment Increase"
            Case "TransferCurrIns"
                TranslateTransCode = "Transfer Current Payor"
            Case Else
                TranslateTransCode = "UNKNOWN - " + Transcode
        End Select


        Return TranslateTransCode
    End Function

    ''' <summary>
    ''' Stores in gMainProviderId the provider marked main_provider = 'Y', and falls back to 1 when
    ''' none is marked. If several are marked, the last row read wins, and with no ORDER BY that row
    ''' is not fixed.
    ''' </summary>
    Public Shared Sub InitMainProvider()
        Dim rst As SqlDataReader
        Dim sSQL As String
        Dim nMainProvId As Integer
        Dim sProviderName As String = ""

        nMainProvId = 1

        sSQL = "SELECT provider_id FROM providers WHERE main_provider = 'Y' "

        rst = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While rst.Read()
            nMainProvId = intNullToEmpty(rst("provider_id"))
        End While

        rst.Close()

        gMainProviderId = nMainProvId

    End Sub

    ''' <summary>
    ''' Logs in to the remote API with a JSON body built by hand and returns the token. The token is
    ''' cut from the reply by string stripping rather than by JSON parsing. If the request fails,
    ''' getPhysiotecResponse returns an empty string, and that empty string is returned as the
    ''' token.
    ''' </summary>
    Public Shared Function GetPhysiotecToken() As String
        Dim encmeth As New Encrypt
        Dim PostData As String
        Dim a As Byte() = New Byte(15) {}

        PostData = "{"
        PostData += Chr(34) & "username" & Chr(34) & ": " & Chr(34) & "<physiotec-username>" & Chr(34) & ","
        PostData += Chr(34) & "password" & Chr(34) & ": " & Chr(34) & "<physiotec-password>" & Chr(34) & ","
        PostData += Chr(34) & "context" & Chr(34) & ": " & Chr(34) & "v3" & Chr(34) & ","
        PostData += Chr(34) & "region" & Chr(34) & " : " & Chr(34) & "Americas" & Chr(34)
        PostData += "}"

        Dim statmsg As String = ""
        Dim splitstring As String()
        If PostData <> "Error" Then
            statmsg = getPhysiotecResponse("https://v4.api.physiotec.ca/api/v4/Authentication/Login", PostData, False, "POST")
        End If
        statmsg = statmsg.Replace("{", "")
        statmsg = statmsg.Replace("}", "")
        statmsg = statmsg.Replace(" ", "")
        statmsg = statmsg.Replace(Chr(34) & "token" & Chr(34) & ":" & Chr(34), "")
        statmsg = statmsg.Replace(Chr(34), "")
        ' Example: a reply of {"token": "abc", "expires": 3600} loses its braces, spaces, the
        ' token key and its quotes, leaving abc,expires:3600. The split then keeps abc. The token
        ' field must therefore come first in the reply.
        splitstring = statmsg.Split(","c)
        statmsg = splitstring(0)
        Return statmsg
    End Function

    ''' <summary>
    ''' Sends one request and returns the whole response body. If anything throws, including an
    ''' error status raised by GetResponse, it shows a message box and returns an empty string.
    ''' </summary>
    Public Shared Function getPhysiotecResponse(requestURL As String, json As String, recursive As Boolean, method As String) As String
        Dim content As String
        content = ""
        Try

            ' SecurityProtocol is a process-wide setting, so forcing TLS 1.2 here also applies to
            ' every other request in the application.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim request As WebRequest = WebRequest.Create(requestURL)
            Dim data As Byte() = Nothing

            request.Method = method
            request.ContentType = "application/json"

            ' The bearer header is added whenever a token is stored, including on a login call
            ' made while an older token is still held.
            If gPhysiotecToken <> "" Then
                request.Headers.Add("Authorization", "Bearer " & gPhysiotecToken)
                request.ContentLength = 0
            End If

            request.Proxy = Nothing

            Dim postData As String
            postData = json

            data = System.Text.Encoding.UTF8.GetBytes(postData)
            ' With a token, ContentLength is first set to 0. When a body exists it is replaced by
            ' the body's byte length, so a request with a token and no body declares zero length.
            If (postData <> "") Then
                request.ContentLength = data.Length
            End If


            Dim reqStream As Stream = Nothing
            ' Only POST writes the encoded bytes. A GET sends no body even when json is not empty.
            If (method = "POST") Then
                reqStream = request.GetRequestStream()

                ' Add the post data to the web request
                reqStream.Write(data, 0, data.Length)
                reqStream.Close()
            End If

            Dim response As WebResponse = request.GetResponse()
            Dim dataStream As Stream = response.GetResponseStream()
            Dim reader As New StreamReader(dataStream)
            Dim responseFromServer As String = reader.ReadToEnd()
            reader.Close()
            dataStream.Close()
            content = responseFromServer

        Catch e As Exception
            MsgBox("Error on web request: " & e.ToString)
        End Try
        Return content
    End Function

    ''' <summary>
    ''' Reads the provider's account id for vendor 2 from online_interfaces into gPhysiotecClmId,
    ''' which every later API URL includes. Returns True when a row is found. With several rows the
    ''' last one read is kept, and with none the global keeps its earlier value.
    ''' </summary>
    Public Shared Function GetPhysiotecClmID(ByVal provider_id As Integer) As Boolean
        Dim rst As SqlDataReader
        Dim sSQL As String

        GetPhysiotecClmID = False

        sSQL = "SELECT physiotec_id FROM online_interfaces WHERE provider_id = " & provider_id.ToString & " AND vendor_id = 2 "

        rst = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)

        While rst.Read()
            gPhysiotecClmId = sNullToEmpty(rst("physiotec_id"))
            GetPhysiotecClmID = True
        End While

        rst.Close()

    End Function

    ''' <summary>
    ''' Refreshes the shared token and registers the provider as a user. The entity and account ids
    ''' come from the globals, and the names are URL-escaped in the query string. Returns the raw
    ''' reply text, or an empty string on failure.
    ''' </summary>
    Public Shared Function AddPhysiotecUser(ByVal provider_id As Integer, ByVal first_name As String, ByVal last_name As String) As String
        gPhysiotecToken = GetPhysiotecToken()

        Dim encmeth As New Encrypt
        Dim a As Byte() = New Byte(15) {}

        Dim statmsg As String
        statmsg = ""

        statmsg = getPhysiotecResponse("https://v4.api.physiotec.ca/api/v3/?action=AddUser&entity=" & gPhysiotecEntityId & "&clm_id=" & gPhysiotecClmId & "&user_id=" & provider_id.ToString & "&lastname=" & Uri.EscapeDataString(last_name) & "&firstname=" & Uri.EscapeDataString(first_name) & "&email=xxxxxx&locale=xxxxxx", "", False, "POST")

        Return statmsg

    End Function

    ''' <summary>
    ''' Refreshes the shared token and sends a GET for the user list of the current entity and
    ''' account ids.
    ''' </summary>
    Public Shared Sub GetPhysiotecUsers(ByVal token As String)
        gPhysiotecToken = GetPhysiotecToken()

        Dim encmeth As New Encrypt
        Dim a As Byte() = New Byte(15) {}

        Dim statmsg As String
        statmsg = ""

        statmsg = getPhysiotecResponse("https://v4.api.physiotec.ca/api/v3/?action=GetUsers&entity=" & gPhysiotecEntityId & "&clm_id=" & gPhysiotecClmId & "", "", False, "GET")

    End Sub

    ''' <summary>
    ''' Stores a token and then calls AddPhysiotecUser, which requests another token before it
    ''' sends.
    ''' </summary>
    Public Shared Function AddPhysiotecUserProcess(ByVal provider_id As Integer, ByVal first_name As String, ByVal last_name As String) As String
        gPhysiotecToken = GetPhysiotecToken()

        Return AddPhysiotecUser(provider_id, first_name, last_name)
    End Function

    ''' <summary>
    ''' Requests a link to the client detail page for one patient as the given provider. The reply
    ''' is stripped the same way as the login reply, but of the url key. Because everything after
    ''' the first comma is dropped, the url field must come first.
    ''' </summary>
    Public Shared Function LogUserLink(ByVal provider_id As Integer, ByVal patient_id As Integer) As String
        gPhysiotecToken = GetPhysiotecToken()

        Dim encmeth As New Encrypt
        Dim a As Byte() = New Byte(15) {}

        Dim statmsg As String
        statmsg = ""

        statmsg = getPhysiotecResponse("https://v4.api.physiotec.ca/api/v3/?action=LogUserLink&entity=" & gPhysiotecEntityId & "&clm_id=" & gPhysiotecClmId & "&user_id=" & provider_id.ToString & "&client_id=" & patient_id.ToString & "&page=client_detail", "", False, "POST")
        statmsg = statmsg.Replace("{", "")
        statmsg = statmsg.Replace("}", "")
        statmsg = statmsg.Replace(" ", "")
        statmsg = statmsg.Replace(Chr(34) & "url" & Chr(34) & ":" & Chr(34), "")
        statmsg = statmsg.Replace(Chr(34), "")
        Dim splitstring() As String = statmsg.Split(","c)
        statmsg = splitstring(0)
        Return statmsg
    End Function

    ''' <summary>
    ''' Refreshes the shared token and registers the patient as a client of the provider. patient_id
    ''' is sent as the client id, and the names and email are URL-escaped. Returns the raw reply, or
    ''' an empty string on failure.
    ''' </summary>
    Public Shared Function AddPhysiotecClient(ByVal provider_id As Integer, ByVal patient_id As Integer, ByVal first_name As String, ByVal last_name As String, ByVal email As String) As String
        gPhysiotecToken = GetPhysiotecToken()

        Dim encmeth As New Encrypt
        Dim a As Byte() = New Byte(15) {}

        Dim statmsg As String
        statmsg = ""

        statmsg = getPhysiotecResponse("https://v4.api.physiotec.ca/api/v3/?action=AddClient&entity=" & gPhysiotecEntityId & "&clm_id=" & gPhysiotecClmId & "&user_id=" & provider_id.ToString & "&client_id=" & patient_id.ToString & "&lastname=" & Uri.EscapeDataString(last_name) & "&firstname=" & Uri.EscapeDataString(first_name) & "&email=" & Uri.EscapeDataString(email) & "", "", False, "POST")

        Return statmsg
    End Function


End Class
