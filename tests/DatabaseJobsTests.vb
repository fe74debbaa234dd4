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
