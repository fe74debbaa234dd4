' Jobs on WinForms controls and files, run under Xvfb.
Imports System.IO
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid

''' <summary>
''' Exercises the shared swglobals module against real WinForms forms, C1 docking tabs and grids,
''' temp files and the Chilkat crypt object, one scenario per Fact. Every test works through
''' swglobals' global fields, so each first sets the globals it reads, and the scheduler test resets
''' its flag afterwards because later tests see the same state. NewTabPage builds pages with empty
''' form lists in their Tag, and Stack reads the OpenForms list back for assertions. Calls that show
''' a message box are wrapped with CloseMessageBoxes so the modal loop ends without a user. Calls
''' reaching user32 or gdi32 are asserted to throw, and tests check what the code did before that
''' point.
''' </summary>
Public Class WindowJobsTests

    ' Closes the message box a call shows (a modal form on this thread), once it is up.
    Friend Shared Function CloseMessageBoxes() As Timer
        ' Interval is in milliseconds; this is the Windows Forms timer, whose Tick runs on this
        ' thread's message loop, which a modal box keeps pumping.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' ToList takes a snapshot because closing a form removes it
                                    ' from Application.OpenForms, which would break enumerating
                                    ' the live collection.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        ' Matching is by type name, so any open form whose type
                                        ' name contains MessageBox is closed, not only the one the
                                        ' call showed.
                                        If f.GetType().Name.Contains("MessageBox") Then f.Close()
                                    Next
                                End Sub
        closer.Start()
        ' The caller owns the returned timer and must dispose it, as HourGlassAndErrorBox does
        ' with Using, or it keeps ticking into later tests.
        Return closer
    End Function

    Private Shared Function NewTabPage() As C1DockingTabPage
        ' Each page gets its own empty OpenForms and OpenFormsType lists in Tag, so every test
        ' starts from a stack of zero forms.
        Return New C1DockingTabPage With {.Tag = New swglobals.structPatientEnvironmentVariables With {.OpenForms = New ArrayList, .OpenFormsType = New ArrayList}}
    End Function

    ''' <summary>
    ''' Reads the page's form stack from Tag so tests can compare it in order, bottom first.
    ''' </summary>
    Private Shared Function Stack(ByVal page As C1DockingTabPage) As ArrayList
        Return CType(page.Tag, swglobals.structPatientEnvironmentVariables).OpenForms
    End Function

    <Fact>
    Public Sub TabKeepsAStackOfForms()
        ' The scheduler flag is a shared global; False selects the non-scheduler path regardless
        ' of test order.
        swglobals.gCallFromScheduler = False
        swglobals.gMdiStatusBar = New StatusBar With {.Text = "busy"}
        Dim page As C1DockingTabPage = NewTabPage()
        Dim first As New Form With {.Name = "Demographics"}
        Dim second As New Form With {.Name = "Notes"}
        swglobals.ControlAddedToTabPageB(first, page)
        swglobals.ControlAddedToTabPageB(second, page)
        Assert.Equal(New Object() {first, second}, Stack(page).ToArray())
        ' Pushing a second form disables the one beneath, so only the top of the stack takes
        ' input.
        Assert.False(first.Enabled)

        swglobals.ControlRemovedFromTabPageB(second, page)
        Assert.Equal(New Object() {first}, Stack(page).ToArray())
        ' Popping the top re-enables the form now on top, and the "busy" status text is expected
        ' cleared to an empty string.
        Assert.True(first.Enabled)
        Assert.Equal("", swglobals.gMdiStatusBar.Text)

        ' Zeroed first so the later assertion shows that removing the last form is what sets it to
        ' 205.
        swglobals.gNotesScreenId = 0
        swglobals.ControlRemovedFromTabPageB(first, page)
        Assert.Empty(Stack(page))
        Assert.Equal(205, swglobals.gNotesScreenId)
    End Sub

    <Fact>
    Public Sub SearchScreenUnderSummaryRemovesTheFormBelow()
        swglobals.gCallFromScheduler = False
        swglobals.gMdiStatusBar = New StatusBar
        Dim page As C1DockingTabPage = NewTabPage()
        Dim search As New Form With {.Name = "PatientSearch"}
        Dim summary As New Form With {.Name = "Summary"}
        swglobals.ControlAddedToTabPageB(search, page)
        swglobals.ControlAddedToTabPageB(summary, page)
        ' search is the lower of the two; removing it leaves only summary, so removal also works
        ' on a form below the top.
        swglobals.ControlRemovedFromTabPageB(search, page)
        Assert.Equal(New Object() {summary}, Stack(page).ToArray())
    End Sub

    <Fact>
    Public Sub SchedulerModeEmbedsTheFormAndThePageRecordsIt()
        swglobals.gCallFromScheduler = True
        Try
            Dim page As C1DockingTabPage = NewTabPage()
            ' The page's ControlAdded handler is hooked here because in scheduler mode the form is
            ' embedded as a control and this handler records it.
            AddHandler page.ControlAdded, AddressOf swglobals.ControlAddedToTabPage
            Dim frm As New Form With {.Name = "Ledger"}
            Assert.False(swglobals.FormExistsOnTab(page, frm))
            swglobals.ControlAddedToTabPageB(frm, page)
            Assert.True(swglobals.FormExistsOnTab(page, frm))
            ' OpenFormsType keeps the form's Name, giving just "Ledger".
            Assert.Equal(New Object() {"Ledger"}, CType(page.Tag, swglobals.structPatientEnvironmentVariables).OpenFormsType.ToArray())
        Finally
            ' Reset in Finally so a failed assertion can't leave scheduler mode on for the other
            ' tests, which share the global.
            swglobals.gCallFromScheduler = False
        End Try
    End Sub

    <Fact>
    Public Sub NewPatientTabGetsTheNextColourAndThePatient()
        swglobals.gTabColors = New ArrayList
        ' A fresh list first, so the count of 20 is exactly what this call loads.
        swglobals.LoadTabColors()
        Assert.Equal(20, swglobals.gTabColors.Count)
        swglobals.gMdiMainTab = New C1DockingTab
        swglobals.gMdiTabWindow = New Form
        swglobals.glblCurrentPatientText = New Label With {.Text = "Doe, Jane"}
        swglobals.glblNoVisitsText = New Label
        swglobals.glblLastVisitText = New Label
        swglobals.glblExternalNoText = New Label
        ' With the index at 0 the first new tab takes the first loaded colour, expected to be
        ' PaleGreen.
        swglobals.gTabColorIndex = 0
        swglobals.gnCurrentPatientId = 42
        Dim frm As New Form With {.Name = "Summary"}
        ' The form is placed on the tab through user32's SetParent, which this machine lacks.
        Assert.ThrowsAny(Of TypeLoadException)(Sub() swglobals.CreateFormOnTabPage(frm, "Doe, Jane", 42))
        frm.Close()
        ' The tab page was created before the SetParent call threw, so the rest of the test checks
        ' that page.
        Dim page As C1DockingTabPage = CType(swglobals.gMdiMainTab.TabPages(0), C1DockingTabPage)
        Assert.Equal("Doe, Jane", page.Text)
        Assert.Equal(0, swglobals.gMdiMainTab.FindPage("Doe, Jane"))
        Assert.Equal(Color.PaleGreen, page.TabBackColor)
        ' The patient id and label text passed in are stored in the page's Tag, so each tab
        ' carries its own patient context.
        Dim info As swglobals.structPatientEnvironmentVariables = CType(page.Tag, swglobals.structPatientEnvironmentVariables)
        Assert.Equal(42, info.gnCurrentPatientId)
        Assert.Equal("Doe, Jane", info.lblCurrentPatientText)
        ' Another screen of the same patient, given no tab name, goes to that patient's tab.
        info.OpenFormsType.Add("Summary")
        ' With no tab name and patient 42 matching the page, the call selects the existing tab and
        ' must not throw.
        swglobals.CreateFormOnTabPage(New Form With {.Name = "Notes"}, Nothing, 42)
        Assert.Same(page, swglobals.gMdiMainTab.SelectedTab)
    End Sub

    <Fact>
    Public Sub InfoIconsOnEveryDataRow()
        Dim grid As New C1FlexGrid
        ' Row 0 is the grid's fixed header row; rows 1 and 2 are data rows.
        grid.Rows.Count = 3
        grid.Cols.Count = 2
        grid.Cols(1).Name = "info"
        swglobals.gInfoIcon = New Bitmap(4, 4)
        swglobals.GetImagesForInfoIcon(grid)
        Assert.Equal(43, grid.Cols("info").Width)
        Assert.Equal(ImageAlignEnum.Scale, grid.Cols("info").ImageAlign)
        ' Header row 0 gets no image; each data row gets the same icon instance.
        Assert.Null(grid.GetCellImage(0, 1))
        Assert.Same(swglobals.gInfoIcon, grid.GetCellImage(1, 1))
        Assert.Same(swglobals.gInfoIcon, grid.GetCellImage(2, 1))

        Dim other As New Bitmap(2, 2)
        ' Passing an image replaces the icon in the data rows and the column width becomes 49
        ' instead of 43.
        swglobals.GetImagesForInfoIcon(grid, other)
        Assert.Equal(49, grid.Cols("info").Width)
        Assert.Same(other, grid.GetCellImage(2, 1))
    End Sub

    <Fact>
    Public Sub WorkflowPanelShowsAndHides()
        ' The MDI window and host are both shown because a control's Visible reads False while its
        ' parent is hidden, which would fail the panel check.
        swglobals.gMdiWindowHandle = New Form With {.IsMdiContainer = True}
        swglobals.gWfPnlNavigation = New Panel With {.Visible = False}
        swglobals.gWfSplitter1 = New Splitter With {.Visible = False}
        swglobals.gWfPnlTitle = New Panel With {.Visible = False}
        swglobals.gWfPnlMain = New Panel With {.Visible = False}
        swglobals.gWfPnlPrevNext = New Panel With {.Visible = False}
        swglobals.gWorxFlow = New Form
        Dim host As New Form
        host.Controls.AddRange(New Control() {swglobals.gWfPnlNavigation, swglobals.gWfSplitter1, swglobals.gWfPnlTitle, swglobals.gWfPnlMain, swglobals.gWfPnlPrevNext})
        host.Show()
        swglobals.gMdiWindowHandle.Show()
        ' Displaying makes gWorxFlow an MDI child of the main window and shows it; HideWorkflow
        ' undoes both, clearing MdiParent.
        swglobals.DisplayWorkflow(0)
        Assert.True(swglobals.gWfPnlMain.Visible)
        Assert.Same(swglobals.gMdiWindowHandle, swglobals.gWorxFlow.MdiParent)
        Assert.True(swglobals.gWorxFlow.Visible)
        swglobals.HideWorkflow()
        Assert.False(swglobals.gWorxFlow.Visible)
        Assert.Null(swglobals.gWorxFlow.MdiParent)
        host.Close()
        swglobals.gMdiWindowHandle.Close()
    End Sub

    <Fact>
    Public Sub CenterMdiWindowPlacesTheChild()
        ' With no MDI window the form can't be a child, so it is made topmost and centred on the
        ' screen instead.
        swglobals.gMdiWindowHandle = Nothing
        Dim alone As New Form
        swglobals.CenterMdiWindow(alone)
        Assert.True(alone.TopMost)
        Assert.Equal(FormStartPosition.CenterScreen, alone.StartPosition)

        swglobals.gMdiWindowHandle = New Form With {.IsMdiContainer = True, .ClientSize = New Size(1000, 700)}
        Dim child As New Form With {.Size = New Size(400, 300)}
        swglobals.CenterMdiWindow(child)
        ' x is (1000 - 400) / 2 = 300; y is expected at 160 rather than (700 - 300) / 2 = 200.
        Assert.Equal(New Point(300, 160), child.Location)
        Assert.Same(swglobals.gMdiWindowHandle, child.MdiParent)
    End Sub

    <Fact>
    Public Sub GradientFollowsTheColourScheme()
        Dim bmp As New Bitmap(20, 20)
        Using g As Graphics = Graphics.FromImage(bmp)
            swglobals.gColorScheme = 0
            swglobals.DrawGradientFromPaint(New PaintEventArgs(g, New Rectangle(0, 0, 20, 20)), Drawing2D.LinearGradientMode.Vertical)
            ' Scheme 0 draws nothing: the new bitmap starts transparent and the bottom pixel keeps
            ' alpha 0.
            Assert.Equal(0, bmp.GetPixel(10, 19).A)
            swglobals.gColorScheme = 1
            ' Scheme 1 draws a vertical gradient from WhiteSmoke at the top to LightSteelBlue at
            ' the bottom; the tolerances allow for edge pixels not landing exactly on the end
            ' colours.
            swglobals.DrawGradientFromPaint(New PaintEventArgs(g, New Rectangle(0, 0, 20, 20)), Drawing2D.LinearGradientMode.Vertical)
        End Using
        Dim top As Color = bmp.GetPixel(10, 0)
        Dim bottom As Color = bmp.GetPixel(10, 19)
        Assert.True(Math.Abs(CInt(top.R) - Color.WhiteSmoke.R) < 6)
        Assert.True(Math.Abs(CInt(bottom.R) - Color.LightSteelBlue.R) < 12)
    End Sub

    <Fact>
    Public Sub HourGlassAndErrorBox()
        swglobals.HourGlass(True)
        Assert.Same(Cursors.WaitCursor, Cursor.Current)
        swglobals.HourGlass(False)
        Assert.Same(Cursors.Default, Cursor.Current)
        ' GlobalErrorHandler shows a modal message box; without the closer the call would block
        ' and the test would hang.
        Using closer As Timer = CloseMessageBoxes()
            swglobals.GlobalErrorHandler(New Exception("boom"))
        End Using
    End Sub

    ' Tooltip styling and screen grabs call user32 and gdi32, which this machine doesn't have: the
    ' calls get as far as Windows' own functions and fail there.
    <Fact>
    Public Sub WindowsOnlyCallsStopAtUser32()
        Dim tip As New ToolTip
        ' SetBackColor only has to throw something, while both screenshot calls must fail with
        ' TypeLoadException.
        Assert.ThrowsAny(Of Exception)(Sub() swglobals.SetBackColor(tip, Color.Red))
        Using host As New Form With {.Size = New Size(200, 150)}
            host.Show()
            Assert.ThrowsAny(Of TypeLoadException)(Function() swglobals.CreateScreenshot2(host))
            Assert.ThrowsAny(Of TypeLoadException)(Function() swglobals.CreateScreenshot(host))
        End Using
    End Sub

    <Fact>
    Public Sub UncPathForAPathUnderAShare()
        Dim conf As String = Path.GetTempFileName()
        ' [global] has path / yet is not taken as a share, docs is indented with no trailing
        ' slash, and deep sits inside docs with a trailing slash.
        File.WriteAllText(conf, "[global]" & vbLf & "path = /" & vbLf & "[docs]" & vbLf & "   path = /srv/shared" & vbLf & "[deep]" & vbLf & "path = /srv/shared/scans/" & vbLf)
        Melralin.Solutions.sharplibrary.ShareCollection.ConfigFile = conf
        swglobals.gUseUNCPaths = False
        ' With UNC paths off the path comes back unchanged.
        Assert.Equal("/srv/shared/a.txt", swglobals.GetUNCPath("/srv/shared/a.txt"))
        swglobals.gUseUNCPaths = True
        Dim server As String = "\\" & Environment.MachineName
        ' The path falls under docs, so /srv/shared is replaced with \\machine\docs and the rest
        ' joined with backslashes.
        Assert.Equal(server & "\docs\notes\a.txt", swglobals.GetUNCPath("/srv/shared/notes/a.txt"))
        ' The path lies under both shares and maps through deep, the longer match.
        Assert.Equal(server & "\deep\x.png", swglobals.GetUNCPath("/srv/shared/scans/x.png"))
        ' sharedother only shares a string prefix with /srv/shared, so a match must end at a path
        ' separator and this path is left alone.
        Assert.Equal("/srv/sharedother/a.txt", swglobals.GetUNCPath("/srv/sharedother/a.txt"))
    End Sub

    <Fact>
    Public Sub EncryptionIsLockedUntilUnlocked()
        Dim key As String = "000102030405060708090A0B0C0D0E0F"
        ' Before the Chilkat object is unlocked the string call returns nothing or an empty string
        ' instead of a cipher.
        Assert.True(String.IsNullOrEmpty(swglobals.EncryptionAESFile("secret", 1, key, "aes", "ecb", "hex", 0, 128, "", "")))

        Chilkat.Crypt2.UnlockForTest()
        Dim cipher As String = swglobals.EncryptionAESFile("secret", 1, key, "aes", "ecb", "hex", 0, 128, "", "")
        ' 32 hex digits are one 16-byte AES block, which the six bytes of "secret" fill after
        ' padding.
        Assert.Matches("^[0-9A-F]{32}$", cipher)
        Assert.Equal("secret", swglobals.EncryptionAESFile(cipher, 2, key, "aes", "ecb", "hex", 0, 128, "", ""))

        ' A GUID-named folder keeps the .e file from clashing with other runs.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim plainFile As String = Path.Combine(dir, "note.txt")
        File.WriteAllText(plainFile, "patient note")
        Dim encryptedFile As String = ""
        ' Mode 1 on a file writes the cipher beside it as note.txt.e.
        swglobals.EncryptionAESFile(plainFile, encryptedFile, 1)
        Assert.True(File.Exists(Path.Combine(dir, "note.txt.e")))
        Assert.NotEqual("patient note", File.ReadAllText(Path.Combine(dir, "note.txt.e")))
        Dim decryptedFile As String = ""
        ' Mode 2 returns the plain text and rewrites note.txt with it.
        Assert.Equal("patient note", swglobals.EncryptionAESFile(Path.Combine(dir, "note.txt.e"), decryptedFile, 2))
        Assert.Equal("patient note", File.ReadAllText(Path.Combine(dir, "note.txt")))
    End Sub

End Class
