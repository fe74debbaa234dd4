' Jobs that run SQL through dbHelper, against the SQL Server stand-in and the library's schema.

Public Class KeyTests

    <Fact>
    Public Sub NewKeysOnEmptyAndFilledTables()
        Clear("patient")
        ' On an empty table, GetKey returns 1 and GetMinKey returns -1, so new positive keys start
        ' at 1 and new negative keys start at -1.
        Assert.Equal(1, swglobals.GetKey("patient", "patient_id"))
        Assert.Equal(-1, swglobals.GetMinKey("patient", "patient_id"))
        Exec("insert into patient (patient_id, last_name, first_name) values (7, 'Doe', 'Jane')")
        Exec("insert into patient (patient_id, last_name, first_name) values (-3, 'Roe', 'Rick')")
        ' With rows 7 and -3 present, GetKey returns 8, one past the largest key, and GetMinKey
        ' returns -4, one below the smallest key.
        Assert.Equal(8, swglobals.GetKey("patient", "patient_id"))
        Assert.Equal(-4, swglobals.GetMinKey("patient", "patient_id"))
    End Sub

End Class

Public Class ComboBoxTests

    <Fact>
    Public Sub ListsComeFromTheirTablesAndEndBlank()
        Clear("providers", "insurance", "wf_categories")
        Exec("insert into wf_categories (wf_category_id, name) values (1, 'Oswestry Index')")
        Exec("insert into wf_categories (wf_category_id, name) values (2, 'Roland Morris')")
        Exec("insert into wf_categories (wf_category_id, name) values (3, 'Billing')")
        Exec("insert into providers (provider_id, last_name, first_name, status, seq_no) values (2, 'Smith', 'Ann', 'Active', 1)")
        Exec("insert into providers (provider_id, last_name, first_name, status, seq_no) values (3, 'Jones', 'Bo', 'Inactive', 2)")
        Exec("insert into insurance (insurance_id, name, state, address1, status) values (4, 'Acme', null, '1 Main St', 'Active')")
        ' Both flags are set before the load so that the lists don't depend on values an earlier
        ' test left in these globals.
        swglobals.gEnableMultiOffice = False
        swglobals.gbAdmin = False
        swglobals.LoadComboBoxValues()
        ' List 5 holds only the active provider, shown as "last, first". Jones is inactive and is
        ' left out. Each list checked here ends with a blank entry, and its code here is -1.
        Assert.Equal(New String() {"Smith, Ann", ""}, swglobals.ComboBoxValues(5).Description)
        Assert.Equal(New Long() {2, -1}, swglobals.ComboBoxValues(5).nCodeValue)
        ' List 7 is built as "name - state, address1". The null state comes out empty, which gives
        ' "Acme - , 1 Main St".
        Assert.Equal(New String() {"Acme - , 1 Main St", ""}, swglobals.ComboBoxValues(7).Description)
        ' List 26 holds the two index categories but not Billing, category 3, even though all
        ' three rows were inserted.
        Assert.Equal(New String() {"Oswestry Index", "Roland Morris", ""}, swglobals.ComboBoxValues(26).Description)
    End Sub

End Class

Public Class ClinicalTests

    <Fact>
    Public Sub NoKnownMedicationsPlaceholder()
        Clear("patient_medications")
        Const placeholder As String = "select status from patient_medications where patient_id = 5 and medication = 'No Known Medications'"
        ' With no medication rows for patient 5, the call adds an Active "No Known Medications"
        ' row, and that row gets medications_id 1.
        swglobals.FixNoKnowMedications(5)
        Assert.Equal("Active", Scalar(placeholder))
        Assert.Equal(1, Scalar("select medications_id from patient_medications where patient_id = 5"))
        Exec("insert into patient_medications (patient_id, medications_id, medication, status) values (5, 2, 'Ibuprofen', 'Active')")
        ' Once the patient has a real Active medication, a second call keeps the placeholder row
        ' but marks it InActive and gives it a closed_dt of 1/1/2000.
        swglobals.FixNoKnowMedications(5)
        Assert.Equal("InActive", Scalar(placeholder))
        Assert.Equal(#1/1/2000#, Scalar("select closed_dt from patient_medications where patient_id = 5 and medication = 'No Known Medications'"))
    End Sub

    <Fact>
    Public Sub AgeRuleMatchesOnlyPatientsInRange()
        Clear("clinical_decisions", "clinical_decisions_status", "clinical_decisions_conditions", "clinical_decisions_medications", "clinical_decisions_laboratory", "clinical_decisions_assign", "patient")
        ' Rule 3 matches patients aged 65 to 120. The patient born in 1940 falls inside that range
        ' and the one born in 2000 falls outside it.
        Exec("insert into clinical_decisions (decision_id, name, status, rule_type, age_condition, age_begin, age_end) values (3, 'Seniors', 'Active', 'Decision', 'Between', 65, 120)")
        Exec("insert into patient (patient_id, last_name, first_name, date_of_birth) values (1, 'Old', 'Al', '1/2/1940')")
        Exec("insert into patient (patient_id, last_name, first_name, date_of_birth) values (2, 'Young', 'Bea', '6/1/2000')")
        swglobals.gnCurrentPatientId = 2
        ' The result holds the matching decision ids as strings, so it is empty for patient 2 and
        ' is {"3"} for patient 1.
        Assert.Empty(swglobals.RunClinicalDecisions(2))
        ' Patient 1 is asked about while patient 2 is still on screen.
        Assert.Equal(New Object() {"3"}, swglobals.RunClinicalDecisions(1).ToArray())
        ' A match also leaves a status row for that patient and rule, with dismissed set to N.
        Assert.Equal("N", Scalar("select dismissed from clinical_decisions_status where patient_id = 1 and decision_id = 3"))
    End Sub

    <Fact>
    Public Sub DiagnosisAndDatedLabRules()
        Clear("clinical_decisions", "clinical_decisions_status", "clinical_decisions_conditions", "clinical_decisions_medications", "clinical_decisions_laboratory", "clinical_decisions_assign", "patient", "visits", "phys_exam_diagnosis", "diagnostic_codes", "patient_lab_results")
        Exec("insert into clinical_decisions (decision_id, status, rule_type) values (4, 'Active', 'Decision')")
        Exec("insert into clinical_decisions_conditions (decision_id, diagnosis_code_id) values (4, 12)")
        Exec("insert into clinical_decisions (decision_id, status, rule_type, include_dates, from_date, to_date) values (5, 'Active', 'Decision', 'Y', '1/1/2024', '12/31/2024')")
        Exec("insert into clinical_decisions_laboratory (decision_id, test_name, measure, value, and_or) values (5, 'A1C', '>', 7, 'OR')")
        Exec("insert into patient (patient_id, last_name) values (1, 'Doe')")
        Exec("insert into visits (visit_id, patient_id, visit_date) values (3, 1, '3/1/2024')")
        Exec("insert into diagnostic_codes (diagnostic_id, code) values (12, 'E11.9')")
        Exec("insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (3, 12)")
        Exec("insert into patient_lab_results (patient_id, test_name, test_result_value, numeric_result, test_date) values (1, 'A1C', '8.1', 'Y', '6/1/2024')")
        ' Rule 6: one lab test with no and_or, which the patient's result misses. Rule 7: a
        ' diagnosis of 2023, with no dates of its own after rule 5's 2024 range.
        Exec("insert into clinical_decisions (decision_id, status, rule_type) values (6, 'Active', 'Decision')")
        Exec("insert into clinical_decisions_laboratory (decision_id, test_name, measure, value) values (6, 'LDL', '>', 100)")
        Exec("insert into patient_lab_results (patient_id, test_name, test_result_value, numeric_result, test_date) values (1, 'LDL', '90', 'Y', '6/1/2024')")
        Exec("insert into clinical_decisions (decision_id, status, rule_type) values (7, 'Active', 'Decision')")
        Exec("insert into clinical_decisions_conditions (decision_id, diagnosis_code_id) values (7, 13)")
        Exec("insert into visits (visit_id, patient_id, visit_date) values (4, 1, '5/1/2023')")
        Exec("insert into diagnostic_codes (diagnostic_id, code) values (13, 'M54.5')")
        Exec("insert into phys_exam_diagnosis (visit_id, diagnostic_id) values (4, 13)")
        swglobals.gnCurrentPatientId = 1
        ' Rule 4 matches because diagnosis 12 is on visit 3. Rule 5 matches because an A1C of 8.1
        ' is above 7 and is dated inside its 2024 range. Rule 6 misses because an LDL of 90 is not
        ' above 100. Rule 7 matches because its 2023 diagnosis is not held to rule 5's dates. The
        ' result is therefore 4, 5 and 7.
        Assert.Equal(New Object() {"4", "5", "7"}, swglobals.RunClinicalDecisions(1).ToArray())
    End Sub

    <Fact>
    Public Sub ServerTimeAsHoursMinutesSeconds()
        ' The shared connections are opened here because this test clears no table, and Clear is
        ' what opens them in the other tests.
        Connect()
        swglobals.gTimeOffset = 0
        Dim serverTime As String = swglobals.GetServerTime()
        Assert.Matches("^\d\d:\d\d:\d\d$", serverTime)
        ' With gTimeOffset at 0, the returned time must be within 5 seconds of the local clock
        ' read the same way.
        Assert.True(Math.Abs((Date.Parse(serverTime) - Date.Parse(Now.ToString("HH:mm:ss"))).TotalSeconds) < 5)
    End Sub

End Class

Public Class BillingTests

    <Fact>
    Public Sub PaidClaimSettlesAndUnpaidStaysOpen()
        Clear("billing_settings", "patient_claims", "patient_claims_payments", "patient_payment_detail", "patient_claims_status")
        Exec("insert into patient_claims (claim_id, total_amt, status) values (1, 200, 'Open')")
        Exec("insert into patient_claims (claim_id, total_amt, status) values (2, 100, 'Open')")
        Exec("insert into patient_claims_payments (claim_id, payment_id) values (1, 10)")
        Exec("insert into patient_claims_payments (claim_id, payment_id) values (1, 11)")
        Exec("insert into patient_claims_payments (claim_id, payment_id) values (2, 12)")
        Exec("insert into patient_payment_detail (payment_id, ins_payments, ins_balance, pat_payments, pat_balance, adjust_writeoff, writeoff) values (10, 120, 0, 0, 0, 40, 0)")
        Exec("insert into patient_payment_detail (payment_id, ins_payments, ins_balance, pat_payments, pat_balance, adjust_writeoff, writeoff) values (11, 0, 0, 30, 0, 0, 10)")
        Exec("insert into patient_payment_detail (payment_id, ins_payments, ins_balance, pat_payments, pat_balance, adjust_writeoff, writeoff) values (12, 60, 25.5, 0, 14.5, 0, 0)")
        ' Claim 1: payments are 120 + 30 = 150 and write-offs are 40 + 10 = 50, which together
        ' cover the total of 200, so the claim is Settled and one Settled status row is logged.
        ' Claim 2: 100 − 60 leaves a balance of 40, which is its insurance balance of 25.5 plus
        ' its patient balance of 14.5, so it stays Open.
        swglobals.UpdateClaimBalances(1)
        swglobals.UpdateClaimBalances(2)
        Assert.Equal("Settled", Scalar("select status from patient_claims where claim_id = 1"))
        Assert.Equal(150D, CDec(Scalar("select payments from patient_claims where claim_id = 1")))
        Assert.Equal(1, Scalar("select count(*) from patient_claims_status where claim_id = 1 and status = 'Settled'"))
        Assert.Equal("Open", Scalar("select status from patient_claims where claim_id = 2"))
        Assert.Equal(40D, CDec(Scalar("select balance from patient_claims where claim_id = 2")))
        Assert.Equal(25.5D, CDec(Scalar("select ins_balance from patient_claims where claim_id = 2")))
    End Sub

    <Fact>
    Public Sub MembershipBillIsInsertedThenUpdated()
        Clear("patient_membership_bill")
        ' The arguments are membership id, bill id, amount as text, a date already quoted for SQL,
        ' account id, masked card, card type, status, amount, and a flag. With the flag at "N",
        ' next_bill_generated is left null.
        swglobals.SetMembershipBill("4", "9", "50.00", "'3/1/2024'", "X1", "***1111", "VISA", "Not Paid", 50D, "N")
        Assert.Equal(50D, CDec(Scalar("select amt_due from patient_membership_bill where patient_membership_bill_id = 9")))
        Assert.True(IsDBNull(Scalar("select next_bill_generated from patient_membership_bill where patient_membership_bill_id = 9")))
        Exec("insert into patient_membership_bill (patient_membership_bill_id, patient_membership_id, amt_due, status) values (10, 4, 20, 'Not Paid')")
        ' Bill 9 already exists, so this call updates that row in place. The row count stays at 2,
        ' and bill 10 keeps its amount of 20.
        swglobals.SetMembershipBill("4", "9", "75.25", "'4/1/2024'", "X2", "***2222", "MC", "Not Paid", 75.25D, "Y")
        Assert.Equal(2, Scalar("select count(*) from patient_membership_bill"))
        Assert.Equal(75.25D, CDec(Scalar("select amt_due from patient_membership_bill where patient_membership_bill_id = 9")))
        Assert.Equal(#4/1/2024#, Scalar("select date_due from patient_membership_bill where patient_membership_bill_id = 9"))
        Assert.Equal(20D, CDec(Scalar("select amt_due from patient_membership_bill where patient_membership_bill_id = 10")))
        Assert.Equal("X2", Scalar("select xc_account_id from patient_membership_bill where patient_membership_bill_id = 9"))
    End Sub

End Class

Public Class LicenceTests

    <Fact>
    Public Sub LicencePartsAndAWrongKeyRefused()
        Clear("providers", "offices", "license_info")
        Exec("insert into providers (provider_id, last_name, first_name) values (1, 'Smith', 'Ann')")
        Exec("insert into offices (office_id, name, address1) values (1, 'Main', '1 Main St')")
        Exec("insert into license_info (license_key) values ('not-a-key')")
        Dim first As String = "", last As String = "", address As String = "", key As String = "", server As String = ""
        ' The five arguments come back filled: first and last name from the provider, the office
        ' address, the stored key, and the machine name in upper case.
        swglobals.ObtainLicenseParts(first, last, address, key, server)
        Assert.Equal(New String() {"Ann", "Smith", "1 Main St", "not-a-key"}, {first, last, address, key})
        Assert.Equal(Environment.MachineName.ToUpperInvariant(), server)
        ' gbLicensed is cleared first so that a refusal is seen in the flag as well as in the
        ' return value.
        swglobals.gbLicensed = False
        Assert.False(swglobals.ValidateLicense(first, last, address, key, server))
        Assert.False(swglobals.gbLicensed)
    End Sub

End Class
