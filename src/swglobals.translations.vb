' Shared helpers on swglobals that total a patient's charges, look up translated text in in-memory
' arrays, build medication and allergy text for a visit report, and pull single elements out of an
' XML transaction response. The database routines build SQL text and read it through
' dbHelper.ExecuteReader on gDBConnection1. The translation lookups only read
' gLanguageTranslationsArray, gOptionTypeTranslationsArray and gInstructionsTranslationsArray,
' which must already be filled; otherwise they return empty or default results. The report
' routines are gated by the gPrintMedications and gPrintAllergies settings. The XML getters each
' take the same response string and return the text of one element.
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.swdbhelper.dbHelper
Imports System.Text
Imports System.Environment
Imports Newtonsoft.Json
Imports System.IO
Imports System.Xml
Imports System.Net.Mail
Imports Chilkat
Imports System.IO.StringReader


Partial Public Class swglobals

	#Region " Global variables "
	#End Region

	#Region " Global enums "
	#End Region

	#Region " Shared Procedures "
	#Region " Shared Functions "


    ''' <summary>
    ''' Sums the gross charges on a patient's non-reversed, coded payment detail lines and hands the
    ''' sum back through CurrBal. Each line adds units times amt, plus tax when its code is taxable.
    ''' Payments, adjustments and write-offs are read but never enter the total. Example: units 2,
    ''' amt 50.00 and tax_rate 8 on a taxable code give tax Math.Round(2*50*0.08, 2) = 8.00, so the
    ''' line adds 108.00.
    ''' </summary>
    Public shared sub CalculatePatientCharges(PatientId As Integer, ByRef CurrBal As Decimal, CaseId As Integer, StartDt As String, _
                                        EndDt As String, IncludeFileToInsurance As Boolean)


        Dim Balance As Decimal = 0
        Dim Reader As SqlDataReader = Nothing
        Dim Units As Integer
        Dim Charge As Decimal
        Dim Pmts As Decimal
        Dim Adjs As Decimal
        Dim WOff As Decimal
        Dim TaxRate As Decimal
        Dim Tax As Decimal
        Dim Sql As String

		
        ' Of this select list, the loop reads only tax_rate, units, amt, ins_payments,
        ' adjust_writeoff, writeoff, taxable, original and returned.
        Sql = "select a.payment_dt, cpt_code, alternate_code, c.description, b.amt, b.units, a.payment_id, a.case_id, " & _
        "fee_profile_id, a.tax_rate, c.taxable, b.cpt_code_id, a.reversed, b.original, b.description payment_description, " & _
        "b.returned, a.payment_dt, b.unused_payment_amt, a.calc_level, b.pat_balance, " & _
        "b.ins_balance, b.ins_payments, b.adjust_writeoff, b.writeoff, a.claim_generated, " & _
        "b.pat_payments, b.pat_due_amt, b.ins_due_amt, a.membership_payment, " & _
        "a.patient_membership_bill_id "

		
        Sql += " from patient_payment a "
        Sql += " inner join patient_payment_detail b on a.payment_id = b.payment_id "
        ' The left join keeps detail lines whose code has no cpt_codes row; taxable then reads as
        ' empty, so they carry no tax. When IncludeFileToInsurance is set, the filter on
        ' c.file_to_insurance drops them, because a null never equals 'Y'.
        Sql += " left join cpt_codes c on b.cpt_code_id = c.cpt_code_id "

        ' reversed is null leaves out reversed payments, and cpt_code_id > 0 keeps only detail
        ' lines that carry a code.
        Sql += " where a.patient_id = " & PatientId.ToString & " and a.reversed is null and b.cpt_code_id > 0 "

        ' A CaseId of zero or less adds no case filter, so every case of the patient is counted.
        If CaseId > 0 Then
            Sql += " and a.case_id = " & CaseId.ToString & " "
        End If

        ' An empty date string leaves that end of the range open. Doubling any apostrophe keeps
        ' the value inside its SQL literal. Both bounds are inclusive.
        If Not StartDt = "" Then
            Sql += " and a.payment_dt >= '" & Replace(StartDt, "'", "''") & "' "
        End If

        If Not EndDt = "" Then
            Sql += " and a.payment_dt <= '" & Replace(EndDt, "'", "''") & "' "
        End If

        If IncludeFileToInsurance = True Then
            Sql += " and c.file_to_insurance ='Y' "
        End If

        ' The order does not change the sum.
        Sql += " order by a.payment_dt "

        Reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, Sql)

        ' The Finally closes the reader even if a conversion throws partway through the rows.
        Try
            While Reader.Read

                ' tax_rate is stored as a percentage; multiplying by 0.01 turns 7.5 into 0.075.
                TaxRate = decNullToZero(Reader("tax_rate")) * 0.01
                Units = intNullToEmpty(Reader("units"))
                ' A null amt reads as 0.
                Charge = decNullToZero(Reader("amt"))
                Pmts = decNullToZero(Reader("ins_payments"))
                Adjs = decNullToZero(Reader("adjust_writeoff"))
                WOff = decNullToZero(Reader("writeoff"))


                ' Tax is rounded to two decimals on each line before it is added, so the total can
                ' differ from rounding the tax once on the summed charges.
                If SNullToEmpty(Reader("taxable")) = "Y" Then
                    Tax = Math.Round(Units * Charge * TaxRate, 2)
                Else
                    Tax = 0.00
                End If

                ' A line counts only when original is 'Y' or empty/null and returned is not 'Y'. A
                ' line with original 'N', for instance, adds nothing.
                If SNullToEmpty(Reader("original")) = "Y" Or SNullToEmpty(Reader("original")) = "" Then
                    If SNullToEmpty(Reader("returned")) <> "Y" Then
                        Balance += Units * Charge + Tax
                    End If
                End If


            End While

        Finally
            Reader.Close()
        End Try

        ' CurrBal is overwritten, not added to, and is 0 when no rows match.
        CurrBal = Balance

      

    End Sub
	
	''' <summary>
	''' Finds the first entry in gLanguageTranslationsArray whose ControlId matches and searches
	''' only that entry. Language 1 takes the EnglishString of the first item in its
	''' TranslationArray. Any other language takes the TranslationString of the first item whose
	''' LanguageId matches. The result is "" when the control or language is not found, or when the
	''' array is empty.
	''' </summary>
	Public Shared Function GetControlLanguageTranslation(languageId as integer, controlId as integer) as string
		Dim returnValue as string = ""
		
		Dim translationStruct as TranslationControlItemStruct
		Dim translationStringStruct as TranslationItemStruct
		For each translationStruct in gLanguageTranslationsArray
			If translationStruct.ControlId = controlId then
				For each translationStringStruct in translationStruct.TranslationArray
					If languageId = 1 then
						returnValue = translationStringStruct.EnglishString
						Exit For
					Else
						If translationStringStruct.LanguageId = languageId then
							returnValue = translationStringStruct.TranslationString
							Exit For
						End If
					End If
				Next
				' Leaves after the first matching control even if it had no text for the language,
				' so a later entry with the same ControlId is never consulted.
				Exit For
			End If
		Next
		
		return returnValue
	End Function
	
	''' <summary>
	''' Same lookup as GetControlLanguageTranslation, but over gOptionTypeTranslationsArray, with
	''' optionTypeId matched against ControlId.
	''' </summary>
	Public Shared Function GetOptionTypesLanguageTranslation(languageId as integer, optionTypeId as integer) as string
		Dim returnValue as string = ""
		
		Dim translationStruct as TranslationControlItemStruct
		Dim translationStringStruct as TranslationItemStruct
		For each translationStruct in gOptionTypeTranslationsArray
			If translationStruct.ControlId = optionTypeId then
				For each translationStringStruct in translationStruct.TranslationArray
					If languageId = 1 then
						returnValue = translationStringStruct.EnglishString
						Exit For
					Else
						If translationStringStruct.LanguageId = languageId then
							returnValue = translationStringStruct.TranslationString
							Exit For
						End If
					End If
				Next
				Exit For
			End If
		Next
		
		return returnValue
	End Function
	
	''' <summary>
	''' Returns the KioskInstructions of the first entry whose LanguageId matches. Unlike the two
	''' lookups above, language 1 gets no special case here. Without a match, the newly constructed
	''' InstructionsTranslationItem is returned rather than Nothing.
	''' </summary>
	Public Shared Function GetInstructionTranslationItem(languageId as integer) as InstructionsTranslationItem
		Dim returnValue as New InstructionsTranslationItem
		
		Dim translationStruct as TranslationItemStruct
		For each translationStruct in gInstructionsTranslationsArray
			If translationStruct.LanguageId = languageId then
				returnValue = translationStruct.KioskInstructions
				Exit For
			End If
		Next
		
		return returnValue
	End Function

    ''' <summary>
    ''' Builds the medication text for a visit report, with items joined by " \par ". RptType "Exam"
    ''' lists medications active on the visit date. Any other RptType lists only medications started
    ''' or stopped on that date, prefixed "Added:" or "Stopped:". An exception ends the work quietly
    ''' and returns whatever text was built so far.
    ''' </summary>
    Public Shared Function GetMedications(ByVal PatientId As Integer, ByVal visitId As Integer, ByVal RptType As String) As String
        Dim Sql As String
        Dim Reader As SqlDataReader = Nothing

        Dim VisitDate As Date

        Dim med_str As String = ""

        ' An empty setting prints nothing, "Soap Notes" suppresses Exam output, and "Narratives"
        ' suppresses SOAP output. For example, "Narratives" with RptType "Exam" goes on, and any
        ' other setting allows both report types.
        If gPrintMedications = "" Or (gPrintMedications = "Soap Notes" And RptType = "Exam") Or (gPrintMedications = "Narratives" And RptType = "SOAP") Then
            Return ""
        End If


        Try

            ' If no visit row matches, VisitDate keeps the default Date value, and every date
            ' comparison below uses that value.
            Sql = "select visit_date from visits where patient_id = " & PatientId.ToString & " and visit_id = " & visitId.ToString
            Reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, Sql)
            If Reader.Read Then
                VisitDate = dtNullToEmpty(Reader(0))
            End If
            Reader.Close()

            Sql = "SELECT ndc_code, fdb_code,status,medication,generic_name,form,route,effective_dt, closed_dt, " & _
                    "frequency, strength_value, strength_unit, dose,dose_unit " & _
                    "FROM patient_medications p_meds " & _
                    "WHERE medication <> 'No Known Medications' and patient_id = " & PatientId.ToString

            ' The four OR branches keep a medication when both dates are null, when it is only
            ' closed on or after the visit, when it is only effective on or before the visit, or
            ' when the visit lies between the two dates. Example: effective after the visit with
            ' closed null is left out.
            If RptType = "Exam" Then
                Sql = Sql & "AND ( "
                Sql = Sql & " (effective_dt is null and closed_dt is null) "
                ' ToString("u").Substring(0, 10) takes the yyyy-MM-dd part of the universal
                ' sortable pattern, so only the calendar day is compared.
                Sql = Sql & " OR (effective_dt is null and closed_dt >= '" & VisitDate.ToString("u").Substring(0, 10) & "')"
                Sql = Sql & " OR (effective_dt <= '" & VisitDate.ToString("u").Substring(0, 10) & "' and closed_dt is null)"
                Sql = Sql & " OR ('" & VisitDate.ToString("u").Substring(0, 10) & "' between effective_dt and closed_dt) "
                Sql = Sql & " ) "
                Sql = Sql & "Order by effective_dt ASC"
            Else
                Sql = Sql & " and (effective_dt = '" & VisitDate.ToString("u").Substring(0, 10) & "' or closed_dt = '" & VisitDate.ToString("u").Substring(0, 10) & "')"
            End If


            Reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, Sql)

            While Reader.Read

                If RptType = "Exam" Then
                    If med_str = "" Then
                        med_str = SNullToEmpty(Reader("medication"))
                    Else
                        med_str = med_str & " \par " & SNullToEmpty(Reader("medication"))
                    End If
                Else
                    ' Columns 7 and 8 are effective_dt and closed_dt by their position in the
                    ' select list above, so reordering that list breaks these checks.
                    If Not Reader.IsDBNull(7) Then

                        ' Comparing the yyyy-MM-dd strings ignores time of day. A medication with
                        ' both dates on the visit day produces both an Added and a Stopped line.
                        If VisitDate.ToString("u").Substring(0, 10) = DtNullToEmpty(Reader(7)).ToString("u").Substring(0, 10) Then
                            If med_str = "" Then
                                med_str = "Added: " & SNullToEmpty(Reader("medication"))
                            Else
                                med_str = med_str & " \par Added: " & SNullToEmpty(Reader("medication"))
                            End If
                        End If

                    End If

                    If Not Reader.IsDBNull(8) Then

                        If VisitDate.ToString("u").Substring(0, 10) = DtNullToEmpty(Reader(8)).ToString("u").Substring(0, 10) Then
                            If med_str = "" Then
                                med_str = "Stopped: " & SNullToEmpty(Reader("medication"))
                            Else
                                med_str = med_str & " \par Stopped: " & SNullToEmpty(Reader("medication"))
                            End If
                        End If

                    End If
                End If

            End While

            Reader.Close()

        Catch ex As Exception

        Finally
            ' Covers the exception path; on the normal path the reader is already closed, so
            ' IsClosed skips a second Close.
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
        End Try

        Return med_str

    End Function

    ''' <summary>
    ''' Same flow as GetMedications, but over patient_medication_allergy and gated by
    ''' gPrintAllergies. Each item appends ", Reaction: " and the reaction when one is recorded.
    ''' </summary>
    Public Shared Function GetAllergies(ByVal PatientId As Integer, ByVal visitId As Integer, ByVal RptType As String) As String
        Dim Sql As String
        Dim Reader As SqlDataReader = Nothing

        Dim VisitDate As Date

        Dim med_str As String = ""

        If gPrintAllergies = "" Or (gPrintAllergies = "Soap Notes" And RptType = "Exam") Or (gPrintAllergies = "Narratives" And RptType = "SOAP") Then
            Return ""
        End If


        Try

            Sql = "select visit_date from visits where patient_id = " & PatientId.ToString & " and visit_id = " & visitId.ToString
            Reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, Sql)
            If Reader.Read Then
                VisitDate = dtNullToEmpty(Reader(0))
            End If
            Reader.Close()

            Sql = "SELECT pMA.reaction, pMA.effective_dt,pMA.closed_dt,pMA.medication,pMA.status,pMA.snomed_code, pMA.fdb_code, " & _
                    "pMA.fdb_group_code, pMA.ndc_code " & _
                    "FROM patient_medication_allergy pMA"

            Sql += " WHERE patient_id = " & PatientId.ToString

            If RptType = "Exam" Then
                Sql = Sql & "AND ( "
                Sql = Sql & " (effective_dt is null and closed_dt is null) "
                Sql = Sql & " OR (effective_dt is null and closed_dt >= '" & VisitDate.ToString("u").Substring(0, 10) & "')"
                Sql = Sql & " OR (effective_dt <= '" & VisitDate.ToString("u").Substring(0, 10) & "' and closed_dt is null)"
                Sql = Sql & " OR ('" & VisitDate.ToString("u").Substring(0, 10) & "' between effective_dt and closed_dt) "
                ' The Exam list also leaves out rows whose medication is 'knda' with status
                ' 'InActive'.
                Sql = Sql & " ) and not (medication = 'knda' and status = 'InActive')"
                Sql = Sql & "Order by effective_dt ASC"
            Else
                Sql = Sql & " and (effective_dt = '" & VisitDate.ToString("u").Substring(0, 10) & "' or closed_dt = '" & VisitDate.ToString("u").Substring(0, 10) & "')"
            End If

            Reader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, Sql)

            While Reader.Read

                If RptType = "Exam" Then
                    If med_str = "" Then
                        med_str = SNullToEmpty(Reader("medication"))
                        If SNullToEmpty(Reader("reaction")) <> "" Then
                            med_str = med_str & ", Reaction: " & SNullToEmpty(Reader("reaction"))
                        End If
                    Else
                        med_str = med_str & " \par " & SNullToEmpty(Reader("medication"))
                        If SNullToEmpty(Reader("reaction")) <> "" Then
                            med_str = med_str & ", Reaction: " & SNullToEmpty(Reader("reaction"))
                        End If
                    End If
                Else
                    ' Here indexes 1 and 2 are effective_dt and closed_dt in this select list, not
                    ' the 7 and 8 used in GetMedications.
                    If Not Reader.IsDBNull(1) Then

                        If VisitDate.ToString("u").Substring(0, 10) = DtNullToEmpty(Reader(1)).ToString("u").Substring(0, 10) Then
                            If med_str = "" Then
                                med_str = "Added: " & SNullToEmpty(Reader("medication"))
                                If SNullToEmpty(Reader("reaction")) <> "" Then
                                    med_str = med_str & ", Reaction: " & SNullToEmpty(Reader("reaction"))
                                End If
                            Else
                                med_str = med_str & " \par Added: " & SNullToEmpty(Reader("medication"))
                                If SNullToEmpty(Reader("reaction")) <> "" Then
                                    med_str = med_str & ", Reaction: " & SNullToEmpty(Reader("reaction"))
                                End If
                            End If
                        End If

                    End If

                    If Not Reader.IsDBNull(2) Then

                        If VisitDate.ToString("u").Substring(0, 10) = DtNullToEmpty(Reader(2)).ToString("u").Substring(0, 10) Then
                            If med_str = "" Then
                                med_str = "Stopped: " & SNullToEmpty(Reader("medication"))
                                If SNullToEmpty(Reader("reaction")) <> "" Then
                                    med_str = med_str & ", Reaction: " & SNullToEmpty(Reader("reaction"))
                                End If
                            Else
                                med_str = med_str & " \par Stopped: " & SNullToEmpty(Reader("medication"))
                                If SNullToEmpty(Reader("reaction")) <> "" Then
                                    med_str = med_str & ", Reaction: " & SNullToEmpty(Reader("reaction"))
                                End If
                            End If
                        End If

                    End If
                End If

            End While

            Reader.Close()

        Catch ex As Exception

        Finally
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
        End Try

        Return med_str

    End Function
    ''' <summary>
    ''' Returns the text of the first element named exactly XCACCOUNTID in the XML string, with
    ''' newlines removed. ReadToFollowing matches the name case-sensitively in document order. If no
    ''' such element exists, ReadElementContentAsString throws because the reader is not on an
    ''' element; malformed XML throws too. Either way the user sees a message box and gets "".
    ''' </summary>
    Public Shared Function GetXcAccountId(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("XCACCOUNTID")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            ' Removes the newline AppendLine added, along with any such newline inside the value itself.
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting xc account id.")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' Same extraction as GetXcAccountId, for the first APPROVALCODE element; it returns "" with a
    ''' message box on failure.
    ''' </summary>
    Public Shared Function GetXcApprovalCode(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("APPROVALCODE")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting approval code.")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' Because the name must match exactly, ACCOUNT does not match ACCOUNTTYPE or XCACCOUNTID. Only
    ''' the first element named ACCOUNT is read.
    ''' </summary>
    Public Shared Function GetAccount(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("ACCOUNT")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting account number.")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' Same extraction for the first ACCOUNTTYPE element; a missing element shows a message box and
    ''' gives "".
    ''' </summary>
    Public Shared Function GetAccountType(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("ACCOUNTTYPE")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting account type.")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' The approved amount comes back as the raw element text, not a number, so the caller must
    ''' parse it.
    ''' </summary>
    Public Shared Function GetApprovedAmount(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("APPROVEDAMOUNT")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting approved amount.")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' Same extraction for the first XCTRANSACTIONID element, with newlines stripped.
    ''' </summary>
    Public Shared Function GetXcTransationId(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("XCTRANSACTIONID")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting xc transaction id.")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' Returns the RESULT element text unchanged, so callers comparing it to a status word depend
    ''' on its exact case and spelling.
    ''' </summary>
    Public Shared Function GetResult(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("RESULT")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch
            MsgBox("Error on getting result of transaction (SUCCESS or DECLINE).")

            Return outputValue
        End Try
        Return outputValue
    End Function
    ''' <summary>
    ''' Same extraction for the first DESCRIPTION element, except that a failure shows no message
    ''' box and simply returns "".
    ''' </summary>
    Public Shared Function GetDescription(result As String) As String
        Dim outputValue As String = ""
        Try

            Dim reader As XmlReader = XmlReader.Create(New StringReader(result))
            Dim returnValue As StringBuilder = New StringBuilder()
            reader.ReadToFollowing("DESCRIPTION")
            returnValue.AppendLine(reader.ReadElementContentAsString())
            outputValue = returnValue.ToString()
            outputValue = Replace(outputValue, Environment.NewLine, "")
            reader = XmlReader.Create(New StringReader(result))
        Catch

            Return outputValue
        End Try
        Return outputValue
    End Function

#End Region ' Shared Functions
#End Region ' Shared Procedures
End Class
