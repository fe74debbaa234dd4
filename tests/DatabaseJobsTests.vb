' Jobs that run SQL through dbHelper, against the SQL Server stand-in and the library's schema.

Public Class KeyTests

    <Fact>
    Public Sub J2_NewKeysOnEmptyAndFilledTables()
        Clear("patient")
        Assert.Equal(1, swglobals.GetKey("patient", "patient_id"))
        Assert.Equal(-1, swglobals.GetMinKey("patient", "patient_id"))
        Exec("insert into patient (patient_id, last_name, first_name) values (7, 'Doe', 'Jane')")
        Exec("insert into patient (patient_id, last_name, first_name) values (-3, 'Roe', 'Rick')")
        Assert.Equal(8, swglobals.GetKey("patient", "patient_id"))
        Assert.Equal(-4, swglobals.GetMinKey("patient", "patient_id"))
    End Sub

End Class

Public Class ComboBoxTests

    <Fact>
    Public Sub J3_ListsComeFromTheirTablesAndEndBlank()
        Clear("providers", "insurance")
        Exec("insert into providers (provider_id, last_name, first_name, status, seq_no) values (2, 'Smith', 'Ann', 'Active', 1)")
        Exec("insert into providers (provider_id, last_name, first_name, status, seq_no) values (3, 'Jones', 'Bo', 'Inactive', 2)")
        Exec("insert into insurance (insurance_id, name, state, address1, status) values (4, 'Acme', null, '1 Main St', 'Active')")
        swglobals.gEnableMultiOffice = False
        swglobals.gbAdmin = False
        swglobals.LoadComboBoxValues()
        Assert.Equal(New String() {"Smith, Ann", ""}, swglobals.ComboBoxValues(5).Description)
        Assert.Equal(New Long() {2, -1}, swglobals.ComboBoxValues(5).nCodeValue)
        Assert.Equal(New String() {"Acme - , 1 Main St", ""}, swglobals.ComboBoxValues(7).Description)
    End Sub

End Class
