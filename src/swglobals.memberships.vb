' Supports payment and membership billing. It builds slash-switch argument strings for payment
' transactions, reads a balance out of an XML result, creates and chains membership bills, sums
' what is due, counts appointments in a date window and loads permission flags into shared
' globals. All database work uses the shared connection gDBConnection1. Reads go through
' dbHelper.ExecuteReader, while bill writes go through ExecuteMembershipBillCommand with
' parameters. GenerateNextMembershipBill joins the billing steps: it reads one bill, gets the next
' due date from CalculateNextPaymentDate, writes the new bill with InsertMembershipBill, then
' marks the source bill and moves the membership's payment dates.
Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper

Partial Public Class swglobals

#Region "Transaction & Invoicing Functions"
	''' <summary>
	''' Returns the text of the first BALANCE element found anywhere in the XML string, or an empty
	''' string when anything fails. If there is no BALANCE element, ReadToFollowing leaves the
	''' reader at the end, the content read throws, and the Catch shows the message box.
	''' </summary>
	Public Shared Function GetBalance(ByVal result As String) As String
		GetBalance = ""

		Try
			Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(result))
			Dim aSb As New System.Text.StringBuilder

			' ReadToFollowing finds the element at any depth, so a BALANCE nested under any parent
			' matches, and only the first one counts.
			reader.ReadToFollowing("BALANCE")
			aSb.AppendLine(reader.ReadElementContentAsString())

			GetBalance = aSb.ToString()

			' AppendLine added a trailing newline, and this removes it along with any newline inside the
			' value.
			GetBalance = Replace(GetBalance, Environment.NewLine, "")

			reader = System.Xml.XmlReader.Create(New System.IO.StringReader(result))
		Catch
			MsgBox("Error on getting balance of transaction (SUCCESS or DECLINE).")
		End Try
	End Function

	''' <summary>
	''' Loads a case's accident date and also stores it in gCurrentAccidentDate. If case_id is zero
	''' or negative, or no row matches, it returns the default Date and leaves the global unchanged.
	''' </summary>
	Public Shared Function GetCurrentAccidentDate(ByVal case_id As Integer) As Date
		Dim cDateOfAccident As Date

		If case_id > 0 Then
			Dim sSQL As String = "SELECT accident_dt FROM cases WHERE case_id = " & case_id.ToString
			Dim Reader As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
			' case_id is the key, so at most one row is expected. If more came back, the last row
			' read would win for both the return value and the global.
			Do While Reader.Read
				cDateOfAccident = dtNullToEmpty(Reader.Item("accident_dt"))
				gCurrentAccidentDate = cDateOfAccident
			Loop
			Reader.Close()
		End If

		Return cDateOfAccident
	End Function

	''' <summary>
	''' Builds the switch string for an ArchiveVaultAdd transaction. The result goes to a fixed temp
	''' file path, with /XMLRESULTFILE requesting XML output. User and password are placed into the
	''' string exactly as given.
	''' </summary>
	Public Shared Function XC_ArchiveVaultAdd(ByVal user As String, ByVal password As String) As String
		XC_ArchiveVaultAdd = "/TRANSACTIONTYPE:ArchiveVaultAdd /LOCKTRANTYPE /STAYONTOP /SMARTAUTOPROCESS /AUTOCLOSE /HIDEMAINMENU /SMALLWINDOW /TOOLBAREXITBUTTON /USERID:" & user & " /PASSWORD:" & password & " /RESULTFILE:C:\Users\appuser\AppData\Local\Temp\ResultFile.txt /XMLRESULTFILE"
	End Function

	''' <summary>
	''' Builds the switch string for a locked-amount purchase against a stored account alias
	''' (xcAccountId), with auto-processing and /RECURRING. total.ToString follows the current
	''' culture, so the decimal separator depends on the machine's settings. timeStamp becomes the
	''' locked receipt value, usually the output of GenerateReceiptNumber.
	''' </summary>
	Public Shared Function XC_PurchaseWithAlias(ByVal total As Decimal, ByVal xcAccountId As String,
													   ByVal user As String, ByVal password As String,
													   ByVal clerk As String, ByVal timeStamp As String) As String
		XC_PurchaseWithAlias = "/TRANSACTIONTYPE:Purchase /LOCKTRANTYPE /AMOUNT:" & total.ToString & " /LOCKAMOUNT /USERID:" & user & " /PASSWORD:" & password & " /RECEIPT:" & timeStamp.ToString & " /LOCKRECEIPT /CLERK:" & clerk & " /LOCKCLERK /STAYONTOP /AUTOPROCESS /SMARTAUTOPROCESS /AUTOCLOSE /HIDEMAINMENU /SMALLWINDOW /TOOLBAREXITBUTTON /EXITWITHESCAPEKEY /RECURRING /NORESULTDIALOG /XMLRESULTFILE /XCACCOUNTID:" & xcAccountId
	End Function

	''' <summary>
	''' Differs from XC_PurchaseWithAlias in that no /AMOUNT switch is written, so total does not
	''' reach the string. It also leaves out /AUTOPROCESS, /SMARTAUTOPROCESS and /RECURRING, and
	''' keeps the same locked receipt, clerk and account alias.
	''' </summary>
	Public Shared Function XC_ManualPurchaseWithAlias(ByVal total As Decimal, ByVal xcAccountId As String,
													   ByVal user As String, ByVal password As String,
													   ByVal clerk As String, ByVal timeStamp As String) As String
		XC_ManualPurchaseWithAlias = "/TRANSACTIONTYPE:Purchase /LOCKTRANTYPE /USERID:" & user & " /PASSWORD:" & password & " /RECEIPT:" & timeStamp.ToString & " /LOCKRECEIPT /CLERK:" & clerk & " /LOCKCLERK /STAYONTOP /AUTOCLOSE /HIDEMAINMENU /SMALLWINDOW /TOOLBAREXITBUTTON /EXITWITHESCAPEKEY /NORESULTDIALOG /XMLRESULTFILE /XCACCOUNTID:" & xcAccountId
	End Function

	''' <summary>
	''' Reads the user for the single xcharge_account row with id 1. If that row is missing, the
	''' result stays an empty string. XC_GetPassword follows the same pattern for the password
	''' column.
	''' </summary>
	Public Shared Function XC_GetUserID() As String
		XC_GetUserID = ""
		Dim sSQL As String = "SELECT xc_user FROM xcharge_account WHERE xcharge_account_id = 1"
		Dim drData As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
		Do While drData.Read
			XC_GetUserID = sNullToEmpty(drData.Item("xc_user"))
		Loop
		drData.Close()
	End Function

	Public Shared Function XC_GetPassword() As String
		XC_GetPassword = ""
		Dim sSQL As String = "SELECT xc_password FROM xcharge_account WHERE xcharge_account_id = 1"
		Dim drData As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
		Do While drData.Read
			XC_GetPassword = sNullToEmpty(drData.Item("xc_password"))
		Loop
		drData.Close()
	End Function

	''' <summary>
	''' Builds a receipt number from the current time plus the clerk. For example, at 14:05:09.123
	''' the parts are "14:05:09.1230000", then "123", "9", "5" and "14", then the clerk text. Each
	''' Date.Now call reads the clock separately, so the parts can come from slightly different
	''' instants.
	''' </summary>
	Public Shared Function GenerateReceiptNumber(ByVal clerk As String) As String
		GenerateReceiptNumber = Date.Now.TimeOfDay.ToString & Date.Now.Millisecond.ToString & Date.Now.Second.ToString & Date.Now.Minute.ToString & Date.Now.Hour.ToString & clerk
	End Function

#End Region

#Region "Membership"
	''' <summary>
	''' Writes a bill as an insert-or-update. If the bill already exists, only amt_due, date_due,
	''' the account fields and amt_due_next change, and only while its status is 'Not Paid'.
	''' Otherwise the UPDATE matches nothing. Status and next_bill_generated are written only when a
	''' new row is inserted.
	''' </summary>
	Public Shared Sub SetMembershipBill(ByVal PatMembershipId As String, ByVal PatMembershipBillId As String, ByVal balance As String, ByVal nextPay As String, ByVal xcaccountId As String, ByVal account As String, ByVal accounttype As String, ByVal payStatus As String, ByVal amt_due_next As Decimal, ByVal next_bill_generated As String)
		Dim nextBillGenerated As Object = DBNull.Value
		' Only an exact "Y" is stored. Any other value, including "N" or Nothing, is written as
		' database NULL.
		If next_bill_generated = "Y" Then
			nextBillGenerated = "Y"
		End If
		Dim sSQL As String = "IF EXISTS (SELECT * FROM patient_membership_bill WHERE patient_membership_id = @patient_membership_id and patient_membership_bill_id = @patient_membership_bill_id) " & _
							"BEGIN " & _
							"UPDATE patient_membership_bill SET amt_due = @amt_due, date_due = @date_due, xc_account_id = @xc_account_id, account = @account, account_type = @account_type, amt_due_next = @amt_due_next WHERE status = 'Not Paid' AND patient_membership_id = @patient_membership_id and patient_membership_bill_id = @patient_membership_bill_id" & _
							" END " & _
							"ELSE " & _
							"BEGIN " & _
							"INSERT INTO patient_membership_bill(patient_membership_bill_id, patient_membership_id, amt_due, date_due, status, xc_account_id, account, account_type, amt_due_next, next_bill_generated) VALUES(@patient_membership_bill_id, @patient_membership_id, @amt_due, @date_due, @status, @xc_account_id, @account, @account_type, @amt_due_next, @next_bill_generated)" & _
							" END "
		' The id, amount and date arguments are SQL-literal style strings, so they pass through
		' SqlLiteralValue. The text arguments use If(x, "") so that Nothing becomes an empty
		' string rather than a missing parameter value.
		ExecuteMembershipBillCommand(sSQL, _
			New SqlParameter("@patient_membership_bill_id", SqlLiteralValue(PatMembershipBillId)), _
			New SqlParameter("@patient_membership_id", SqlLiteralValue(PatMembershipId)), _
			New SqlParameter("@amt_due", SqlLiteralValue(balance)), _
			New SqlParameter("@date_due", SqlLiteralValue(nextPay)), _
			New SqlParameter("@status", If(payStatus, "")), _
			New SqlParameter("@xc_account_id", If(xcaccountId, "")), _
			New SqlParameter("@account", If(account, "")), _
			New SqlParameter("@account_type", If(accounttype, "")), _
			New SqlParameter("@amt_due_next", amt_due_next), _
			New SqlParameter("@next_bill_generated", nextBillGenerated))
	End Sub

	''' <summary>
	''' Turns a value written as a SQL literal into a plain parameter value. Nothing or "null"
	''' (trimmed, any case) gives DBNull. A quoted value loses its outer quotes and has doubled
	''' quotes collapsed, so "'O''Neil'" gives O'Neil. Anything else is returned trimmed as text for
	''' the server to convert.
	''' </summary>
	Private Shared Function SqlLiteralValue(ByVal literal As String) As Object
		If literal Is Nothing OrElse String.Equals(literal.Trim(), "null", StringComparison.OrdinalIgnoreCase) Then
			Return DBNull.Value
		End If
		Dim text As String = literal.Trim()
		' The length check keeps a lone "'" from counting as both opening and closing quote. It is
		' returned unchanged.
		If text.Length >= 2 AndAlso text.StartsWith("'") AndAlso text.EndsWith("'") Then
			Return text.Substring(1, text.Length - 2).Replace("''", "'")
		End If
		Return text
	End Function

	''' <summary>
	''' Opens gDBConnection1 only when it is not already open, and closes it only when this call
	''' opened it. A caller's open connection therefore stays open. The Finally block ensures that a
	''' connection opened here is closed even when the command throws.
	''' </summary>
	Private Shared Sub ExecuteMembershipBillCommand(ByVal sSQL As String, ByVal ParamArray parameters As SqlParameter())
		Dim mustClose As Boolean = gDBConnection1.State <> ConnectionState.Open
		If mustClose Then gDBConnection1.Open()
		Try
			Using cmd As New SqlCommand(sSQL, gDBConnection1)
				cmd.CommandType = CommandType.Text
				cmd.Parameters.AddRange(parameters)
				cmd.ExecuteNonQuery()
			End Using
		Finally
			If mustClose Then gDBConnection1.Close()
		End Try
	End Sub

	''' <summary>
	''' Plain insert with a caller-supplied bill id, used by GenerateNextMembershipBill after it
	''' gets a key from GetKey. Parameters are handled the same way as in SetMembershipBill.
	''' </summary>
	Public Shared Sub InsertMembershipBill(ByVal PatMembershipId As String, ByVal key As String, ByVal balance As String, ByVal nextPay As String, ByVal xcaccountId As String, ByVal account As String, ByVal accounttype As String, ByVal payStatus As String, ByVal amt_due_next As Decimal, ByVal next_bill_generated As String)
		Dim nextBillGenerated As Object = DBNull.Value
		If next_bill_generated = "Y" Then
			nextBillGenerated = "Y"
		End If

		Dim sSQL As String = "INSERT INTO patient_membership_bill(patient_membership_bill_id, patient_membership_id, amt_due, date_due, status, xc_account_id, account, account_type, amt_due_next, next_bill_generated) VALUES(@patient_membership_bill_id, @patient_membership_id, @amt_due, @date_due, @status, @xc_account_id, @account, @account_type, @amt_due_next, @next_bill_generated)"

		ExecuteMembershipBillCommand(sSQL, _
			New SqlParameter("@patient_membership_bill_id", SqlLiteralValue(key)), _
			New SqlParameter("@patient_membership_id", SqlLiteralValue(PatMembershipId)), _
			New SqlParameter("@amt_due", SqlLiteralValue(balance)), _
			New SqlParameter("@date_due", SqlLiteralValue(nextPay)), _
			New SqlParameter("@status", If(payStatus, "")), _
			New SqlParameter("@xc_account_id", If(xcaccountId, "")), _
			New SqlParameter("@account", If(account, "")), _
			New SqlParameter("@account_type", If(accounttype, "")), _
			New SqlParameter("@amt_due_next", amt_due_next), _
			New SqlParameter("@next_bill_generated", nextBillGenerated))
	End Sub

	''' <summary>
	''' Creates the bill that follows an existing one and returns the new bill id, or 0 when no bill
	''' is made. When PatientMembershipBillId is 0 or less, the bill columns are not selected,
	''' date_due keeps its default value, and the method always returns 0.
	''' </summary>
	Public Shared Function GenerateNextMembershipBill(ByVal PatientId As Integer, ByVal PatientMembershipId As Integer, ByVal PatientMembershipBillId As Integer) As Integer
		Dim sSQL As String
		Dim second_xc_id As String = ""
		Dim second_xc_acct As String = ""
		Dim second_xc_type As String = ""
		Dim billed_every_no As Integer
		Dim billed_every_period As String = ""
		Dim date_due As Date
		Dim amt_due_next As Decimal
		Dim next_bill_generated As String = ""
		Dim key As Integer
		Dim month_recurrency As String = ""
		Dim price As Decimal
		Dim discount As Decimal = 0
		Dim next_payment_dt As Date
		Dim start_dt As Date
		Dim stop_dt As Date

		sSQL = "select price, next_payment_dt, start_dt, stop_dt, billed_every_no, billed_every_period, month_recurrency, discount "
		' The bill table is joined and its columns selected only when a source bill id is given.
		' The same condition guards those column reads below.
		If PatientMembershipBillId > 0 Then
			sSQL = sSQL & " ,date_due, amt_due_next, next_bill_generated, c.xc_account_id, c.account, c.account_type "
		End If
		sSQL = sSQL & " from patient_membership a, membership b "
		If PatientMembershipBillId > 0 Then
			sSQL = sSQL & ", patient_membership_bill c "
		End If
		sSQL = sSQL & " where patient_id = " & PatientId.ToString & " and a.patient_membership_id = " & PatientMembershipId.ToString
		sSQL = sSQL & " and a.membership_id = b.membership_id "
		If PatientMembershipBillId > 0 Then
			sSQL = sSQL & " and a.patient_membership_id = c.patient_membership_id and c.patient_membership_bill_id = " & PatientMembershipBillId.ToString
		End If
		Dim oReader As SqlClient.SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
		' Only the first joined row is used.
		If oReader.Read Then
			price = decNullToZero(oReader("price"))
			next_payment_dt = dtNullToEmpty(oReader("next_payment_dt"))
			start_dt = dtNullToEmpty(oReader("start_dt"))
			stop_dt = dtNullToEmpty(oReader("stop_dt"))
			billed_every_no = intNullToEmpty(oReader("billed_every_no"))
			billed_every_period = sNullToEmpty(oReader("billed_every_period"))
			month_recurrency = sNullToEmpty(oReader("month_recurrency"))
			discount = decNullToZero(oReader("discount"))
			If PatientMembershipBillId > 0 Then
				date_due = dtNullToEmpty(oReader("date_due"))
				amt_due_next = decNullToZero(oReader("amt_due_next"))
				next_bill_generated = sNullToEmpty(oReader("next_bill_generated"))
				second_xc_id = sNullToEmpty(oReader("xc_account_id"))
				second_xc_acct = sNullToEmpty(oReader("account"))
				second_xc_type = sNullToEmpty(oReader("account_type"))
			End If
		End If
		oReader.Close()

		' Nothing is generated without a billing interval, or when this bill already produced its
		' successor. The 'Y' flag set below is what stops a second call from creating a duplicate.
		If billed_every_no = 0 Or billed_every_period = "" Then
			Return 0
		End If
		If next_bill_generated = "Y" Then
			Return 0
		End If
		If date_due = Nothing Or month_recurrency = "" Then
			Return 0
		Else
			Dim next_pay_date As Date = CalculateNextPaymentDate(date_due, billed_every_period, billed_every_no, month_recurrency)
			If next_pay_date <> Nothing Then
				' A default stop_dt formats as "0001-01-01" in "u" format, which is treated as
				' having no end. Otherwise the next due date must not be later than stop_dt. If it
				' is, key stays 0 and 0 is returned.
				If next_pay_date <= stop_dt Or stop_dt.ToString("u").Substring(0, 10) = "0001-01-01" Then
					key = GetKey("patient_membership_bill", "patient_membership_bill_id")
					' The next bill takes amt_due_next as both its amount due and its next amount.
					' Its date is wrapped in quotes, so SqlLiteralValue strips them back to
					' "yyyy-MM-dd". It starts as "Not Paid" with next_bill_generated "N".
					InsertMembershipBill(PatientMembershipId.ToString, key.ToString, amt_due_next.ToString, "'" & next_pay_date.ToString("u").Substring(0, 10) & "'", second_xc_id, second_xc_acct, second_xc_type, "Not Paid", amt_due_next, "N")
					sSQL = "UPDATE patient_membership_bill SET next_bill_generated = 'Y' WHERE patient_membership_id = " & PatientMembershipId.ToString & " and patient_membership_bill_id = " & PatientMembershipBillId.ToString
					dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
					' The membership's last payment date becomes the source bill's due date, and
					' its next payment date becomes the new bill's due date.
					sSQL = "UPDATE patient_membership "
					sSQL = sSQL & "SET last_payment_dt = '" & date_due.ToString("u").Substring(0, 10) & "', next_payment_dt = '" & next_pay_date.ToString("u").Substring(0, 10) & "' "
					sSQL = sSQL & " WHERE patient_id = " & PatientId.ToString & " and patient_membership_id = " & PatientMembershipId.ToString
					dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)
				End If
			End If
			Return key
		End If
	End Function

	''' <summary>
	''' Moves a due date forward by BilledEveryNo periods. Week(s) adds 7 × n days, so n = 2 adds
	''' 14. Year(s) uses AddYears, which turns day 29 of February into day 28 in a non-leap year.
	''' The month branches rebuild the date at midnight, while the week and year branches keep the
	''' time. An empty period returns the default Date.
	''' </summary>
	Public Shared Function CalculateNextPaymentDate(ByVal DateDue As Date, ByVal BilledEveryPeriod As String, ByVal BilledEveryNo As Integer, ByVal MonthRecurrency As String) As Date
		Dim tempDate As Date = DateDue

		If BilledEveryPeriod = "week(s)" Then
			tempDate = tempDate.AddDays(BilledEveryNo * 7)
		ElseIf BilledEveryPeriod = "month(s)" Then
			' end_of_month ignores the day. For example, day 31 of month 1 with n = 1 goes to the
			' first of month 2, then to that month's last day, which is 28 or 29.
			If MonthRecurrency = "end_of_month" Then
				Dim current_month As Date = New Date(tempDate.Year, tempDate.Month, 1)
				Dim next_month As Date = current_month.AddMonths(BilledEveryNo)
				tempDate = New Date(next_month.Year, next_month.Month, EndOfMonth(next_month))
			ElseIf MonthRecurrency = "beginning_of_month" Then
				Dim current_month As Date = New Date(tempDate.Year, tempDate.Month, 1)
				tempDate = current_month.AddMonths(BilledEveryNo)
			ElseIf MonthRecurrency = "specific_day" Then
				Dim current_day As Date = New Date(tempDate.Year, tempDate.Month, tempDate.Day)
				tempDate = current_day.AddMonths(BilledEveryNo)
			End If
		ElseIf BilledEveryPeriod = "year(s)" Then
			tempDate = tempDate.AddYears(BilledEveryNo)
		ElseIf BilledEveryPeriod = "" Then
			Return Nothing
		End If

		Return tempDate
	End Function

	''' <summary>
	''' Returns the number of days in pDate's month. February goes through Date.DaysInMonth, so leap
	''' years give 29.
	''' </summary>
	Public Shared Function EndOfMonth(ByVal pDate As Date) As Integer 'Returns the last day of the current month
		Select Case Month(pDate)
			Case 1, 3, 5, 7, 8, 10, 12 : Return 31
			Case 4, 6, 9, 11 : Return 30
			Case 2 : Return Date.DaysInMonth(pDate.Year, 2)
		End Select
	End Function

	''' <summary>
	''' Sums amt_due minus amt_paid over 'Partial' and 'Not Paid' bills due on or before today, for
	''' active memberships only. For example, bills of 100 with 40 paid and 50 with 0 paid give 110.
	''' Passing patient_membership_id 0 covers all memberships of the patient.
	''' </summary>
	Public Shared Function GetMembershipBillDue(ByVal patient_id As Integer, ByVal patient_membership_id As Integer) As Decimal
		Dim sSQL As String

		If patient_membership_id = 0 Then
			' The date literal is built from unpadded year, month and day numbers followed by
			' midnight, so a bill due later today is left out only if its time is after midnight.
			sSQL = "SELECT pmb.amt_due, pmb.amt_paid FROM patient_membership_bill pmb , patient_membership  pm " & _
			 "WHERE (pmb.status = 'Partial' OR pmb.status = 'Not Paid')" & _
			 "AND date_due <= '" & Date.Today.Year.ToString & "-" & Date.Today.Month.ToString & "-" & Date.Today.Day.ToString & " 00:00:00' " & _
			 "AND pmb.patient_membership_id = pm.patient_membership_id and pm.status = 'Active' " & _
			 "AND pm.patient_id = " & patient_id.ToString
		Else
			sSQL = "SELECT pmb.amt_due, pmb.amt_paid FROM patient_membership_bill pmb , patient_membership  pm " & _
		 "WHERE (pmb.status = 'Partial' OR pmb.status = 'Not Paid')" & _
		 "AND date_due <= '" & Date.Today.Year.ToString & "-" & Date.Today.Month.ToString & "-" & Date.Today.Day.ToString & " 00:00:00' " & _
		 "AND pmb.patient_membership_id = pm.patient_membership_id and pm.status = 'Active' " & _
		 "AND pm.patient_membership_id = " & patient_membership_id.ToString & _
		 " AND pm.patient_id = " & patient_id.ToString

		End If

		Dim ReturnValue As Decimal
		Dim Reader As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
		Do While Reader.Read
			ReturnValue = ReturnValue + decNullToZero(Reader.Item("amt_due")) - decNullToZero(Reader.Item("amt_paid"))
		Loop
		Reader.Close()

		Return ReturnValue

	End Function

	''' <summary>
	''' Counts appointments from the day after last_dt through the whole of next_dt. For example,
	''' with last_dt on day 10 and next_dt on day 20, start times on days 11 to 20 count.
	''' GetCountOfAppointments, by contrast, also includes day 10.
	''' </summary>
	Public Shared Function GetCountOfAppointmentsAdd(ByVal last_dt As Date, ByVal next_dt As Date, ByVal patient_id As Integer) As Integer
		Dim ReturnValue As Integer = 0
		last_dt = last_dt.AddDays(1)

		Dim strqueryStartDate As String = "" & last_dt.ToString("u").Substring(0, 10) & ""
		' The upper bound is the day after next_dt, compared with <, so any time on next_dt itself
		' is included.
		Dim strqueryEndDate As String = "" & next_dt.AddDays(1).ToString("u").Substring(0, 10) & ""
		Dim strPatientId As String = patient_id.ToString

		Dim sSql As String = "SELECT apt.appointment_id, apts.description "
		sSql += "FROM appointments apt, appointment_status apts "
		sSql += "WHERE apt.patient_id = " & strPatientId.ToString & " "
		sSql += "AND apt.start_dt >= '" & strqueryStartDate & "' "
		sSql += "AND apt.start_dt < '" & strqueryEndDate & "' "
		sSql += "AND apts.status_id = apt.status_id "
		sSql += "AND (apts.description <> null OR apts.description <> 'Cancelled') "

		Dim reader As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

		Do While reader.Read()
			ReturnValue += 1
		Loop
		reader.Close()

		Return ReturnValue
	End Function

	''' <summary>
	''' Same query as GetCountOfAppointmentsAdd, except that the range starts on last_dt itself at
	''' midnight.
	''' </summary>
	Public Shared Function GetCountOfAppointments(ByVal last_dt As Date, ByVal next_dt As Date, ByVal patient_id As Integer) As Integer
		Dim ReturnValue As Integer = 0

		Dim strqueryStartDate As String = "" & last_dt.ToString("u").Substring(0, 10) & ""
		Dim strqueryEndDate As String = "" & next_dt.AddDays(1).ToString("u").Substring(0, 10) & ""
		Dim strPatientId As String = patient_id.ToString

		Dim sSql As String = "SELECT apt.appointment_id, apts.description "
		sSql += "FROM appointments apt, appointment_status apts "
		sSql += "WHERE apt.patient_id = " & strPatientId.ToString & " "
		sSql += "AND apt.start_dt >= '" & strqueryStartDate & "' "
		sSql += "AND apt.start_dt < '" & strqueryEndDate & "' "
		sSql += "AND apts.status_id = apt.status_id "
		sSql += "AND (apts.description <> null OR apts.description <> 'Cancelled') "

		Dim reader As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

		Do While reader.Read()
			ReturnValue += 1
		Loop
		reader.Close()

		Return ReturnValue
	End Function

	''' <summary>
	''' Runs the same date window as GetCountOfAppointments but only reports whether any row came
	''' back. The loop still reads every row before returning.
	''' </summary>
	Public Shared Function IsThereAppointment(ByVal last_dt As Date, ByVal next_dt As Date, ByVal patient_id As Integer) As Boolean
		Dim ReturnValue As Boolean = False

		Dim strqueryStartDate As String = "" & last_dt.ToString("u").Substring(0, 10) & ""
		Dim strqueryEndDate As String = "" & next_dt.AddDays(1).ToString("u").Substring(0, 10) & ""
		Dim strPatientId As String = patient_id.ToString

		Dim sSql As String = "SELECT apt.appointment_id, apts.description "
		sSql += "FROM appointments apt, appointment_status apts "
		sSql += "WHERE apt.patient_id = " & strPatientId.ToString & " "
		sSql += "AND apt.start_dt >= '" & strqueryStartDate & "' "
		sSql += "AND apt.start_dt < '" & strqueryEndDate & "' "
		sSql += "AND apts.status_id = apt.status_id "
		sSql += "AND (apts.description <> null OR apts.description <> 'Cancelled') "

		Dim reader As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

		Do While reader.Read()
			ReturnValue = True
		Loop
		reader.Close()

		Return ReturnValue
	End Function

#End Region

	''' <summary>
	''' Loads the current user's permissions into shared globals. A SecurityId of 0 grants
	''' everything. Any other id copies each "allow"/"dont_allow" column of its security row into a
	''' flag. Only an exact "Y" gives True.
	''' </summary>
	Public Shared Sub SetSecurity(ByVal SecurityId As Integer)
		' This branch sets every flag to full access, but it does not touch the clinical-decision
		' flags or gSecurityAllowEditTransactionsAlways.
		If SecurityId = 0 Then
			' gWorkflowView through gExaminationEdit are assigned only in this branch. The other
			' branch leaves them as they were.
			gWorkflowView = True
			gWorkflowEdit = True
			gPatientView = True
			gPatientEdit = True
			gAdminView = True
			gAdminEdit = True
			gReportsView = True
			gReportsEdit = True
			gExaminationView = True
			gExaminationEdit = True

			gSecurityAllowAdmin = True
			gSecurityAllowNewVisit = True
			gSecurityAllowEditVisit = True
			gSecurityAllowNewCase = True
			gSecurityAllowEditCase = True
			gSecurityAllowNewPatient = True
			gSecurityAllowEditPatient = True
			gSecurityAllowPatientReports = True
			gSecurityAllowEditTransactions = True
			gSecurityAllowEditTransactionDate = True
			gSecurityAllowEmployeeHours = True
			gSecurityAllowEditTransactionsFromAppointment = True
			' The gDontAllow flags are reversed, so False here means the screen stays reachable.
			gDontAllowBillingCodesAccess = False
			gDontAllowEmployeeScreenAccess = False
			gDontAllowSecurityScreenAccess = False
		Else
			Dim sSQL As String = "select allow_admin, allow_new_visit, allow_edit_visit, allow_new_case, allow_edit_case, allow_reports, allow_new_patient, allow_edit_patient, " & _
			 " allow_edit_clinical_decisions, allow_see_clinical_decisions, allow_transaction_edit, allow_transaction_dt_edit, allow_employee_hours_edit, " & _
			 " allow_transaction_frm_app_edit, dont_allow_employee_access, dont_allow_security_access, dont_allow_billing_codes_access, allow_transaction_edit_always " & _
			 " from security " & _
			 " where security_id = " & SecurityId.ToString
			Dim reader As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
			reader.Read()
			' Every flag is set from this row, so nothing carries over from the user before.
			gSecurityAllowAdmin = (sNullToEmpty(reader.Item("allow_admin")) = "Y")
			gSecurityAllowNewVisit = (sNullToEmpty(reader.Item("allow_new_visit")) = "Y")
			gSecurityAllowEditVisit = (sNullToEmpty(reader.Item("allow_edit_visit")) = "Y")
			gSecurityAllowNewCase = (sNullToEmpty(reader.Item("allow_new_case")) = "Y")
			gSecurityAllowEditCase = (sNullToEmpty(reader.Item("allow_edit_case")) = "Y")
			gSecurityAllowNewPatient = (sNullToEmpty(reader.Item("allow_new_patient")) = "Y")
			gSecurityAllowEditPatient = (sNullToEmpty(reader.Item("allow_edit_patient")) = "Y")
			gSecurityAllowPatientReports = (sNullToEmpty(reader.Item("allow_reports")) = "Y")
			gSecurityAllowEditClinicalDecisions = (sNullToEmpty(reader.Item("allow_edit_clinical_decisions")) = "Y")
			gSecurityAllowSeeClinicalDecisions = (sNullToEmpty(reader.Item("allow_see_clinical_decisions")) = "Y")
			gSecurityAllowEditTransactions = (sNullToEmpty(reader.Item("allow_transaction_edit")) = "Y")
			gSecurityAllowEditTransactionDate = (sNullToEmpty(reader.Item("allow_transaction_dt_edit")) = "Y")
			gSecurityAllowEmployeeHours = (sNullToEmpty(reader.Item("allow_employee_hours_edit")) = "Y")
			gSecurityAllowEditTransactionsFromAppointment = (sNullToEmpty(reader.Item("allow_transaction_frm_app_edit")) = "Y")
			gDontAllowEmployeeScreenAccess = (sNullToEmpty(reader.Item("dont_allow_employee_access")) = "Y")
			gDontAllowSecurityScreenAccess = (sNullToEmpty(reader.Item("dont_allow_security_access")) = "Y")
			gDontAllowBillingCodesAccess = (sNullToEmpty(reader.Item("dont_allow_billing_codes_access")) = "Y")
			gSecurityAllowEditTransactionsAlways = (sNullToEmpty(reader.Item("allow_transaction_edit_always")) = "Y")
			reader.Close()
		End If
	End Sub

End Class
