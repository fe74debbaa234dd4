Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports melralin.solutions.swdbhelper
Imports C1.Win.C1Command
Imports C1.Win.C1Schedule
Partial Public Class swglobals


    Public Shared Function SchedulerAppointmentCheckIn(ByVal PatientId As Integer, ByVal PatientName As String, ByVal CaseId As Integer, ByVal VisitDate As Date, ByVal VisitId As Integer) As String
        'checks in appointment for current visit date.  if no appt for that date then create an unscheduled or walkin appointment
        Dim strSql As String = ""
        Dim sAppointmentId As String = ""
        Try
            Dim dReader As SqlDataReader

            ' The ##...## placeholders are filled in further down. A new GUID goes into CustomData
            ' for each call.
            Dim propsString As String = "<AppointmentProps><BusyStatus Id=""1677c83f-136e-473b-96ce-aa4cc00e8a64"" Index=""##busyStatus##"" /><Label Id=""adee27cf-72b0-44b1-ad33-89caceb33f72"" Index=""##labelID##"" /><Categories><Obj Id=""2a4fe0b6-a65e-4c06-8070-d977c8e266ea"" Index=""##category##"" /></Categories><Links><Obj Id=""53bf1b43-b1cf-405b-a16b-d92b24fd8e59"" Index=""##links##"" /></Links><CustomData>##guidID##</CustomData></AppointmentProps>"

            Dim resourceId As String = "1"
            Dim serviceID As String = "1"

            Dim status_dt As Date = Now

            Dim enddate As Date
            Dim visit_type_name As String = "Unscheduled Visit"
            Dim visit_type_id As String = "5"
            Dim variance As Integer = 0
            Dim VisitLength As TimeSpan
            Dim slotInterval As TimeSpan, statusid As String = "1"
            Dim nVisitId As Integer
            Dim slotTotal As Integer
            Dim slot As Integer = 0 'loop thru each hour in the day, slot by slot and look for an open time block
            Dim dtTempDatetime As Date
            Dim DateStartTimetoCheck As Date
            Dim SGuid As Guid = Guid.NewGuid

            ' The unquoted literal null is spliced into the insert when there is no visit.
            Dim sUpdateVisitID As String
            If VisitId > 0 Then
                sUpdateVisitID = VisitId.ToString
            Else
                sUpdateVisitID = "null"
            End If

            ' The case's provider becomes resourceId. It is used both as provider_id and as the
            ' Links index in the properties. If the case is not found, it stays "1".
            strSql = "select provider_id from cases where patient_id = " & PatientId.ToString & " and case_id = " & CaseId.ToString
            dReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)

            While dReader.Read
                If Not dReader.IsDBNull(0) Then
                    nVisitId = intNullToEmpty(dReader(0))
                    resourceId = nVisitId.ToString
                End If
            End While
            dReader.Close()

            ' Walk-in settings joined to the walk-in visit type. The visit type's own duration
            ' takes precedence over appt_time_interval. If several rows come back, the last one
            ' wins.
            strSql = "select s.walkin_visit_type_id,s.scheduler_time_interval,s.appt_time_interval, s.walkin_appointment_variance, v.visit_duration " & _
                     "from scheduler_settings s, visit_type v where s.walkin_visit_type_id=v.visit_type_id "
            dReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)
            While dReader.Read
                If Not dReader.IsDBNull(0) Then
                    nVisitId = intNullToEmpty(dReader("walkin_visit_type_id"))
                    visit_type_id = nVisitId.ToString
                End If
                If Not dReader.IsDBNull(1) Then
                    slotInterval = New TimeSpan(0, intNullToEmpty(dReader("scheduler_time_interval")), 0)
                End If
                If Not dReader.IsDBNull(4) Then
                    VisitLength = New TimeSpan(0, intNullToEmpty(dReader("visit_duration")), 0)
                Else
                    If Not dReader.IsDBNull(2) Then
                        VisitLength = New TimeSpan(0, intNullToEmpty(dReader("appt_time_interval")), 0)
                    End If
                End If

                If Not dReader.IsDBNull(3) Then
                    variance = intNullToEmpty(dReader("walkin_appointment_variance"))
                End If
            End While
            dReader.Close()

            ' If any of slot interval, walk-in visit type, visit length or variance is missing or
            ' zero, the function returns "-1" and writes nothing to the database.
            If slotInterval.TotalMinutes = 0 Or visit_type_id = 0 Or VisitLength.TotalMinutes = 0 Or variance = 0 Then
                Return -1
            End If

            ' Slots per hour, for example a 15 minute interval gives 4. The loop allows slotTotal
            ' + 1 steps, so it can pass the end of the hour when the interval does not divide 60
            ' evenly.
            slotTotal = 60 / slotInterval.TotalMinutes 'how many appointment can be scheduled in one hour?

            DateStartTimetoCheck = status_dt
            ' Truncates to the top of the current hour, for example 10:37:22 becomes 10:00:00.
            ' Milliseconds are left in place.
            DateStartTimetoCheck = DateStartTimetoCheck.AddMinutes(-status_dt.ToString("mm"))
            DateStartTimetoCheck = DateStartTimetoCheck.AddSeconds(-status_dt.ToString("ss"))

            ' Only TimeOfDay is compared. Near midnight a slot start wraps to 00:00 and never
            ' matches, so the loop runs out and status_dt stays at the current time.
            slot = 0
            ' Steps from the top of the hour by slotInterval until a slot start reaches the
            ' current time. dtTempDatetime keeps the slot before it. For example, with a 15 minute
            ' interval, 5 minute variance and a time of 10:37, the previous slot is 10:30 and the
            ' next is 10:45. 10:37 is later than 10:35, so 10:45 is used. At 10:33 the time would
            ' be 10:30.
            Do While slot <= slotTotal
                'scan until we find an empty slot
                'look to see if we have gone to the next hour yet, if not lets search until we find 
                'an empty time for an appointment.  the other option is when we reach two and the last round of 
                'appointments are still taking place.

                If status_dt.TimeOfDay <= DateStartTimetoCheck.TimeOfDay Then
                    'if this happens, then we are here in cases 2 or the end of 1


                    'ok, so we have found the slot for the time we are looking at.  now we need to add visit_ length to our time slots to 
                    'ensure that no time slot overlaps.  

                    'count the number of slots required.  
                    If status_dt.TimeOfDay <= dtTempDatetime.TimeOfDay.Add(New TimeSpan(0, variance, 0)) Then
                        'if the time is LESS THAN OR EQUAL to the time we are checking then this time is ok (<)
                        'if the time is GREATER than the time we need to check then we need to change our time (>)

                        'we need to find a variance, because there is another visit, however
                        'we also need to errorproof to ensure that there is not a split second where we mark an existing visit
                        'as the first appointment and the system then picks the next available.
                        status_dt = dtTempDatetime   'we found an available time.  
                    Else
                        status_dt = DateStartTimetoCheck   'we have gone past the appointment and need to go to the next
                    End If
                    Exit Do
                Else

                    'this is the time to check in the first part of the array
                    dtTempDatetime = DateStartTimetoCheck
                    'if this happens, then we are here in case 2 on the first pass
                    'else if we are going to check to see if the current time is in the array
                    DateStartTimetoCheck = DateStartTimetoCheck.AddMinutes(slotInterval.TotalMinutes)
                    slot = slot + 1
                End If

            Loop


            enddate = status_dt.Add(VisitLength)  'unscheduled visit

            'if the visit date is not this visit, then create one...

            If VisitDate.ToString("u").Substring(0, 10) <> Today.ToString("u").Substring(0, 10) Then
                status_dt = VisitDate.AddHours(9)
                enddate = status_dt.Add(VisitLength)  'unscheduled visit
                statusid = "2"
            End If

            propsString = propsString.Replace("##busyStatus##", "1")
            propsString = propsString.Replace("##labelID##", visit_type_id)
            propsString = propsString.Replace("##links##", resourceId)
            propsString = propsString.Replace("##category##", "1")
            propsString = propsString.Replace("##guidID##", SGuid.ToString)

            ' The key is taken before it is known whether the insert runs. If an appointment
            ' already exists, the id is replaced by the one read back below.
            nVisitId = GetKey("appointments", "appointment_id")
            sAppointmentId = nVisitId.ToString
            ' One batch. It inserts a walk-in appointment only when the patient has no appointment
            ' on that calendar day, meaning start_dt is on or after the day and before the next
            ' day. Otherwise it runs the check-in update in the Else branch.
            strSql = "if not exists (select * from appointments where patient_id = " & PatientId.ToString & " and start_dt >= '" & VisitDate.ToString("u").Substring(0, 10) & "' and start_dt < '" & VisitDate.AddDays(1).ToString("u").Substring(0, 10) & "') begin insert into appointments (appointment_id,patient_id,body,start_dt,end_dt,visit_type,subject,properties,service_type_id,provider_id, create_dt, case_id, status_id, visit_type_id, check_in_time,recurring_id, visit_id, create_employee_id) values ("
            strSql = strSql & sAppointmentId & "," & PatientId.ToString
            ' Only PatientName is quote-escaped. Timestamps are cut to 19 characters to drop the
            ' "Z" of the "u" format. Created and check-in times come from dbo.offsetdate with
            ' gTimeOffset.
            strSql = strSql & ",'','" & status_dt.ToString("u").Substring(0, 19) & "','" & enddate.ToString("u").Substring(0, 19) & "', '" & visit_type_name & "', '" & FixQuotesForSql(PatientName) & "','" & propsString & "'," & serviceID & "," & resourceId & ", dbo.offsetdate(" & gTimeOffset.ToString & "), " & CaseId.ToString & ", " & statusid & ", " & visit_type_id & ",dbo.offsetdate(" & gTimeOffset.ToString & "),"
            ' recurring_id is set to the appointment's own id.
            strSql = strSql & sAppointmentId & "," & sUpdateVisitID & "," & gnEmployeeId.ToString
            strSql = strSql & ") End "
            'this is where the appointment gets updated with check in time.
            strSql = strSql & "Else Begin Update appointments set status_id = " & statusid & ", check_in_time=dbo.offsetdate(" & gTimeOffset.ToString & "), check_out_time=null, update_dt=dbo.offsetdate(" & gTimeOffset.ToString & ") where status_id is null and patient_id = " & PatientId.ToString & " and start_dt >= '" & VisitDate.ToString("u").Substring(0, 10) & "' and start_dt < '" & VisitDate.AddDays(1).ToString("u").Substring(0, 10) & "' End "
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, strSql)

            'get the appt id so we can do updates on it
            strSql = "select appointment_id from appointments a, visit_type b" & _
                " where a.visit_type_id = b.visit_type_id and (b.dont_check_in is null or b.dont_check_in = '')" & _
                " and a.patient_id = " & PatientId.ToString & " and a.start_dt >= '" & VisitDate.ToString("u").Substring(0, 10) & "' and a.start_dt < '" & VisitDate.AddDays(1).ToString("u").Substring(0, 10) & "' "
            dReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSql)

            While dReader.Read
                If Not dReader.IsDBNull(0) Then
                    nVisitId = intNullToEmpty(dReader(0))
                    sAppointmentId = nVisitId.ToString
                End If
            End While
            dReader.Close()

            ' Copies the patient's alert_on_checkin flag onto the appointment and stamps the
            ' server time.
            strSql = " update a "
            strSql = strSql & " set a.server_time = dbo.offsetdate(" & gTimeOffset.ToString & ") , a.kiosk_checkin_alert = b.alert_on_checkin "
            strSql = strSql & " from appointments a "
            strSql = strSql & " INNER JOIN patient b ON a.patient_id = b.patient_id "
            strSql = strSql & " WHERE a.appointment_id = " & sAppointmentId
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, strSql)

        Catch ex As Exception
            MessageBox.Show("ERROR!! Failed to check in patient.")
            MessageBox.Show(ex.ToString)

            MessageBox.Show(strSql)

        End Try

        Return sAppointmentId

    End Function

    ''' <summary>
    ''' Appends without clearing, so gTabColors must already be created, and a second call
    ''' duplicates the list.
    ''' </summary>
    Public Shared Sub LoadTabColors()

        gTabColors.Add(Drawing.Color.MediumAquamarine)
        gTabColors.Add(Drawing.Color.PaleGreen)
        gTabColors.Add(Drawing.Color.LightCoral)
        gTabColors.Add(Drawing.Color.PeachPuff)
        gTabColors.Add(Drawing.Color.Thistle)
        gTabColors.Add(Drawing.Color.LightSkyBlue)
        gTabColors.Add(Drawing.Color.LightSalmon)
        gTabColors.Add(Drawing.Color.PaleGoldenrod)
        gTabColors.Add(Drawing.Color.LightGreen)
        gTabColors.Add(Drawing.Color.Plum)
        gTabColors.Add(Drawing.Color.SandyBrown)
        gTabColors.Add(Drawing.Color.LightSeaGreen)
        gTabColors.Add(Drawing.Color.LightPink)
        gTabColors.Add(Drawing.Color.LightBlue)
        gTabColors.Add(Drawing.Color.LightGoldenrodYellow)
        gTabColors.Add(Drawing.Color.GreenYellow)
        gTabColors.Add(Drawing.Color.LightYellow)
        gTabColors.Add(Drawing.Color.LightSkyBlue)
        gTabColors.Add(Drawing.Color.Bisque)
        gTabColors.Add(Drawing.Color.PaleTurquoise)


    End Sub

    Public Shared Function SetParentCurrentTab(ByVal frm As Form) As Boolean

        SetParent(frm.Handle, gMdiMainTab.SelectedTab.Handle)
        ' Always returns False.
        Return False

    End Function
    Public Shared Function CenterWindowInTab(ByVal frmChild As Form) As Boolean

        CenterWindowInTab(frmChild, gMdiMainTab.SelectedTab)
        ' Always returns False, even though the overload it calls returns True.
        Return False

    End Function


    ''' <summary>
    ''' SetParent from user32 changes only the native parent. The tab's ControlAdded does not fire
    ''' for it, so ControlAddedToTabPageB records the form.
    ''' </summary>
    Public Shared Function CenterWindowInTab(ByVal frmChild As Form, ByVal tabPage As C1DockingTabPage) As Boolean

        Dim center As New Point
        'get the height and width of the tab control.  have to do this method if we are calling from other tabPages  

        SetParent(frmChild.Handle, tabPage.Handle)
        ' Each call adds another FormClosed handler to the same form.
        AddHandler frmChild.FormClosed, AddressOf FormClosedOnTabPage
        ' Centres the form and lifts it 40 pixels, never above the top. For example, an 800x600
        ' tab and a 400x300 form give X 200 and Y 110.
        center.X = CInt(tabPage.ClientRectangle.Width / 2 - frmChild.Size.Width / 2)
        center.Y = CInt(tabPage.ClientRectangle.Height / 2 - frmChild.Size.Height / 2 - 40)
        If center.Y < 0 Then center.Y = 0
        frmChild.StartPosition = FormStartPosition.Manual
        frmChild.Location = center
        frmChild.BringToFront()
        ControlAddedToTabPageB(frmChild, tabPage)
        Return True

    End Function


    ''' <summary>
    ''' Keeps one tab per patient, matched by the patient id stored in each tab's Tag. A patientId
    ''' of 0 always opens a new tab.
    ''' </summary>
    Public Shared Sub CreateFormOnTabPage(ByVal CreatedForm As Object, ByVal tabName As String, ByVal patientId As Integer)
        'CreatedForm is something like:  Dim frm As New frmUpdatePatientInfo  ...only need to send in the frm
        Dim myFormsCount As Integer
        Dim newTab As C1DockingTabPage
        Dim patientEnvVars As New structPatientEnvironmentVariables
        Dim tabExistsForPatient As Boolean
        If patientId <> 0 Then
            For Each tab As C1DockingTabPage In gMdiMainTab.TabPages

                patientEnvVars = CType(tab.Tag, structPatientEnvironmentVariables)
                If patientEnvVars.gnCurrentPatientId = patientId Then
                    myFormsCount = patientEnvVars.OpenFormsType.Count
                    tabExistsForPatient = True
                    newTab = tab
                    Exit For
                End If
            Next
        End If
        gMdiTabWindow.Enabled = True
        If Not tabExistsForPatient Then

            newTab = New C1DockingTabPage
            AddHandler newTab.ControlAdded, AddressOf ControlAddedToTabPage
            AddHandler newTab.ControlRemoved, AddressOf ControlRemovedFromTabPage
            AddHandler newTab.VisibleChanged, AddressOf TabPageVisChanged
            If tabName IsNot Nothing Then
                newTab.Text = tabName
            Else
                newTab.Text = CreatedForm.Text
            End If
            ' Cycles through the palette and wraps from the last index to 0. With 20 colours,
            ' index 19 is followed by 0. Starting from 0, the first tab gets index 1.
            If gTabColorIndex = gTabColors.Count - 1 Then gTabColorIndex = 0 Else gTabColorIndex = gTabColorIndex + 1
            newTab.TabBackColor = gTabColors.Item(gTabColorIndex)
            newTab.TabBackColorSelected = gTabColors.Item(gTabColorIndex)
            ' The tab name and record use gnCurrentPatientId when it is set, not the patientId
            ' argument.
            newTab.Name = gnCurrentPatientId.ToString

            patientEnvVars = New structPatientEnvironmentVariables
            If gnCurrentPatientId > 0 Then
                patientEnvVars.gnCurrentPatientId = gnCurrentPatientId
            Else
                patientEnvVars.gnCurrentPatientId = patientId
            End If
            patientEnvVars.gnCurrentProviderId = gnCurrentProviderId
            patientEnvVars.gnCurrentPatientName = gnCurrentPatientName
            patientEnvVars.gCurrentPatientFirstName = gCurrentPatientFirstName
            patientEnvVars.gCurrentPatientLastName = gCurrentPatientLastName
            patientEnvVars.gCurrentPatientTitle = gCurrentPatientTitle
            patientEnvVars.gCurrentPatientSex = gCurrentPatientSex
            patientEnvVars.gbPatientHasDateOfBirth = gbPatientHasDateOfBirth
            patientEnvVars.lblCurrentPatientText = glblCurrentPatientText.Text
            patientEnvVars.lblNoVisitsText = glblNoVisitsText.Text
            patientEnvVars.lblLastVisitText = glblLastVisitText.Text
            patientEnvVars.lblExternalNoText = glblExternalNoText.Text
            patientEnvVars.gnCurrentVisitId = gnCurrentVisitId
            patientEnvVars.gnCurrentCaseId = gnCurrentCaseId
            patientEnvVars.gCurrentAccidentDate = gCurrentAccidentDate

            patientEnvVars.OpenForms = New ArrayList
            patientEnvVars.OpenFormsType = New ArrayList
            'save other patient information....
            newTab.Tag = patientEnvVars
            gMdiMainTab.TabPages.Add(newTab)
            CreatedForm.Show()
            CenterWindowInTab(CreatedForm, newTab)
            gMdiMainTab.TabPages(gMdiMainTab.TabCount - 1).Visible = True
            gMdiMainTab.SelectedIndex = gMdiMainTab.TabCount - 1

        Else
            ' newTab holds the patient's tab found above, whatever its text.
            If Not FormExistsOnTab(newTab, CreatedForm) Then

                ' When the patient's tab already has forms open, the new form is neither placed
                ' nor shown. The tab is only selected.
                If myFormsCount = 0 Then
                    'only add form if we are not looking at it right now.  if looking a
                    'patient demographic screen then all forms including this one are hidden
                    CenterWindowInTab(CreatedForm, newTab)
                    CreatedForm.Show()
                End If
            End If
            gMdiMainTab.SelectedTab = newTab
        End If

    End Sub


    ''' <summary>
    ''' Matches by control Name only, so any form with the same name counts. It returns False when
    ''' none is found.
    ''' </summary>
    Public Shared Function FormExistsOnTab(ByVal page As C1DockingTabPage, ByVal CreatedForm As Object) As Boolean

        Dim tmpControl As Control
        For Each tmpControl In page.Controls

            If tmpControl.Name = CType(CreatedForm, Control).Name Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' OpenForms works as a stack per tab. Only the newest form stays enabled, and OpenFormsType
    ''' holds the names in parallel.
    ''' </summary>
    Public Shared Sub ControlAddedToTabPage(ByVal sender As Object, ByVal e As EventArgs)

        'open forms collection is controlled on a per tab page basis.
        'so basically, we have access to the tab page (sender) so that
        'information can be pushed into its Tag property for later retrieval.

        Dim frm As Form
        Dim tagTabInfo As New structPatientEnvironmentVariables

        ' Labels on the tab page are not tracked.
        If TypeOf (CType(e, ControlEventArgs).Control) Is Label Then Exit Sub

        Dim tagTab As C1DockingTabPage

        'if the control is a form then we can do something with it..
        If TypeOf (CType(e, ControlEventArgs).Control) Is Form Then

            frm = CType(CType(e, ControlEventArgs).Control, Form)

            tagTab = CType(sender, C1DockingTabPage)

            tagTabInfo = CType(tagTab.Tag, structPatientEnvironmentVariables)

            If tagTabInfo.OpenForms.Count > 0 Then

                'disable the previous form first.
                CType(tagTabInfo.OpenForms.Item(tagTabInfo.OpenForms.Count - 1), Form).Enabled = False

            End If

            ' Tag is reassigned after the lists change, so the page holds the updated record.
            tagTabInfo.OpenForms.Add(frm)
            tagTabInfo.OpenFormsType.Add(CType(e, ControlEventArgs).Control.Name)
            tagTab.Tag = tagTabInfo

        End If


    End Sub
    Public Shared Sub ControlRemovedFromTabPage(ByVal sender As Object, ByVal e As EventArgs)

        'gOpenForms collection is controlled on a per tab page basis.
        'so basically, we have access to the tab page (sender) so that
        'information can be pushed into its Tag property for later retrieval.

        'on the removed event, remove the form from the gOpenForms collection

        Dim intIndex As Integer

        Dim tagTabInfo As New structPatientEnvironmentVariables

        If TypeOf (CType(e, ControlEventArgs).Control) Is Label Then Exit Sub
        Dim tagTab As C1DockingTabPage = CType(sender, C1DockingTabPage)

        tagTabInfo = CType(tagTab.Tag, structPatientEnvironmentVariables)

        If tagTabInfo.OpenForms.Count > 0 Then
            ' For these two screens removal is by position, not by the form itself. With 3 or 2
            ' forms and "Summary" at index 1, index 0 is removed. Otherwise the top is removed.
            If CType(e, ControlEventArgs).Control.Name = "CurrentPatients" Or CType(e, ControlEventArgs).Control.Name = "PatientSearch" Then
                If tagTabInfo.OpenForms.Count = 3 Then
                    If CType(tagTabInfo.OpenForms.Item(1), Form).Name = "Summary" Then
                        tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 3)
                    Else
                        tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                    End If
                ElseIf tagTabInfo.OpenForms.Count = 2 Then
                    If CType(tagTabInfo.OpenForms.Item(1), Form).Name = "Summary" Then
                        tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 2)
                    Else
                        tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                    End If
                Else
                    tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                End If
            Else
                tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
            End If

            ' The next form down becomes usable again. When the stack is empty, gNotesScreenId
            ' goes back to 205.
            If tagTabInfo.OpenForms.Count > 0 Then
                CType(tagTabInfo.OpenForms.Item(tagTabInfo.OpenForms.Count - 1), Form).Enabled = True
                CType(tagTabInfo.OpenForms.Item(tagTabInfo.OpenForms.Count - 1), Form).Focus()
            Else
                gNotesScreenId = 205
            End If

            ' Only the first entry with this name is removed.
            intIndex = tagTabInfo.OpenFormsType.IndexOf(CType(e, ControlEventArgs).Control.Name)
            If intIndex > -1 Then
                tagTabInfo.OpenFormsType.RemoveAt(intIndex)
            End If

        End If
        tagTab.Tag = tagTabInfo
        gMdiStatusBar.Text = ""

    End Sub

    ''' <summary>
    ''' In scheduler mode the form is embedded as a child control, so the page's own ControlAdded
    ''' handler does the recording.
    ''' </summary>
    Public Shared Sub ControlAddedToTabPageB(ByVal frmChild As Form, ByVal tabPage As C1DockingTabPage)

        Dim tagTabInfo As New structPatientEnvironmentVariables
        'if the control is a form then we can do something with it..
        If gCallFromScheduler Then
            frmChild.TopLevel = False
            tabPage.Controls.Add(frmChild)
            frmChild.BringToFront()
        Else

            tagTabInfo = CType(tabPage.Tag, structPatientEnvironmentVariables)

            If tagTabInfo.OpenForms.Count > 0 Then

                'disable the previous form first.
                CType(tagTabInfo.OpenForms.Item(tagTabInfo.OpenForms.Count - 1), Form).Enabled = False

            End If

            tagTabInfo.OpenForms.Add(frmChild)
            tagTabInfo.OpenFormsType.Add(frmChild.Name)
            tabPage.Tag = tagTabInfo

        End If
    End Sub
    Public Shared Sub ControlRemovedFromTabPageB(ByVal frmChild As Form, ByVal tabPage As C1DockingTabPage)
        'on the removed event, remove the form from the gOpenForms collection
        Dim intIndex As Integer
        Dim tagTabInfo As New structPatientEnvironmentVariables
        ' Nothing is tracked in scheduler mode, which matches ControlAddedToTabPageB.
        If gCallFromScheduler Then
        Else

            tagTabInfo = CType(tabPage.Tag, structPatientEnvironmentVariables)

            If tagTabInfo.OpenForms.Count > 0 Then
                If frmChild.Name = "CurrentPatients" Or frmChild.Name = "PatientSearch" Then
                    If tagTabInfo.OpenForms.Count = 3 Then
                        If CType(tagTabInfo.OpenForms.Item(1), Form).Name = "Summary" Then
                            tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 3)
                        Else
                            tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                        End If
                    ElseIf tagTabInfo.OpenForms.Count = 2 Then
                        If CType(tagTabInfo.OpenForms.Item(1), Form).Name = "Summary" Then
                            tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 2)
                        Else
                            tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                        End If
                    Else
                        tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                    End If
                Else
                    tagTabInfo.OpenForms.RemoveAt(tagTabInfo.OpenForms.Count - 1)
                End If

                If tagTabInfo.OpenForms.Count > 0 Then
                    CType(tagTabInfo.OpenForms.Item(tagTabInfo.OpenForms.Count - 1), Form).Enabled = True
                    CType(tagTabInfo.OpenForms.Item(tagTabInfo.OpenForms.Count - 1), Form).Focus()
                Else
                    gNotesScreenId = 205
                End If

                intIndex = tagTabInfo.OpenFormsType.IndexOf(frmChild.Name)
                If intIndex > -1 Then
                    tagTabInfo.OpenFormsType.RemoveAt(intIndex)
                End If

            End If
            tabPage.Tag = tagTabInfo
            gMdiStatusBar.Text = ""
        End If

    End Sub

    Public Shared Sub TabPageVisChanged(ByVal sender As Object, ByVal e As EventArgs)
        Debug.WriteLine(CType(sender, C1DockingTabPage).Text & ", visible= " & CType(sender, C1DockingTabPage).Visible.ToString)
    End Sub

    Private Shared Sub FormClosedOnTabPage(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Updates the list of the tab whose stack holds the form, which need not be the selected one.
        For Each tab As C1DockingTabPage In gMdiMainTab.TabPages
            If CType(tab.Tag, structPatientEnvironmentVariables).OpenForms.Contains(sender) Then ControlRemovedFromTabPageB(CType(sender, Form), tab)
        Next
    End Sub


    ''' <summary>
    ''' The insert only runs when the row is absent, so repeated calls with True leave one row per
    ''' visit and screen. False deletes it. Both branches use gnCurrentVisitId, which must be set
    ''' first.
    ''' </summary>
    Public Shared Sub MaintainVisitScreenInfo(ByVal DataExists As Boolean, ByVal WfItemId As Integer)
        Dim strSql As String
        If DataExists Then
            strSql = "if not exists (select * from visit_screens where visit_id = " & gnCurrentVisitId.ToString & " and wf_item_id = " & WfItemId.ToString & ") "
            strSql = strSql & " begin "
            strSql = strSql & " insert into visit_screens (visit_id, wf_item_id, create_dt) values (" & gnCurrentVisitId.ToString & ", " & WfItemId.ToString & ", dbo.offsetdate(" & gTimeOffset.ToString & "))"
            strSql = strSql & " end "
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, strSql)
        Else
            strSql = "delete from visit_screens where visit_id = " & gnCurrentVisitId.ToString & " and wf_item_id = " & WfItemId.ToString
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, strSql)
        End If
    End Sub

End Class
