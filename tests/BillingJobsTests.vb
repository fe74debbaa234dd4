' Billing, payments, memberships, permissions and licence jobs, against the SQL Server stand-in.

Public Class BalanceTests

    ' Patient 1, case 2: a taxable charge of 2 x 50.00 at 10 % tax (110.00) and a payment of 60.00;
    ' case 3 holds another charge of 15.00.
    Private Shared Sub EnterChargesAndPayment()
        Clear("patient_payment", "patient_payment_detail", "cpt_codes")
        Exec("insert into cpt_codes (cpt_code_id, cpt_code, description, taxable) values (10, '97110', 'Therapeutic exercise', 'Y')")
        Exec("insert into cpt_codes (cpt_code_id, cpt_code, description, taxable) values (11, '97140', 'Manual therapy', 'N')")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, tax_rate, calc_level) values (1, 1, 2, '3/1/2024', 10, 0)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units) values (1, 1, 10, 50, 2)")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, tax_rate, calc_level) values (2, 1, 2, '3/2/2024', 0, 0)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units) values (2, 1, 0, 60, 1)")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, tax_rate, calc_level) values (3, 1, 3, '3/5/2024', 0, 0)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units) values (3, 1, 11, 15, 1)")
    End Sub

    <Fact>
    Public Sub CurrentBalanceOfChargesAndPayments()
        EnterChargesAndPayment()
        ' The flag is a shared global, so it is set here rather than left to whatever another test
        ' did. With it off, the insurance and patient outputs are expected not to change the
        ' total.
        swglobals.gInsuranceBillingEnabled = False
        Dim balance As Decimal, due As String = "", insurance As Decimal, patient As Decimal
        ' -65 is the amount owed, given negative: charges of 110.00 + 15.00 = 125.00, less the
        ' 60.00 payment.
        swglobals.CalculateCurrentBalance(1, balance)
        Assert.Equal(-65D, balance)
        ' Both sides use the current culture's short date, so the test holds in any locale.
        ' 3/1/2024 is the date of payment 1, the earliest charge.
        swglobals.CalculateCurrentBalance(1, balance, due)
        Assert.Equal(#3/1/2024#.ToShortDateString(), due)
        ' Limited to case 2, 110.00 less 60.00 leaves -50. Case 3's 15.00 is left out.
        swglobals.CalculateCurrentBalance(1, balance, due, 2)
        Assert.Equal(-50D, balance)
        ' Billing by insurance is off, so passing the insurance and patient outputs keeps the same
        ' -65.
        swglobals.CalculateCurrentBalance(1, balance, due, insurance, patient)
        Assert.Equal(-65D, balance)
        ' Case 3 holds only the untaxed 15.00 charge and no payment.
        swglobals.CalculateCurrentBalance(1, balance, due, insurance, patient, 3)
        Assert.Equal(-15D, balance)
        ' The same 65 owed, but with the opposite sign to CalculateCurrentBalance.
        swglobals.CalculatePatientBalance(1, balance)
        Assert.Equal(65D, balance)
        ' Charges only, with the payment ignored: case 2's taxed 2 x 50.00 + 10 % = 110.00.
        swglobals.CalculatePatientCharges(1, balance, 2, "", "", False)
        Assert.Equal(110D, balance)
        ' With case 0 and a date of 3/3/2024, only payment 3's 15.00 charge, dated 3/5, is
        ' expected to count. The 3/1 charge and the 3/2 payment are not counted.
        swglobals.CalculatePatientCharges(1, balance, 0, "3/3/2024", "", False)
        Assert.Equal(15D, balance)
    End Sub

    <Fact>
    Public Sub SettledAccountReadsZeroAndReversedChargesDropOut()
        ' A 110.00 payment line matches case 2's taxed charge, and reversing payment 3 removes
        ' case 3's 15.00, so 110 - 110 = 0.
        EnterChargesAndPayment()
        Exec("update patient_payment_detail set amt = 110 where payment_id = 2")
        Exec("update patient_payment set reversed = 'Y' where payment_id = 3")
        ' A payment line with no amount adds nothing.
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units) values (2, 2, 0, null, 1)")
        ' Both outputs start with non-default values. The balance must be overwritten with 0,
        ' while due is expected to keep its old text when nothing is owed.
        Dim balance As Decimal = 1, due As String = "unchanged"
        swglobals.CalculateCurrentBalance(1, balance, due)
        Assert.Equal(0D, balance)
        Assert.Equal("unchanged", due)
    End Sub

    <Fact>
    Public Sub InsuranceBillingSplitsPatientAndInsuranceShares()
        Clear("patient_payment", "patient_payment_detail", "cpt_codes")
        Exec("insert into cpt_codes (cpt_code_id, cpt_code, taxable) values (10, '97110', 'N')")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, tax_rate, calc_level) values (1, 1, 2, '3/1/2024', 0, 1)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, pat_balance, ins_balance, ins_payments, unused_payment_amt) values (1, 1, 10, 100, 1, 20, 50, 30, 5)")
        swglobals.gInsuranceBillingEnabled = True
        Dim balance As Decimal, due As String = "", insurance As Decimal, patient As Decimal
        ' Finally puts the shared flag back even if the call throws, because the other tests
        ' expect it off.
        Try
            swglobals.CalculateCurrentBalance(1, balance, due, insurance, patient)
        Finally
            swglobals.gInsuranceBillingEnabled = False
        End Try
        ' Insurance 50 is the line's ins_balance. Patient 15 is its pat_balance of 20 less the 5
        ' of unused payment. The balance is their sum, 50 + 15, given negative.
        Assert.Equal(-65D, balance)
        Assert.Equal(50D, insurance)
        Assert.Equal(15D, patient)
    End Sub

    <Fact>
    Public Sub InsuranceAdjustmentsDeductiblesAndCodes()
        Clear("patient_claims", "insurance_payment_distribution", "patient_claims_payments", "patient_payment", "patient_deductibles", "patient_external_deductibles")
        Exec("insert into patient_claims (claim_id, patient_id) values (1, 1)")
        ' The claim holds two payments; each distribution counts once, with its own payment.
        Exec("insert into patient_claims_payments (claim_id, payment_id) values (1, 1)")
        Exec("insert into patient_claims_payments (claim_id, payment_id) values (1, 2)")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (1, 1, 2, '3/1/2024', 0)")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (2, 1, 2, '3/1/2024', 0)")
        Exec("insert into insurance_payment_distribution (insurance_payment_distrib_id, claim_id, payment_id, trans_code, trans_amt, transfer_to) values (1, 1, 1, 'PrimInsPayment', 40, null)")
        Exec("insert into insurance_payment_distribution (insurance_payment_distrib_id, claim_id, payment_id, trans_code, trans_amt, transfer_to) values (2, 1, 1, 'PrimInsAdjust', 12.5, 'Writeoff')")
        Exec("insert into insurance_payment_distribution (insurance_payment_distrib_id, claim_id, payment_id, trans_code, trans_amt, transfer_to) values (3, 1, 1, 'PatientResp', 20, null)")
        Exec("insert into insurance_payment_distribution (insurance_payment_distrib_id, claim_id, payment_id, trans_code, trans_amt, transfer_to) values (4, 1, 1, 'TransferNextIns', 7, 'NextIns')")
        Dim total As Decimal = 100
        ' Only the payment (40) and the write-off adjustment (12.5) are expected to add: 100 + 40
        ' + 12.5 = 152.5. PatientResp and TransferNextIns leave the total alone. Counting each row
        ' once for each of the claim's two payments would give 205 instead.
        swglobals.AdjustBalanceWithInsurance(1, total)
        Assert.Equal(152.5D, total)

        Exec("insert into patient_deductibles (patient_id, case_id, payment_id, deductible_amt, transaction_date) values (1, 2, 1, 30, '3/1/2024')")
        Exec("insert into patient_deductibles (patient_id, case_id, payment_id, deductible_amt, transaction_date) values (1, 2, 1, 25, '1/1/2023')")
        Exec("insert into patient_external_deductibles (patient_id, case_id, amt, effective_dt) values (1, 2, 45, '2/1/2024')")
        ' Over 2024, the 30.00 from 3/1/2024 and the external 45.00 from 2/1/2024 make 75, and the
        ' 25.00 from 2023 is left out. With 1 as the last argument only the external 45.00 is
        ' expected. With no start date the result is 0.
        Assert.Equal(75D, swglobals.CalculateDeductible(1, 2, #1/1/2024#, #12/31/2024#, 0))
        Assert.Equal(45D, swglobals.CalculateDeductible(1, 2, #1/1/2024#, #12/31/2024#, 1))
        Assert.Equal(0D, swglobals.CalculateDeductible(1, 2, Nothing, #12/31/2024#, 0))

        ' A known code maps to its description, an unknown one comes back prefixed with UNKNOWN -,
        ' and an empty code stays empty.
        Assert.Equal("Patient Co-Insurance", swglobals.TranslateTransCode("PatientCoIns"))
        Assert.Equal("UNKNOWN - Refund", swglobals.TranslateTransCode("Refund"))
        Assert.Equal("", swglobals.TranslateTransCode(""))
    End Sub

End Class

Public Class PaymentTests

    ' Two charges of the patient's responsibility (30.00 and 20.00, the second on a claim) and a
    ' payment detail that the payment is posted from.
    Private Shared Sub EnterResponsibility()
        Clear("patient_payment", "patient_payment_detail", "cpt_codes", "insurance_payment_distribution", "patient_claims", "patient_claims_payments", "patient_claims_status", "billing_settings")
        Exec("insert into cpt_codes (cpt_code_id, cpt_code, type) values (10, '97110', 'Other')")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (1, 1, 2, '3/1/2024', 1)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, pat_balance, pat_payments) values (1, 1, 10, 30, 1, 30, 0)")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (3, 1, 2, '3/3/2024', 1)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, pat_balance, pat_payments) values (3, 1, 10, 20, 1, 20, 0)")
        Exec("insert into patient_claims (claim_id, total_amt) values (7, 20)")
        Exec("insert into patient_claims_payments (claim_id, payment_id) values (7, 3)")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (5, 1, 2, '3/10/2024', 1)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units) values (5, 1, 0, 40, 1)")
        ' Both are shared globals read by the posting. An empty order is expected to pay the
        ' oldest line first, and employee 12 is checked on each distribution row written.
        swglobals.gPatientPaymentPostingOrder = ""
        swglobals.gnEmployeeId = 12
    End Sub

    Private Shared Function Detail(ByVal column As String, ByVal paymentId As Integer) As Decimal
        Return CDec(Scalar("select " & column & " from patient_payment_detail where payment_id = " & paymentId & " and detail_id = 1"))
    End Function

    <Fact>
    Public Sub PaymentPaysOldestResponsibilityFirst()
        EnterResponsibility()
        ' 40.00 pays the 3/1 line in full (30.00) and puts the remaining 10.00 on the 3/3 line,
        ' leaving nothing unused. One PatientPayment distribution is expected per line paid, and
        ' claim 7 records the 10.00.
        swglobals.ApplyPatientPaymentToPatientResponsibility(1, 2, 5, 1, #3/10/2024#, 40D, False)
        Assert.Equal({0D, 30D, 10D, 10D, 0D}, {Detail("pat_balance", 1), Detail("pat_payments", 1), Detail("pat_balance", 3), Detail("pat_payments", 3), Detail("unused_payment_amt", 5)})
        Assert.Equal(2, Scalar("select count(*) from insurance_payment_distribution where trans_code = 'PatientPayment' and orig_payment_id = 5 and create_employee_id = 12"))
        Assert.Equal(10D, CDec(Scalar("select pat_payments from patient_claims where claim_id = 7")))

        ' Reversing payment 5 brings both lines back to their charged amounts and removes every
        ' distribution.
        swglobals.ReversePatientPayment(1, 5)
        Assert.Equal({30D, 0D, 20D, 0D}, {Detail("pat_balance", 1), Detail("pat_payments", 1), Detail("pat_balance", 3), Detail("pat_payments", 3)})
        Assert.Equal(0, Scalar("select count(*) from insurance_payment_distribution"))
    End Sub

    <Fact>
    Public Sub LeftOverPaymentStaysUnusedAndPostsLater()
        EnterResponsibility()
        ' 70.00 covers both lines (30 + 20 = 50), so 20.00 stays unused on payment 5.
        swglobals.ApplyPatientPaymentToPatientResponsibility(1, 2, 5, 1, #3/10/2024#, 70D, False)
        Assert.Equal(20D, Detail("unused_payment_amt", 5))
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (6, 1, 2, '3/12/2024', 1)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, pat_balance, pat_payments) values (6, 1, 10, 15, 1, 15, 0)")
        ' The new 15.00 line of 3/12 is paid from that credit, leaving 20 - 15 = 5 unused.
        swglobals.ApplyUnusedPatientPaymentToPatientResponsibility(1, 2, True, False, 0)
        Assert.Equal({0D, 15D, 5D}, {Detail("pat_balance", 6), Detail("pat_payments", 6), Detail("unused_payment_amt", 5)})
    End Sub

    <Fact>
    Public Sub PrepaidMembershipCreditPostsToResponsibility()
        EnterResponsibility()
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level, membership_payment) values (8, 1, 0, '2/1/2024', 1, 'Y')")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, unused_payment_amt) values (8, 1, 0, 25, 1, 25)")
        ' Payment 8 is a membership credit with case 0 and 25.00 unused. Passed with True, it goes
        ' to the oldest line: 30 - 25 = 5 left, and the credit is used up.
        swglobals.ApplyPatientPaymentToPatientResponsibility(1, 2, 8, 1, #2/1/2024#, 25D, True)
        Assert.Equal({5D, 25D, 0D}, {Detail("pat_balance", 1), Detail("pat_payments", 1), Detail("unused_payment_amt", 8)})
    End Sub

    <Fact>
    Public Sub PostingOrderCurrentKeepsThePaymentToItsOwnCharge()
        EnterResponsibility()
        ' With the order Current, payment 3's 40.00 pays only its own 20.00 line. The older 30.00
        ' line stays open and 40 - 20 = 20 is left unused.
        swglobals.gPatientPaymentPostingOrder = "Current"
        Try
            swglobals.ApplyPatientPaymentToPatientResponsibility(1, 2, 3, 1, #3/10/2024#, 40D, False)
        Finally
            swglobals.gPatientPaymentPostingOrder = ""
        End Try
        Assert.Equal({30D, 0D, 20D}, {Detail("pat_balance", 1), Detail("pat_balance", 3), Detail("unused_payment_amt", 3)})
    End Sub

    <Fact>
    Public Sub DecreasedResponsibilityReturnsThePayment()
        EnterResponsibility()
        swglobals.ApplyPatientPaymentToPatientResponsibility(1, 2, 5, 1, #3/10/2024#, 40D, False)
        ' After 30.00 went to the first line and 10.00 to the second, lowering payment 3's line by
        ' 10 is expected to hand those 10.00 back to payment 5 and drop its distribution to
        ' payment 3.
        swglobals.AdjustPatientPaymentToPatientResponsibility(3, 1, "Decrease", #3/11/2024#, 10D)
        Assert.Equal(10D, Detail("unused_payment_amt", 5))
        Assert.Equal(0, Scalar("select count(*) from insurance_payment_distribution where payment_id = 3"))
    End Sub

    <Fact>
    Public Sub TwoCreditsOnOneLine()
        EnterResponsibility()
        ' With the first line settled, only payment 3's 20.00 is open, and payments 5 and 6 each
        ' hold 5.00 of credit.
        Exec("update patient_payment_detail set pat_balance = 0 where payment_id = 1")
        Exec("update patient_payment_detail set unused_payment_amt = 5 where payment_id = 5")
        Exec("insert into patient_payment (payment_id, patient_id, case_id, payment_dt, calc_level) values (6, 1, 2, '3/12/2024', 1)")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, unused_payment_amt) values (6, 1, 0, 5, 1, 5)")
        ' Both credits are expected on the one line: 5 + 5 = 10 on the line and on claim 7.
        swglobals.ApplyUnusedPatientPaymentToPatientResponsibility(1, 2, True, False, 0)
        Assert.Equal({10D, 10D}, {Detail("pat_payments", 3), CDec(Scalar("select pat_payments from patient_claims where claim_id = 7"))})
        ' A raised responsibility is paid once, from the first credit, through its distribution.
        Exec("update patient_payment_detail set unused_payment_amt = 10 where payment_id in (5, 6)")
        ' Only payment 5 gives the 4: its credit goes from 10 to 6 and payment 6 stays at 10. The
        ' line's payments rise from 10 to 14, its balance falls to 6, and payment 5's distribution
        ' grows from its earlier 5 to 9.
        swglobals.AdjustPatientPaymentToPatientResponsibility(3, 1, "Increase", #3/13/2024#, 4D)
        Assert.Equal({6D, 10D, 14D, 6D}, {Detail("unused_payment_amt", 5), Detail("unused_payment_amt", 6), Detail("pat_payments", 3), Detail("pat_balance", 3)})
        Assert.Equal(9D, CDec(Scalar("select trans_amt from insurance_payment_distribution where payment_id = 3 and orig_payment_id = 5")))
    End Sub

    <Fact>
    Public Sub NegativeResponsibilityOffsetsTheClaimsOtherLines()
        EnterResponsibility()
        ' Detail 1 is set to -8 and a second line of 12.00 is added to payment 3. Rebalancing
        ' claim 7 for payment 3 is expected to net them: -8 becomes 0 and 12 becomes 12 - 8 = 4.
        Exec("update patient_payment_detail set pat_balance = -8 where payment_id = 3")
        Exec("insert into patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units, pat_balance, pat_payments) values (3, 2, 10, 12, 1, 12, 0)")
        Exec("update patient_payment set calc_level = 0 where payment_id = 5")
        swglobals.UpdatePatientBalances(7, 3)
        Assert.Equal(0D, Detail("pat_balance", 3))
        Assert.Equal(4D, CDec(Scalar("select pat_balance from patient_payment_detail where payment_id = 3 and detail_id = 2")))
    End Sub

End Class

Public Class MembershipTests

    <Fact>
    Public Sub NextBillIsGeneratedOnce()
        Clear("patient_membership", "membership", "patient_membership_bill")
        Exec("insert into membership (membership_id, price, billed_every_no, billed_every_period, month_recurrency) values (1, 50, 1, 'month(s)', 'end_of_month')")
        Exec("insert into patient_membership (patient_membership_id, patient_id, membership_id, status, start_dt) values (4, 1, 1, 'Active', '1/1/2024')")
        ' Bill 9 (due 1/31/2024, 45.00) is the one followed. Its due date is passed with its SQL
        ' quotes, and the amounts as strings.
        swglobals.InsertMembershipBill("4", "9", "50.00", "'1/31/2024'", "X1", "***1111", "VISA", "Not Paid", 45D, "N")
        ' The next bill is expected as id 10. It falls due at the end of the next month, 2/29 in
        ' the leap year 2024, and carries bill 9's 45.00 rather than the price of 50.
        Assert.Equal(10, swglobals.GenerateNextMembershipBill(1, 4, 9))
        Assert.Equal(#2/29/2024#, CDate(Scalar("select date_due from patient_membership_bill where patient_membership_bill_id = 10")))
        Assert.Equal(45D, CDec(Scalar("select amt_due from patient_membership_bill where patient_membership_bill_id = 10")))
        Assert.Equal("Y", Scalar("select next_bill_generated from patient_membership_bill where patient_membership_bill_id = 9"))
        Assert.Equal(#2/29/2024#, CDate(Scalar("select next_payment_dt from patient_membership")))
        ' Bill 9 is now marked as followed, so a second call is expected to make no bill and
        ' return 0.
        Assert.Equal(0, swglobals.GenerateNextMembershipBill(1, 4, 9))
    End Sub

    <Fact>
    Public Sub NextPaymentDateRules()
        ' Two weeks after 3/1 is 3/15, and three months from 1/15 under end_of_month is 4/30.
        ' Beginning_of_month gives the first of the next month, and specific_day keeps the day,
        ' 2/15. An empty period gives Date.MinValue.
        Assert.Equal(#3/15/2024#, swglobals.CalculateNextPaymentDate(#3/1/2024#, "week(s)", 2, ""))
        Assert.Equal(#4/30/2024#, swglobals.CalculateNextPaymentDate(#1/15/2024#, "month(s)", 3, "end_of_month"))
        Assert.Equal(#2/1/2024#, swglobals.CalculateNextPaymentDate(#1/15/2024#, "month(s)", 1, "beginning_of_month"))
        Assert.Equal(#2/15/2024#, swglobals.CalculateNextPaymentDate(#1/15/2024#, "month(s)", 1, "specific_day"))
        Assert.Equal(#1/15/2026#, swglobals.CalculateNextPaymentDate(#1/15/2024#, "year(s)", 2, ""))
        Assert.Equal(Date.MinValue, swglobals.CalculateNextPaymentDate(#1/15/2024#, "", 2, ""))
        ' EndOfMonth gives the day number of the month's last day: 29 in February 2024, a leap
        ' year, and 30 in April.
        Assert.Equal(29, swglobals.EndOfMonth(#2/10/2024#))
        Assert.Equal(30, swglobals.EndOfMonth(#4/10/2023#))
    End Sub

    <Fact>
    Public Sub AmountDueAndAppointmentsInAPeriod()
        Clear("patient_membership", "patient_membership_bill", "appointments", "appointment_status")
        Exec("insert into patient_membership (patient_membership_id, patient_id, membership_id, status) values (4, 1, 1, 'Active')")
        Exec("insert into patient_membership_bill (patient_membership_bill_id, patient_membership_id, amt_due, amt_paid, date_due, status) values (1, 4, 50, 20, '1/1/2024', 'Partial')")
        Exec("insert into patient_membership_bill (patient_membership_bill_id, patient_membership_id, amt_due, date_due, status) values (2, 4, 50, '1/1/2099', 'Not Paid')")
        Exec("insert into patient_membership_bill (patient_membership_bill_id, patient_membership_id, amt_due, date_due, status) values (3, 4, 50, '1/1/2024', 'Paid')")
        ' Only bill 1 counts: 50 - 20 = 30. Bill 2 is due in 2099 and bill 3 is paid. Membership 0
        ' and the patient's membership 4 both give 30, while membership 5 has no bills and gives
        ' 0.
        Assert.Equal(30D, swglobals.GetMembershipBillDue(1, 0))
        Assert.Equal(30D, swglobals.GetMembershipBillDue(1, 4))
        Assert.Equal(0D, swglobals.GetMembershipBillDue(1, 5))

        Exec("insert into appointment_status (status_id, description) values (1, 'Arrived')")
        Exec("insert into appointments (appointment_id, patient_id, start_dt, status_id) values (1, 1, '3/1/2024 09:00', 1)")
        ' An appointment in the afternoon of the end day counts too.
        Exec("insert into appointments (appointment_id, patient_id, start_dt, status_id) values (2, 1, '3/10/2024 15:00', 1)")
        ' Over the same days, GetCountOfAppointments is expected to find both Arrived appointments
        ' and GetCountOfAppointmentsAdd one.
        Assert.Equal(2, swglobals.GetCountOfAppointments(#3/1/2024#, #3/10/2024#, 1))
        Assert.Equal(1, swglobals.GetCountOfAppointmentsAdd(#3/1/2024#, #3/10/2024#, 1))
        Assert.True(swglobals.IsThereAppointment(#3/1/2024#, #3/10/2024#, 1))
        Assert.False(swglobals.IsThereAppointment(#4/1/2024#, #4/10/2024#, 1))
    End Sub

End Class

Public Class SettingsTests

    <Fact>
    Public Sub CardAccountCredentials()
        Clear("xcharge_account")
        ' With no account row the user id comes back as an empty string.
        Assert.Equal("", swglobals.XC_GetUserID())
        Exec("insert into xcharge_account (xcharge_account_id, xc_user, xc_password) values (1, 'clinic', 'pw')")
        Assert.Equal("clinic", swglobals.XC_GetUserID())
        Assert.Equal("pw", swglobals.XC_GetPassword())
    End Sub

    <Fact>
    Public Sub PermissionsFromTheSecurityProfile()
        Clear("security")
        Exec("insert into security (security_id, name, allow_admin, allow_new_visit, dont_allow_billing_codes_access) values (3, 'Front desk', 'N', 'Y', 'Y')")
        ' Profile 0 is expected to allow admin and visit edits and to clear the billing-codes
        ' block.
        swglobals.SetSecurity(0)
        Assert.True(swglobals.gSecurityAllowAdmin)
        ' Profile 3 sets allow_admin to N and allow_new_visit to Y and turns the billing-codes
        ' block on. Its unset allow_edit_visit reads as not allowed.
        swglobals.SetSecurity(3)
        Assert.False(swglobals.gSecurityAllowAdmin)
        Assert.True(swglobals.gSecurityAllowNewVisit)
        Assert.False(swglobals.gSecurityAllowEditVisit)
        Assert.True(swglobals.gDontAllowBillingCodesAccess)
        swglobals.SetSecurity(0)
        Assert.True(swglobals.gSecurityAllowEditVisit)
        Assert.False(swglobals.gDontAllowBillingCodesAccess)
        ' A right of the user before is not kept by the next user, whose profile lacks it.
        Exec("insert into security (security_id, name, allow_transaction_edit_always) values (4, 'Billing', 'Y')")
        swglobals.SetSecurity(4)
        Assert.True(swglobals.gSecurityAllowEditTransactionsAlways)
        swglobals.SetSecurity(3)
        Assert.False(swglobals.gSecurityAllowEditTransactionsAlways)
    End Sub

    <Fact>
    Public Sub CurrentPayPeriodStart()
        Clear("system_settings")
        ' With no settings row, today is returned.
        Assert.Equal(Today, swglobals.CalculateCurrentPayPeriod())
        Exec("insert into system_settings (pay_period_start_dt, days_in_period) values ('" & Today.AddDays(-30).ToString("yyyy-MM-dd") & "', 14)")
        ' Periods of 14 days from 30 days ago start at -30, -16 and -2, so the current one began 2
        ' days ago.
        Assert.Equal(Today.AddDays(-2), swglobals.CalculateCurrentPayPeriod())
        ' On a period's first day, that day is the start.
        Exec("update system_settings set pay_period_start_dt = '" & Today.AddDays(-28).ToString("yyyy-MM-dd") & "'")
        ' From 28 days ago, starts fall at -28, -14 and 0, so today opens a period.
        Assert.Equal(Today, swglobals.CalculateCurrentPayPeriod())
        ' Before the first period starts, today is returned.
        Exec("update system_settings set pay_period_start_dt = '" & Today.AddDays(5).ToString("yyyy-MM-dd") & "'")
        Assert.Equal(Today, swglobals.CalculateCurrentPayPeriod())
    End Sub

    <Fact>
    Public Sub LicenceKeyStoredAndOverrideCodeRefused()
        Clear("license_info")
        Exec("insert into license_info (license_key) values ('old')")
        ' The apostrophe must reach the table unchanged.
        Assert.True(swglobals.UpdateLicense("it's-new"))
        Assert.Equal("it's-new", Scalar("select license_key from license_info"))
        Exec("delete from license_info")
        ' The Timer from CloseMessageBoxes lives only for this call and is disposed when the Using
        ' block ends.
        Using closer As Timer = WindowJobsTests.CloseMessageBoxes()
            Assert.False(swglobals.UpdateLicense("another"))
        End Using
        ' A wrong code and an empty code are both refused.
        Assert.False(swglobals.ValidSecurityOverride("1234", "not-code"))
        Assert.False(swglobals.ValidSecurityOverride("1234", ""))
    End Sub

End Class
