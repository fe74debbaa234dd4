' Jobs that need neither the database nor the network.
Imports System.IO

''' <summary>
''' Each Fact calls shared swglobals members and checks their return values, ByRef outputs, a
''' temporary file or shared fields it assigns itself.
''' </summary>
Public Class PlainJobsTests

    <Fact>
    Public Sub NullSafeReadsAndQuoting()
        ' DBNull becomes an empty string, 0, Date.MinValue or False, and non-null values pass
        ' through; decNullToNegativeOne gives -1 so a missing decimal differs from a stored zero.
        Assert.Equal("", swglobals.sNullToEmpty(DBNull.Value))
        Assert.Equal("abc", swglobals.sNullToEmpty("abc"))
        Assert.Equal(0, swglobals.intNullToEmpty(DBNull.Value))
        Assert.Equal(7L, swglobals.bigintNullToEmpty(7L))
        Assert.Equal(Date.MinValue, swglobals.dtNullToEmpty(DBNull.Value))
        Assert.Equal(#3/1/2024#, swglobals.dtNullToEmpty(#3/1/2024#))
        Assert.Equal(3, swglobals.smallintNullToEmpty(CShort(3)))
        Assert.Equal(0D, swglobals.decNullToZero(DBNull.Value))
        Assert.Equal(-1D, swglobals.decNullToNegativeOne(DBNull.Value))
        Assert.False(swglobals.booleanNullToEmpty(DBNull.Value))
        ' The single quote is doubled so the name fits inside a quoted SQL literal.
        Assert.Equal("O''Neil", swglobals.FixQuotesForSql("O'Neil"))
    End Sub

    <Fact>
    Public Sub StaticListsEndWithTheirBlankEntry()
        ' The static slots are filled by this load, so it must run before slot 68 is read.
        swglobals.LoadComboBoxStaticValues()
        ' Slot 68: the status value set, with "Suspended" kept beside "Mistake".
        Dim statuses As swglobals.structComboBoxValues = swglobals.ComboBoxStaticValues(68)
        Assert.Equal(New String() {"Aborted", "Active", "Cancelled", "Completed", "Held", "Suspended", "Mistake", ""}, statuses.Description)
        Assert.Equal(-1L, statuses.nCodeValue(statuses.nCodeValue.Length - 1))
    End Sub

    <Fact>
    Public Sub MessageWords()
        ' The second argument is the high word: 3 * 65536 + 5 = 196613, which equals &H30005, so
        ' SplitInteger below takes it back apart into 5 and 3.
        Assert.Equal(196613, swglobals.MAKELONG(5, 3))
        Dim lo As Short, hi As Short
        swglobals.SplitInteger(&H30005, lo, hi)
        Assert.Equal(CShort(5), lo)
        Assert.Equal(CShort(3), hi)
    End Sub

    <Fact>
    Public Sub DemographicCoding()
        ' Five days before the 40th birthday the age is still 39; on the birthday itself it is 40.
        Assert.Equal("39", swglobals.CalcAge(#3/15/1980#, #3/10/2020#))
        Assert.Equal("40", swglobals.CalcAge(#3/15/1980#, #3/15/2020#))
        Assert.Equal("2028-9", swglobals.getRaceCode("Asian"))
        Assert.Equal("2131-1", swglobals.getRaceCode(""))
        ' getEthnicCode takes numbers or text; text it does not recognise gives an empty string.
        Assert.Equal("2135-2", swglobals.getEthnicCode(2))
        Assert.Equal("2186-5", swglobals.getEthnicCode(0))
        Assert.Equal("", swglobals.getEthnicCode("unknown"))
    End Sub

    <Fact>
    Public Sub HashFileInBase64AndHex()
        Dim source As String = Path.GetTempFileName()
        Dim hashFile As String = Path.GetTempFileName()
        File.WriteAllText(source, "abc")
        ' Mode 1 writes the digest of "abc" as Base64; mode 2 overwrites the same file with hex.
        Assert.True(swglobals.CreateHashFile(source, hashFile, 1))
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", File.ReadAllText(hashFile))
        Assert.True(swglobals.CreateHashFile(source, hashFile, 2))
        ' Hex drops each byte's leading zero.
        Assert.Equal("A9993E36476816ABA3E25717850C26C9CD0D89D", File.ReadAllText(hashFile))
    End Sub

    <Fact>
    Public Sub WorkingDaysSkipWeekends()
        ' Friday 2024-03-01 to Monday 2024-03-11: 6 working days.
        Assert.Equal(6, swglobals.WorkingDays(#3/1/2024#, #3/11/2024#))
        ' Six is one fewer than the seven weekdays counted with both ends, so one end is excluded;
        ' a reversed range gives 0, not a negative count.
        Assert.Equal(0, swglobals.WorkingDays(#3/11/2024#, #3/1/2024#))
    End Sub

    <Fact>
    Public Sub KioskTranslations()
        Dim spanish As New swglobals.TranslationItemStruct With {.LanguageId = 2, .EnglishString = "Name", .TranslationString = "Nombre"}
        Dim control As New swglobals.TranslationControlItemStruct With {.ControlId = 10, .TranslationArray = New ArrayList From {spanish}}
        swglobals.gLanguageTranslationsArray = New ArrayList From {control}
        swglobals.gOptionTypeTranslationsArray = New ArrayList From {control}
        ' Language 1 returns the item's EnglishString although that item is stored under language
        ' 2; a language with no item gives an empty string.
        Assert.Equal("Nombre", swglobals.GetControlLanguageTranslation(2, 10))
        Assert.Equal("Name", swglobals.GetControlLanguageTranslation(1, 10))
        Assert.Equal("", swglobals.GetControlLanguageTranslation(3, 10))
        ' The option-type list holds only control 10, so control 11 finds nothing.
        Assert.Equal("", swglobals.GetOptionTypesLanguageTranslation(2, 11))

        Dim instructions As New swglobals.InstructionsTranslationItem
        swglobals.gInstructionsTranslationsArray = New ArrayList From {New swglobals.TranslationItemStruct With {.LanguageId = 2, .KioskInstructions = instructions}}
        ' The stored KioskInstructions object itself comes back for language 2; for language 5,
        ' which has no entry, something else does.
        Assert.Same(instructions, swglobals.GetInstructionTranslationItem(2))
        Assert.NotSame(instructions, swglobals.GetInstructionTranslationItem(5))
    End Sub

End Class

Public Class CardPaymentTests

    <Fact>
    Public Sub CommandLinesCarryTheCredentialsAndAmount()
        Dim vault As String = swglobals.XC_ArchiveVaultAdd("user1", "pw1")
        Assert.StartsWith("/TRANSACTIONTYPE:ArchiveVaultAdd ", vault)
        Assert.Contains(" /USERID:user1 /PASSWORD:pw1 ", vault)
        ' The decimal 12.5 appears as 12.5 and the account alias comes last; the manual variant
        ' below builds the same kind of line with no /AMOUNT token.
        Dim purchase As String = swglobals.XC_PurchaseWithAlias(12.5D, "A77", "user1", "pw1", "clerk", "R1")
        Assert.Contains("/AMOUNT:12.5 /LOCKAMOUNT", purchase)
        Assert.Contains("/RECEIPT:R1 /LOCKRECEIPT /CLERK:clerk", purchase)
        Assert.EndsWith("/XCACCOUNTID:A77", purchase)
        Dim manual As String = swglobals.XC_ManualPurchaseWithAlias(12.5D, "A77", "user1", "pw1", "clerk", "R1")
        Assert.DoesNotContain("/AMOUNT", manual)
        Assert.EndsWith("/XCACCOUNTID:A77", manual)
        Assert.EndsWith("ab", swglobals.GenerateReceiptNumber("ab"))
    End Sub

    <Fact>
    Public Sub ResultParsersReadTheirElements()
        Dim result As String = "<XCResult><RESULT>SUCCESS</RESULT><DESCRIPTION>Approved</DESCRIPTION><XCACCOUNTID>XAW0001</XCACCOUNTID>" &
            "<APPROVALCODE>123456</APPROVALCODE><ACCOUNT>***1111</ACCOUNT><ACCOUNTTYPE>VISA</ACCOUNTTYPE>" &
            "<APPROVEDAMOUNT>12.50</APPROVEDAMOUNT><XCTRANSACTIONID>T9</XCTRANSACTIONID><BALANCE>0.00</BALANCE></XCResult>"
        Assert.Equal("SUCCESS", swglobals.GetResult(result))
        Assert.Equal("Approved", swglobals.GetDescription(result))
        Assert.Equal("XAW0001", swglobals.GetXcAccountId(result))
        Assert.Equal("123456", swglobals.GetXcApprovalCode(result))
        Assert.Equal("***1111", swglobals.GetAccount(result))
        Assert.Equal("VISA", swglobals.GetAccountType(result))
        ' Each getter returns the text between its tags unchanged, so 12.50 keeps both decimals.
        Assert.Equal("12.50", swglobals.GetApprovedAmount(result))
        Assert.Equal("T9", swglobals.GetXcTransationId(result))
        Assert.Equal("0.00", swglobals.GetBalance(result))
    End Sub

End Class
