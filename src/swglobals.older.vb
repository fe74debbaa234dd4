Option Explicit On
Imports System.Text
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports Melralin.Solutions.[class].dbhelper
Imports System.Drawing

''' <summary>
''' Holds application-wide state and helpers: database connections, the current patient and visit,
''' main-window and workflow handles, colour settings, cached combo-box lists and the routines that
''' load those caches, copy a visit, build complaint narratives and apply SQL update files. Every
''' member is Shared, so all forms read and write the same copies.
''' </summary>
Public Class swglobals

    ''' <summary>
    ''' SendMessage takes the window handle as a plain Integer, so callers pass Handle.ToInt32(), as
    ''' SetBackColor does.
    ''' </summary>
    Public Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As Integer, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function GetSystemMetrics Lib "user32.dll" Alias "GetSystemMetrics" (ByVal Index As Integer) As Integer

    ''' <summary>
    ''' Only SetBalloonStyle uses this, to overwrite a tooltip window's whole style value in one
    ''' call.
    ''' </summary>
    Private Declare Function SetWindowLong Lib "user32.dll" Alias "SetWindowLong" (ByVal hwnd As IntPtr, _
           ByVal index As Integer, ByVal val As Integer) As Integer

    Public Const DBName As String = "chirowrite"
    Public Const DBUserId As String = "sa"
    Public Const DBPassword As String = "<db-password>"


    ''' <summary>
    ''' Numeric type codes; the combo loaders below branch on the DataType enum they are given, not
    ''' on these constants.
    ''' </summary>
    Public Const DT_String As Integer = 1
    Public Const DT_Number As Integer = 2
    Public Const DT_Date As Integer = 3

    ''' <summary>
    ''' Single-letter flag values; the referral-patient combo query filters on the same 'Y' literal.
    ''' </summary>
    Public Const g_Yes As String = "Y"
    Public Const g_No As String = "N"

    ''' <summary>
    ''' Window-message and style values for the Win32 calls above. TTM_SETTIPBKCOLOR equals WM_USER
    ''' plus 19 (1024 + 19 = 1043), and SetBalloonStyle ORs WS_POPUP, TTS_NOFADE and TTS_BALLOON
    ''' together into a tooltip's complete style.
    ''' </summary>
    Public Const WM_DDE_INITIATE As Integer = &H3E0
    Public Const WM_VSCROLL As Integer = &H115
    Public Const HWND_BROADCAST As Integer = &HFFFF
    Public Const WM_USER As Integer = &H400
    Public Const WM_USERPLUS As Integer = 1245
    Public Const TTS_BALLOON As Long = &H40
    Public Const TTS_NOFADE As Long = &H20
    Public Const GWL_STYLE As Integer = -16
    Public Const TTM_SETTIPBKCOLOR As Integer = 1043
    Public Const WS_POPUP As Integer = &H80000000

    '*** DB Connections
    Public Shared gDBConnection1 As SqlConnection
    ''' <summary>
    ''' gDBConnection1 runs most queries and every write in this class. gDBConnection2 and
    ''' gDBConnection3 carry readers that stay open while other commands run, because a
    ''' SqlConnection serves one open reader at a time unless multiple active result sets are
    ''' enabled.
    ''' </summary>
    Public Shared gDBConnection2 As SqlConnection
    Public Shared gDBConnection3 As SqlConnection
    Public Shared gsDBServer As String
    '*** Patient Info
    Public Shared gnEmployeeId As Integer
    ''' <summary>
    ''' The parameterless PatientComplaintsPopulate reads gnCurrentPatientId, gnCurrentCaseId and
    ''' gnCurrentVisitId, so they must be set before it is called.
    ''' </summary>
    Public Shared gnCurrentVisitId As Integer
    Public Shared gnCurrentCaseId As Integer
    Public Shared gCurrentVisitDate As Date
    Public Shared gnCurrentPatientId As Integer
    Public Shared gnCurrentPatientName As String
    Public Shared gCurrentPatientFirstName As String
    Public Shared gCurrentPatientLastName As String
    Public Shared gCurrentPatientTitle As String
    Public Shared gCurrentPatientSex As String

    Public Shared gsParameterColumns() As String
    Public Shared gsParameterValues() As String

    Public Shared gbAdmin As Boolean
    Public Shared gbLogonOk As Boolean
    Public Shared gbOnline As Boolean
    Public Shared gbEnableVersion2 As Boolean = False
    ''' <summary>
    ''' Set only by ValidateLicense when a key matches; a failed check leaves both flags as they
    ''' were.
    ''' </summary>
    Public Shared gbLicensed As Boolean = False
    Public Shared gbLicensedSinger As Boolean = False
    Public Shared gMdiWindowHandle As Form
    ''' <summary>
    ''' gMdiWindowHandle is the parent that CenterMdiWindow attaches children to and whose caption
    ''' ValidateLicense extends; ApplySqlFileToDb writes its progress text to gMdiStatusBar, so both
    ''' must be assigned before those calls.
    ''' </summary>
    Public Shared gMdiStatusBar As StatusBar
    Public Shared gMdiClientWindowHandle As Control
    Public Shared gLastControl As Control
    Public Shared gApplyDefaultsButton As Button
    Public Shared gNotesMiscKey As Integer
    Public Shared gNotesScreenId As Integer
    Public Shared gNotesMiscCode As String
    Public Shared gHelpFile As String

    '*** WorxFlow Globals
    Public Shared dsWorkFlow As New DataSet
    Public Shared dsSubjectiveOptions As New DataSet
    '*** WorxPhrase Globals
    Public Shared gWorxFlow As Form
    Public Shared gWorxPhrase As Form
    Public Shared gWorxPhraseScreenPartId As Integer
    Public Shared gWorxPhraseSender As Control
    '*** Settings
    Public Shared gDisplayPhrasesOnDoubleClick As Boolean
    Public Shared gDisplayOverallPain As Boolean
    Public Shared gDisplayOverallHealth As Boolean
    Public Shared gEclipseEnabled As Boolean
    Public Shared gEclipsePatientListen As Boolean
    Public Shared gEzbisEnabled As Boolean
    Public Shared gEzbisAutoLoad As Boolean
    Public Shared gRunningOnTabletPC As Boolean
    Public Shared gDisplayPatientSummary As Boolean
    Public Shared gApplicationDirectory As String
    Public Shared gApplicationExeDirectory As String
    Public Shared gUNCPath As Melralin.Solutions.sharplibrary.ShareCollection
    ''' <summary>
    ''' When False, GetUNCPath hands paths back unchanged.
    ''' </summary>
    Public Shared gUseUNCPaths As Boolean
    Public Shared gImageTmp As Image
    Public Shared gLocalInstall As Boolean
    Public Shared gUpdateLocation As String
    ''' <summary>
    ''' Only the exact, case-sensitive value "All" makes CopyPatientComplaints copy the extended
    ''' complaint columns and the option rows; any other value copies the core columns only.
    ''' </summary>
    Public Shared gComplaintCopyLevel As String
    Public Shared gSOAPOrderBy As String
    ''' <summary>
    ''' CopyPriorVisit stores the new visit id here before running any insert, so it holds that id
    ''' even when the copy fails partway.
    ''' </summary>
    Public Shared gLastCopyVisitId As Integer
    Public Shared gCheckForUpdates As String
    Public Shared gRunningQuixote As Boolean
    Public Shared gQuixoteDatasetPath As String
    Public Shared gQuixoteKey As String
    Public Shared gQuixoteDestination As String
    Public Shared gQuixoteVisitId As Integer
    Public Shared gSystemDebugLevel As Integer
    ''' <summary>
    ''' Rebuilt by LoadComboBoxValues. It gets exactly one entry per case_type row, in the same
    ''' order as ComboBoxValues(4), with Nothing where no picture could be loaded, so an index into
    ''' that combo list also indexes this list.
    ''' </summary>
    Public Shared gCaseImages As ArrayList
    Public Shared gImage1 As Image
    Public Shared gImage2 As Image
    Public Shared gImage3 As Image
    Public Shared gImage4 As Image
    Public Shared gImage5 As Image
    Public Shared gImageUp As Image
    Public Shared gImageDown As Image

    ''' <summary>
    ''' Copy templates for CopyPriorVisit, which replaces the visit_id_old and visit_id_new tokens
    ''' in each (and visit_date_new in gSQL_visit); these are the same tokens BuildVisitCopySql
    ''' writes into its statements.
    ''' </summary>
    Public Shared gSQL_phy_exam_neuro As String
    Public Shared gSQL_phy_exam_ortho As String
    Public Shared gSQL_phy_exam_rom As String
    Public Shared gSQL_phy_exam_vital_men_post As String
    Public Shared gSQL_phys_exam_charges As String
    Public Shared gSQL_phys_exam_diagnosis As String
    Public Shared gSQL_phys_exam_ortho_II As String
    Public Shared gSQL_phys_exam_pictures As String
    Public Shared gSQL_phys_exam_treatments As String
    Public Shared gSQL_soap As String
    Public Shared gSQL_soap2 As String
    Public Shared gSQL_visit As String
    Public Shared gSQL_phys_exam_foot As String
    Public Shared gSQL_phys_exam_daily_treatments As String
    Public Shared gSQL_phys_exam_daily_treatments_detail As String
    Public Shared gSQL_daily_living As String

    '*** WorxFlow Controls
    Public Shared gWfPnlMain As Control
    Public Shared gWfPnlPrevNext As Control
    Public Shared gWfPnlNavigation As Control
    Public Shared gWfSplitter1 As Control
    Public Shared gWfPnlTitle As Control
    Public Shared gCmbWorkflows As Control
    Public Shared gBtnWfNext As Button
    Public Shared gBtnWfPrev As Button
    '*** Notes
    Public Shared gNotesWindow As Form
    Public Shared gNotesEditWindow As Form

    ''' <summary>
    ''' ComboBoxValues has 21 slots; LoadComboBoxValues fills keys 1 to 20 and slot 0 stays empty.
    ''' In each slot the code array and Description run in parallel by index, and the last entry is
    ''' a sentinel with code -1 and an empty description.
    ''' </summary>
    Public Shared ComboBoxValues(20) As structComboBoxValues
    ''' <summary>
    ''' Filled for keys 1 to 30 by LoadComboBoxStaticValues; each slot ends with a sentinel whose
    ''' string code is "", numeric code -1 and description "".
    ''' </summary>
    Public Shared ComboBoxStaticValues(30) As structComboBoxValues
    ''' <summary>
    ''' Fifteen slots (0 to 14), filled in row order by LoadDailyLiving and searched by
    ''' DisplayDailyLiving.
    ''' </summary>
    Public Shared gDailyLivingText(14) As structDailyLiving

    '*** Colorscheme
    Public Shared gVersion2Only As Boolean = False
    ''' <summary>
    ''' CopyPriorVisit runs the pictures template only while this is True.
    ''' </summary>
    Public Shared gCopyImageData As Boolean = False
    Public Shared gWorkflowView As Boolean = False
    Public Shared gWorkflowEdit As Boolean = False
    Public Shared gPatientView As Boolean = False
    Public Shared gPatientEdit As Boolean = False
    Public Shared gAdminView As Boolean = False
    Public Shared gAdminEdit As Boolean = False
    Public Shared gReportsView As Boolean = False
    Public Shared gReportsEdit As Boolean = False
    Public Shared gExaminationView As Boolean = False
    Public Shared gExaminationEdit As Boolean = False
    ''' <summary>
    ''' Picks which Start/End colour pair the gradient routines use; only 1 to 4 paint anything, and
    ''' any other value makes those routines return without drawing.
    ''' </summary>
    Public Shared gColorScheme As Integer = 1
    Public Shared gGradientStart1 As Color = Color.WhiteSmoke
    Public Shared gGradientEnd1 As Color = Color.LightSteelBlue
    Public Shared gGradientStart2 As Color = Color.WhiteSmoke
    Public Shared gGradientEnd2 As Color = Color.Thistle
    Public Shared gGradientStart3 As Color = Color.WhiteSmoke
    Public Shared gGradientEnd3 As Color = Color.Goldenrod
    Public Shared gGradientStart4 As Color = Color.WhiteSmoke
    Public Shared gGradientEnd4 As Color = Color.DarkGray
    Public Shared gCheckedColor1 As Color = Color.FromArgb(192, 255, 192)
    Public Shared gCheckedColor2 As Color = Color.FromArgb(255, 255, 128)
    Public Shared gCheckedColor3 As Color = Color.FromArgb(255, 224, 192)
    Public Shared gGradientLinearMode1 As System.Drawing.Drawing2D.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical


    ''' <summary>
    ''' Database NULL becomes "". Otherwise DirectCast needs the boxed value to already be a String,
    ''' so passing a numeric column raises InvalidCastException instead of converting it.
    ''' </summary>
    Public Shared Function sNullToEmpty(ByVal Value As Object) As String

        If Value Is System.DBNull.Value Then
            Return ""
        Else
            Return DirectCast(Value, String)
        End If

    End Function
    ''' <summary>
    ''' NULL becomes the default Date, midnight of 1/1/0001 (Date.MinValue), which
    ''' ComplaintBuildFullText later treats as "no onset date".
    ''' </summary>
    Public Shared Function dtNullToEmpty(ByVal Value As Object) As Date

        If Value Is System.DBNull.Value Then
            Return CType(Nothing, Date)
        Else
            Return DirectCast(Value, Date)
        End If
    End Function
    ''' <summary>
    ''' NULL becomes 0. DirectCast unboxes only a boxed Integer, so a smallint column, which arrives
    ''' as Int16, has to go through smallintNullToEmpty instead.
    ''' </summary>
    Public Shared Function intNullToEmpty(ByVal Value As Object) As Integer

        If Value Is System.DBNull.Value Then
            Return 0
        Else
            Return DirectCast(Value, Integer)
        End If

    End Function
    ''' <summary>
    ''' Unboxes an Int16 and widens it to Integer; NULL becomes 0.
    ''' </summary>
    Public Shared Function smallintNullToEmpty(ByVal Value As Object) As Integer

        If Value Is System.DBNull.Value Then
            Return 0
        Else
            Return DirectCast(Value, Short)
        End If

    End Function
    ''' <summary>
    ''' NULL becomes False; a bit column arrives as a boxed Boolean and unboxes directly.
    ''' </summary>
    Public Shared Function booleanNullToEmpty(ByVal Value As Object) As Boolean
        If Value Is DBNull.Value Then
            Return False
        Else
            Return DirectCast(Value, Boolean)
        End If
    End Function

    ''' <summary>
    ''' Returns the next key for a table as the column's maximum plus one, read through
    ''' gDBConnection1. Example: a maximum of 41 gives 42; an empty table makes MAX return NULL,
    ''' which becomes 0 and then 1. The reader is closed before returning, so the connection is free
    ''' for the caller's next command.
    ''' </summary>
    Public Shared Function GetKey( _
                  ByVal sTableName As String, _
                  ByVal sColumnName As String) _
                  As Integer

        Dim nKey As Integer = -1
        ' The aggregate is aliased with the column's own name so that dr(sColumnName) can find it
        ' below. Table and column names are pasted into the text as they are.
        Dim sSql As String = "Select max(" + sColumnName + ") " + sColumnName + " from " + sTableName

        Dim dr As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        If dr.Read Then
            nKey = swglobals.intNullToEmpty(dr(sColumnName))
            ' For an Integer, Nothing means 0, so both tests catch the same case and a maximum of
            ' 0 also yields 1.
            If nKey = 0 Or nKey = Nothing Then
                nKey = 1
            Else
                nKey = nKey + 1
            End If
        Else
            ' MAX without GROUP BY returns one row, so this branch only matters if the reader
            ' yields no row at all.
            nKey = 1
        End If
        dr.Close()
        Return nKey

    End Function

    ''' <summary>
    ''' Fills ComboBoxValues keys 1 to 20 from the database with one loader call per key;
    ''' gDBConnection1 must be open. In each call d is the code column, vc is the select expression
    ''' for the text, and alt is the column name used to read that text back. gCaseImages is
    ''' recreated first, so the case-type load (key 4) appends a fresh list instead of adding to an
    ''' old one.
    ''' </summary>
    Public Shared Function LoadComboBoxValues()

        gCaseImages = New ArrayList()

        Dim nKey As Integer
        Dim d As String
        Dim vc As String
        Dim alt As String
        nKey = 1
        d = "description"
        vc = "description"
        alt = "description"
        ' Titles use the description column as both code and text and keep string codes.
        SelectComboBoxValues(nKey, _
            "title", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)
        nKey = 2
        d = "state"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "state", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)
        nKey = 3
        d = "visit_type_id"
        vc = "description"
        alt = "description"
        ' Only active visit types are loaded, sorted explicitly by description rather than by the
        ' default second column.
        SelectComboBoxValuesWhere(nKey, _
            "visit_type", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt, _
            "status = 'Active'", _
            "description")
        nKey = 4
        d = "case_type_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "case_type", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 5
        d = "provider_id"
        ' Here vc is an expression with an alias: the query becomes "select provider_id, last_name
        ' + ', ' + first_name name from providers order by 2", giving "Last, First" text under the
        ' alias name, which alt then reads.
        vc = "last_name + ', ' + first_name name"
        alt = "name"
        SelectComboBoxValues(nKey, _
            "providers", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 6
        d = "office_id"
        vc = "name"
        alt = "name"
        SelectComboBoxValues(nKey, _
            "offices", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 7
        d = "insurance_id"
        vc = "name"
        alt = "name"
        SelectComboBoxValues(nKey, _
            "insurance", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 8
        d = "patient_id"
        vc = "last_name + ', ' + first_name name"
        alt = "name"
        ' Nothing is passed as the sort order; VB string comparison treats Nothing as equal to "",
        ' so the loader falls back to "order by 2", by name.
        SelectComboBoxValuesWhere(nKey, _
            "patient", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt, _
            " referral = 'Y' ", _
            Nothing)
        nKey = 9
        d = "wf_id"
        vc = "name"
        alt = "name"
        SelectComboBoxValues(nKey, _
            "workflows", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 10
        d = "security_id"
        vc = "name"
        alt = "name"
        SelectComboBoxValues(nKey, _
            "security", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 11
        d = "color_scheme"
        vc = "name"
        alt = "name"
        SelectComboBoxValues(nKey, _
            "color_scheme", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 12
        d = "treatment_cat_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "treatment_categories", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 13
        d = "screen_part_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "screen_part", _
            d, _
            vc, _
            DataType.DT_Number, _
            alt)
        nKey = 14
        d = "category"
        vc = "category"
        alt = "category"

        ' Key 14 is the one key the loader turns into "select distinct", so each category appears
        ' once; code and text are both the category column.
        SelectComboBoxValuesWhere(nKey, _
                                   "diagnostic_codes", _
                                   d, _
                                   vc, _
                                   DataType.DT_String, _
                                   alt, _
                                   "category is not null", _
                                   "category")

        nKey = 15
        d = "cpt_code"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "cpt_codes", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)

        ' Keys 16 to 20 pass DT_String, so their id columns are stored trimmed in sCodeValue and
        ' nCodeValue is left at 0.
        nKey = 16 ' Read Image Types
        d = "image_type_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "image_type", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)

        nKey = 17
        d = "ext_case_type_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "external_case_type", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)

        nKey = 18 ' Treatment Area Categories
        d = "treatment_area_cat_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "treatment_area_categories", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)

        nKey = 19 ' Introduction Types
        d = "introduction_type_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "introduction_types", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)

        nKey = 20 ' Prognosis Types
        d = "prognosis_type_id"
        vc = "description"
        alt = "description"
        SelectComboBoxValues(nKey, _
            "prognosis_types", _
            d, _
            vc, _
            DataType.DT_String, _
            alt)

    End Function

    ''' <summary>
    ''' Fills ComboBoxStaticValues keys 1 to 30 from fixed lists. One 31-slot buffer is reused: each
    ''' group writes from index 0 upward and LoadComboBoxStaticArray stops at the first empty slot,
    ''' so the buffer must be emptied between groups. The largest group, key 5, uses 26 slots.
    ''' </summary>
    Public Shared Function LoadComboBoxStaticValues()

        Dim ComboBoxList(30) As String
        Dim nKey As Integer

        nKey = 1
        ComboBoxList(0) = "Underweight"
        ComboBoxList(1) = "Normal"
        ComboBoxList(2) = "Robust"
        ComboBoxList(3) = "Overweight"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        ' Clearing through IList resets every element to Nothing while the array stays 31 long.
        ' Without it a shorter group would pick up the previous group's leftovers: key 6 would
        ' show L1 to L5 and then key 5's "C6", "C7" and the rest.
        CType(ComboBoxList, IList).Clear()

        nKey = 2
        ComboBoxList(0) = "Alert"
        ComboBoxList(1) = "Apprehensive"
        ComboBoxList(2) = "Cooperative"
        ComboBoxList(3) = "Orientated"
        ComboBoxList(4) = "NonOrientated"
        ComboBoxList(5) = "Antagonistic"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 3
        ComboBoxList(0) = "T1"
        ComboBoxList(1) = "T2"
        ComboBoxList(2) = "T3"
        ComboBoxList(3) = "T4"
        ComboBoxList(4) = "T5"
        ComboBoxList(5) = "T6"
        ComboBoxList(6) = "T7"
        ComboBoxList(7) = "T8"
        ComboBoxList(8) = "T9"
        ComboBoxList(9) = "T10"
        ComboBoxList(10) = "T11"
        ComboBoxList(11) = "T12"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 4
        ComboBoxList(0) = "1.0"
        ComboBoxList(1) = "1.1"
        ComboBoxList(2) = "1.2"
        ComboBoxList(3) = "1.3"
        ComboBoxList(4) = "1.4"
        ComboBoxList(5) = "1.5"
        ComboBoxList(6) = "1.6"
        ComboBoxList(7) = "1.7"
        ComboBoxList(8) = "1.8"
        ComboBoxList(9) = "1.9"
        ComboBoxList(10) = "2.0"
        ComboBoxList(11) = "2.1"
        ComboBoxList(12) = "2.2"
        ComboBoxList(13) = "2.3"
        ComboBoxList(14) = "2.4"
        ComboBoxList(15) = "2.5"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 5
        ComboBoxList(0) = "C1"
        ComboBoxList(1) = "C2"
        ComboBoxList(2) = "C3"
        ComboBoxList(3) = "C4"
        ComboBoxList(4) = "C5"
        ComboBoxList(5) = "C6"
        ComboBoxList(6) = "C7"
        ComboBoxList(7) = "T1"
        ComboBoxList(8) = "T2"
        ComboBoxList(9) = "T3"
        ComboBoxList(10) = "T4"
        ComboBoxList(11) = "T5"
        ComboBoxList(12) = "T6"
        ComboBoxList(13) = "T7"
        ComboBoxList(14) = "T8"
        ComboBoxList(15) = "T9"
        ComboBoxList(16) = "T10"
        ComboBoxList(17) = "T11"
        ComboBoxList(18) = "T12"
        ComboBoxList(19) = "L1"
        ComboBoxList(20) = "L2"
        ComboBoxList(21) = "L3"
        ComboBoxList(22) = "L4"
        ComboBoxList(23) = "L5"
        ComboBoxList(24) = "S1"
        ComboBoxList(25) = "S2"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 6
        ComboBoxList(0) = "L1"
        ComboBoxList(1) = "L2"
        ComboBoxList(2) = "L3"
        ComboBoxList(3) = "L4"
        ComboBoxList(4) = "L5"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 7
        ComboBoxList(0) = "1"
        ComboBoxList(1) = "2"
        ComboBoxList(2) = "3"
        ComboBoxList(3) = "4"
        ComboBoxList(4) = "5"
        ComboBoxList(5) = "6"
        ComboBoxList(6) = "7"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 8
        ComboBoxList(0) = "0"
        ComboBoxList(1) = ".5"
        ComboBoxList(2) = "1"
        ComboBoxList(3) = "1.5"
        ComboBoxList(4) = "2"
        ComboBoxList(5) = "2.5"
        ComboBoxList(6) = "3"
        ComboBoxList(7) = "3.5"
        ComboBoxList(8) = "4"
        ComboBoxList(9) = "4.5"
        ComboBoxList(10) = "5"
        ComboBoxList(11) = "5.5"
        ComboBoxList(12) = "6"
        ComboBoxList(13) = "6.5"
        ComboBoxList(14) = "7"
        ComboBoxList(15) = "7.5"
        ComboBoxList(16) = "8"
        ComboBoxList(17) = "8.5"
        ComboBoxList(18) = "9"
        ComboBoxList(19) = "9.5"
        ComboBoxList(20) = "10"
        ComboBoxList(21) = "10.5"
        ComboBoxList(22) = "11"
        ComboBoxList(23) = "11.5"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 9
        ComboBoxList(0) = "Caucasion"
        ComboBoxList(1) = "African American"
        ComboBoxList(2) = "Hispanic"
        ComboBoxList(3) = "Asian American"
        ComboBoxList(4) = "American Indian"
        ComboBoxList(5) = "Other"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 10
        ComboBoxList(0) = "Single"
        ComboBoxList(1) = "Married"
        ComboBoxList(2) = "Divorced"
        ComboBoxList(3) = "Separated"
        ComboBoxList(4) = "Widow"
        ComboBoxList(5) = "Widower"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 11
        ComboBoxList(0) = "Active"
        ComboBoxList(1) = "InActive"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 12
        ComboBoxList(0) = "less than 1 drink"
        ComboBoxList(1) = "1 drink"
        ComboBoxList(2) = "2 drinks"
        ComboBoxList(3) = "3 drinks"
        ComboBoxList(4) = "4 drinks"
        ComboBoxList(5) = "5 drinks"
        ComboBoxList(6) = "6 drinks"
        ComboBoxList(7) = "7 drinks"
        ComboBoxList(8) = "8 drinks"
        ComboBoxList(9) = "9 drinks"
        ComboBoxList(10) = "10 drinks"
        ComboBoxList(11) = "more than 10 drinks"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 13
        ComboBoxList(0) = "None"
        ComboBoxList(1) = "Light"
        ComboBoxList(2) = "Moderate"
        ComboBoxList(3) = "Strenuous"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 14
        ComboBoxList(0) = "Sitting"
        ComboBoxList(1) = "Standing"
        ComboBoxList(2) = "Light Labor"
        ComboBoxList(3) = "Heavy Labor"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 15
        ComboBoxList(0) = "Once"
        ComboBoxList(1) = "Once Per"
        ComboBoxList(2) = "Twice Per"
        ComboBoxList(3) = "Three Times Per"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 16
        ComboBoxList(0) = "Bi-Weekly"
        ComboBoxList(1) = "Morning"
        ComboBoxList(2) = "Afternoon"
        ComboBoxList(3) = "Evening"
        ComboBoxList(4) = "on a PRN basis"
        ComboBoxList(5) = "as needed"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 17
        ComboBoxList(0) = "for 5 minutes"
        ComboBoxList(1) = "for 10 minutes"
        ComboBoxList(2) = "for 15 minutes"
        ComboBoxList(3) = "for 20 minutes"
        ComboBoxList(4) = "for 25 minutes"
        ComboBoxList(5) = "for 30 minutes"
        ComboBoxList(6) = "for 45 minutes"
        ComboBoxList(7) = "for 60 minutes"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 18
        ComboBoxList(0) = "No"
        ComboBoxList(1) = "Mild"
        ComboBoxList(2) = "Moderate"
        ComboBoxList(3) = "Significant"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 19
        ComboBoxList(0) = "Normal"
        ComboBoxList(1) = "Flat"
        ComboBoxList(2) = "High"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 20
        ComboBoxList(0) = "Adjustments"
        ComboBoxList(1) = "Adjunctive Therapy"
        ComboBoxList(2) = "Rehabilitation"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 21
        ComboBoxList(0) = "Cervical"
        ComboBoxList(1) = "Thoracic"
        ComboBoxList(2) = "Lumbar"
        ComboBoxList(3) = "Sacrum"
        ComboBoxList(4) = "Other"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 22
        ComboBoxList(0) = "Pallative"
        ComboBoxList(1) = "Provocative"
        ComboBoxList(2) = "Quality"
        ComboBoxList(3) = "Radiating"
        ComboBoxList(4) = "Timing"
        ComboBoxList(5) = "Side Effects"
        ComboBoxList(6) = "Specifics"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 23
        ComboBoxList(0) = "Pain"
        ComboBoxList(1) = "Numbness"
        ComboBoxList(2) = "Muscle Spasms"
        ComboBoxList(3) = "Tingling"
        ComboBoxList(4) = "Burning"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 24
        ComboBoxList(0) = "Mild"
        ComboBoxList(1) = "Moderate"
        ComboBoxList(2) = "Severe"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 25
        ComboBoxList(0) = "C1"
        ComboBoxList(1) = "C2"
        ComboBoxList(2) = "C3"
        ComboBoxList(3) = "C4"
        ComboBoxList(4) = "C5"
        ComboBoxList(5) = "C6"
        ComboBoxList(6) = "C7"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 26
        ComboBoxList(0) = "less than 1 pack"
        ComboBoxList(1) = "1 pack"
        ComboBoxList(2) = "2 packs"
        ComboBoxList(3) = "3 packs"
        ComboBoxList(4) = "4 packs"
        ComboBoxList(5) = "5 packs"
        ComboBoxList(6) = "6 packs"
        ComboBoxList(7) = "7 packs"
        ComboBoxList(8) = "8 packs"
        ComboBoxList(9) = "9 packs"
        ComboBoxList(10) = "10 packs"
        ComboBoxList(11) = "more than 10 packs"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 27
        ComboBoxList(0) = "less than 1 hour"
        ComboBoxList(1) = "1 hour"
        ComboBoxList(2) = "2 hours"
        ComboBoxList(3) = "3 hours"
        ComboBoxList(4) = "4 hours"
        ComboBoxList(5) = "5 hours"
        ComboBoxList(6) = "6 hours"
        ComboBoxList(7) = "7 hours"
        ComboBoxList(8) = "8 hours"
        ComboBoxList(9) = "9 hours"
        ComboBoxList(10) = "10 hours"
        ComboBoxList(11) = "more than 10 hours"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 28
        ComboBoxList(0) = "Front"
        ComboBoxList(1) = "Back"
        ComboBoxList(2) = "Anterior"
        ComboBoxList(3) = "Posterior"
        ComboBoxList(4) = "Interior"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 29
        ComboBoxList(0) = "Auto Accident"
        ComboBoxList(1) = "Workers Comp"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

        CType(ComboBoxList, IList).Clear()

        nKey = 30
        ComboBoxList(0) = "Initial Examination"
        ComboBoxList(1) = "Re-Examination"
        ComboBoxList(2) = "Final Examination"
        LoadComboBoxStaticArray(nKey, ComboBoxList, DataType.DT_String)

    End Function

    ''' <summary>
    ''' Copies List into ComboBoxStaticValues(nKey) up to its first empty slot, growing the three
    ''' parallel arrays one entry at a time, then adds the sentinel. Example: "Active", "InActive"
    ''' gives entries 0 and 1, a sentinel at 2 with "" and -1, and arrays of length 3.
    ''' </summary>
    Public Shared Function LoadComboBoxStaticArray( _
                    ByVal nKey As Integer, _
                    List() As String, _
                    ByVal DataType As DataType)

        Dim nCodeDescription As Integer = 0
        Dim nLoop As Integer = 0

        ' nLoop stays 0 while entries are copied and jumps to the upper bound only when the
        ' following slot is empty, which ends the loop. The first slot is copied before any check,
        ' so a list with nothing in slot 0 still yields one empty entry.
        Do While nLoop < List.GetUpperBound(0)

            ' ReDim Preserve to index nCodeDescription keeps the earlier entries and adds one
            ' slot; all three arrays grow together so they stay the same length.
            ReDim Preserve ComboBoxStaticValues(nKey).sCodeValue(nCodeDescription)
            ReDim Preserve ComboBoxStaticValues(nKey).nCodeValue(nCodeDescription)
            ReDim Preserve ComboBoxStaticValues(nKey).Description(nCodeDescription)

            If DataType = DataType.DT_String Then
                ComboBoxStaticValues(nKey).sCodeValue(nCodeDescription) = List(nCodeDescription)
            Else
                ' For a non-string type the text is turned into a number by implicit conversion;
                ' every call in this class passes DT_String.
                ComboBoxStaticValues(nKey).nCodeValue(nCodeDescription) = List(nCodeDescription)
            End If
            ComboBoxStaticValues(nKey).Description(nCodeDescription) = List(nCodeDescription)
            nCodeDescription = nCodeDescription + 1
            ' Comparing with Nothing is also True for an empty string in VB, so a "" entry ends
            ' the list just as Nothing does.
            If List(nCodeDescription) = Nothing Then
                nLoop = List.GetUpperBound(0)
            End If
        Loop
        ' Sentinel entry after the real values; any leftover entries from an earlier load are cut
        ' off by this final resize.
        ReDim Preserve ComboBoxStaticValues(nKey).sCodeValue(nCodeDescription)
        ReDim Preserve ComboBoxStaticValues(nKey).nCodeValue(nCodeDescription)
        ReDim Preserve ComboBoxStaticValues(nKey).Description(nCodeDescription)

        ComboBoxStaticValues(nKey).sCodeValue(nCodeDescription) = ""
        ComboBoxStaticValues(nKey).nCodeValue(nCodeDescription) = -1
        ComboBoxStaticValues(nKey).Description(nCodeDescription) = ""

    End Function

    ''' <summary>
    ''' Same as SelectComboBoxValuesWhere with no filter and the default ordering by the second
    ''' column.
    ''' </summary>
    Public Shared Function SelectComboBoxValues( _
                        ByVal nKey As Integer, _
                        ByVal sTable As String, _
                        ByVal sCodeColumn As String, _
                        ByVal sDescriptionColumn As String, _
                        ByVal DataType As DataType, _
                        ByVal AlternateName As String)

        Call SelectComboBoxValuesWhere(nKey, _
                             sTable, _
                             sCodeColumn, _
                             sDescriptionColumn, _
                             DataType, _
                             AlternateName, _
                             "", _
                             "")

    End Function

    ''' <summary>
    ''' Builds a select of the code column and the text expression, runs it on gDBConnection1 and
    ''' stores each row into ComboBoxValues(nKey), then adds a sentinel with codes "-1" and -1 and
    ''' an empty description. Because filling restarts at index 0 and the final ReDim sets the exact
    ''' size, reloading a key replaces its arrays with the new rows plus the sentinel.
    ''' </summary>
    Public Shared Function SelectComboBoxValuesWhere( _
                         ByVal nKey As Integer, _
                         ByVal sTable As String, _
                         ByVal sCodeColumn As String, _
                         ByVal sDescriptionColumn As String, _
                         ByVal DataType As DataType, _
                         ByVal AlternateName As String, _
                         ByVal WhereClause As String, _
                         ByVal OrderBy As String)

        Dim nCodeDescription As Integer = 0
        Dim sSql As String

        ' Two callers get a different select list: key 14 gets DISTINCT, and case_type also
        ' selects picture_path, which is read further down.
        If nKey = 14 Then ' DiagnosisCodes database
            sSql = "select distinct " + sCodeColumn + ", " + sDescriptionColumn + " from " + sTable
        ElseIf sTable = "case_type" Then
            sSql = "select " + sCodeColumn + ", " + sDescriptionColumn + ", picture_path from " + sTable
        Else
            sSql = "select " + sCodeColumn + ", " + sDescriptionColumn + " from " + sTable
        End If

        ' Key 13 adds workflow items with their screen ids negated, so screen 7 appears with code
        ' -7 and cannot clash with a positive screen_part_id. An ORDER BY appended after the UNION
        ' ALL sorts the combined rows.
        If nKey = 13 Then
            sSql = sSql + " union all select screen_id * -1, name from workflow_items "
        End If

        If WhereClause <> "" Then
            sSql = sSql + " where " + WhereClause
        End If

        If OrderBy <> "" Then
            sSql = sSql + " order by " + OrderBy
        Else
            ' "order by 2" sorts by the second select-list column, the text expression.
            sSql = sSql + " order by 2 "
        End If

        Dim dr As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

        While dr.Read

            ' The arrays are resized before each row is stored, so they always have exactly one
            ' slot per row read so far.
            ReDim Preserve ComboBoxValues(nKey).sCodeValue(nCodeDescription)
            ReDim Preserve ComboBoxValues(nKey).nCodeValue(nCodeDescription)
            ReDim Preserve ComboBoxValues(nKey).Description(nCodeDescription)

            If DataType = DataType.DT_String Then
                ' String codes are trimmed and numeric codes are stored as read. The text is read
                ' from the AlternateName column, which matters when sDescriptionColumn is an
                ' aliased expression.
                ComboBoxValues(nKey).sCodeValue(nCodeDescription) = Trim(dr(sCodeColumn))
            Else
                ComboBoxValues(nKey).nCodeValue(nCodeDescription) = dr(sCodeColumn)
            End If
            ComboBoxValues(nKey).Description(nCodeDescription) = Trim(dr(AlternateName))
            ' Read the "picture_path" of the case types
            If sTable = "case_type" Then
                ' In every branch below each case_type row adds exactly one gCaseImages entry: the
                ' decoded image, or Nothing when the path is empty, the file is missing or it
                ' cannot be read. That keeps the list aligned with this key's entries. A missing
                ' file also shows a message naming the case type.
                If swglobals.sNullToEmpty(dr("picture_path")) <> Nothing And swglobals.sNullToEmpty(dr("picture_path")) <> "" Then
                    If System.IO.File.Exists(swglobals.sNullToEmpty(dr("picture_path"))) Then
                        Dim filestr As IO.FileStream = Nothing
                        Try

                            filestr = New IO.FileStream(swglobals.sNullToEmpty(dr("picture_path")), IO.FileMode.Open, IO.FileAccess.Read)
                            Dim img As System.Drawing.Image
                            img = Bitmap.FromStream(filestr)
                            filestr.Close()

                            gCaseImages.Add(img)

                        Catch ex As Exception
                            ' After a failed decode the stream is still closed, and a Nothing
                            ' placeholder keeps the alignment.
                            If filestr IsNot Nothing Then filestr.Close()
                            gCaseImages.Add(Nothing)

                        End Try
                    Else
                        gCaseImages.Add(Nothing)
                        MessageBox.Show("The file you have indicated to use for case type: " + Trim(dr(AlternateName)) + " does not exist.  Please check your settings within Administration.")
                    End If
                Else
                    gCaseImages.Add(Nothing)
                End If
            End If

            nCodeDescription = nCodeDescription + 1

        End While

        ' The reader is closed before the sentinel is added, which frees gDBConnection1 for the
        ' next loader call.
        dr.Close()

        ReDim Preserve ComboBoxValues(nKey).sCodeValue(nCodeDescription)
        ReDim Preserve ComboBoxValues(nKey).nCodeValue(nCodeDescription)
        ReDim Preserve ComboBoxValues(nKey).Description(nCodeDescription)

        ' Sentinel after the last row; an empty result leaves only this entry.
        ComboBoxValues(nKey).sCodeValue(nCodeDescription) = "-1"
        ComboBoxValues(nKey).nCodeValue(nCodeDescription) = -1
        ComboBoxValues(nKey).Description(nCodeDescription) = ""
        nCodeDescription = 1

    End Function
    ''' <summary>
    ''' Shows only the exception's message, without the stack trace; returns no value.
    ''' </summary>
    Public Shared Function GlobalErrorHandler(ByVal ex As Exception)

        MessageBox.Show(ex.Message)

    End Function
    ''' <summary>
    ''' Paints the current scheme's gradient over the whole control through a Graphics from
    ''' CreateGraphics, outside any Paint event. Nothing is drawn when the control has zero width or
    ''' height, or when gColorScheme is not 1 to 4.
    ''' </summary>
    Public Shared Sub DrawGradient(ByVal ctl As Control, ByVal lMode As Drawing2D.LinearGradientMode)
        ' LinearGradientBrush rejects a rectangle with zero width or height, so this early exit
        ' keeps the constructor from throwing for collapsed controls.
        If ctl.Width = 0 Or ctl.Height = 0 Then
            Exit Sub
        End If

        Dim brush As Brush
        Dim clientRect As Rectangle
        Dim colorFrom As Color
        Dim colorTo As Color

        If gColorScheme = 1 Then
            colorFrom = gGradientStart1
            colorTo = gGradientEnd1
        ElseIf gColorScheme = 2 Then
            colorFrom = gGradientStart2
            colorTo = gGradientEnd2
        ElseIf gColorScheme = 3 Then
            colorFrom = gGradientStart3
            colorTo = gGradientEnd3
        ElseIf gColorScheme = 4 Then
            colorFrom = gGradientStart4
            colorTo = gGradientEnd4
        Else
            Exit Sub
        End If

        ' The Graphics is created here and disposed at the end of this method.
        Dim g As Graphics = ctl.CreateGraphics()
        clientRect = New Rectangle(0, 0, ctl.Width, ctl.Height)
        Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(clientRect, colorFrom, colorTo, lMode)
        brush = lgBrush
        g.FillRectangle(brush, 0, 0, ctl.Width, ctl.Height)
        lgBrush.Dispose()
        brush.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Fills the control's full bounds into the Paint event's Graphics, so the gradient spans the
    ''' whole control however small the invalidated area is; clipping limits what actually changes
    ''' on screen.
    ''' </summary>
    Public Shared Sub DrawGradientFromPaint(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal ctl As Control, ByVal lMode As Drawing2D.LinearGradientMode)
        If ctl.Width = 0 Or ctl.Height = 0 Then
            Exit Sub
        End If

        Dim brush As Brush
        Dim clientRect As Rectangle
        Dim colorFrom As Color
        Dim colorTo As Color

        If gColorScheme = 1 Then
            colorFrom = gGradientStart1
            colorTo = gGradientEnd1
        ElseIf gColorScheme = 2 Then
            colorFrom = gGradientStart2
            colorTo = gGradientEnd2
        ElseIf gColorScheme = 3 Then
            colorFrom = gGradientStart3
            colorTo = gGradientEnd3
        ElseIf gColorScheme = 4 Then
            colorFrom = gGradientStart4
            colorTo = gGradientEnd4
        Else
            Exit Sub
        End If

        Dim g As Graphics = ctl.CreateGraphics()
        clientRect = New Rectangle(0, 0, ctl.Width, ctl.Height)
        Dim lgb As New System.Drawing.Drawing2D.LinearGradientBrush(clientRect, colorFrom, colorTo, lMode)
        brush = lgb
        e.Graphics.FillRectangle(brush, 0, 0, ctl.Width, ctl.Height)
        lgb.Dispose()
        brush.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Uses e.ClipRectangle as the gradient's rectangle, so the colours run across only the area
    ''' being repainted: if a 100-pixel-high control repaints a 20-pixel strip, that strip gets the
    ''' full start-to-end range.
    ''' </summary>
    Public Shared Sub DrawGradientFromPaint(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal lMode As Drawing2D.LinearGradientMode)
        ' Guard against an empty clip area, for which the brush constructor would throw.
        If e.ClipRectangle.Width = 0 Or e.ClipRectangle.Height = 0 Then
            Exit Sub
        End If

        Dim brush As Brush
        Dim clientRect As Rectangle
        Dim colorFrom As Color
        Dim colorTo As Color

        If gColorScheme = 1 Then
            colorFrom = gGradientStart1
            colorTo = gGradientEnd1
        ElseIf gColorScheme = 2 Then
            colorFrom = gGradientStart2
            colorTo = gGradientEnd2
        ElseIf gColorScheme = 3 Then
            colorFrom = gGradientStart3
            colorTo = gGradientEnd3
        ElseIf gColorScheme = 4 Then
            colorFrom = gGradientStart4
            colorTo = gGradientEnd4
        Else
            Exit Sub
        End If

        clientRect = e.ClipRectangle
        Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(clientRect, colorFrom, colorTo, lMode)
        brush = lgBrush
        e.Graphics.FillRectangle(brush, e.ClipRectangle)
        lgBrush.Dispose()
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' Attaches frmChild to gMdiWindowHandle and places it in the middle of the parent's client
    ''' area, 40 pixels above centre. Example: client 1000 by 700, child 400 by 300, gives X = 500 -
    ''' 200 = 300 and Y = 350 - 150 - 40 = 160. The / operator yields a Double, which is rounded
    ''' when stored in the Integer coordinate. Only Y is held at 0; a child wider than the client
    ''' area gets a negative X.
    ''' </summary>
    Public Shared Function CenterMdiWindow(ByVal frmChild As Form)

        Dim ptUpperLeft As Point

        ' Determine the size of the window
        ' and position the child to be centered

        ptUpperLeft = New System.Drawing.Point()
        ptUpperLeft.X = (gMdiWindowHandle.ClientRectangle.Width / 2) - (frmChild.Size.Width / 2)
        ptUpperLeft.Y = (gMdiWindowHandle.ClientRectangle.Height / 2) - (frmChild.Size.Height / 2) - 40
        If ptUpperLeft.Y < 0 Then
            ptUpperLeft.Y = 0
        End If

        ' Set the new window to be a child
        ' of the MDI parent window and ensure
        ' that it is visible.

        frmChild.MdiParent = gMdiWindowHandle
        ' With a Manual start position the form keeps the Location set here when shown, instead of
        ' being placed by Windows.
        frmChild.StartPosition = FormStartPosition.Manual
        frmChild.Location = ptUpperLeft

    End Function
    ''' <summary>
    ''' Detaches the shared workflow form from the MDI parent and hides it; gWorxFlow must already
    ''' be set. Returns no value.
    ''' </summary>
    Public Shared Function HideWorkflow()
        gWorxFlow.MdiParent = Nothing
        gWorxFlow.Visible = False
    End Function
    ''' <summary>
    ''' Returns the age in whole years, converted to a string. AsOf's default of 1/1/1700 stands for
    ''' "now". DateDiff in months counts month boundaries crossed, so the age starts as the floor of
    ''' months / 12. When birth and AsOf fall in the same month and AsOf's day is earlier, one year
    ''' is taken off. Example: born 15 March 2000, as of 10 March 2010, gives 120 months, so 10,
    ''' then 9 because 10 &lt; 15; as of 20 March 2010 it stays 10.
    ''' </summary>
    Public Shared Function CalcAge(ByVal Birthdate As Date, Optional ByVal AsOf As DateTime = #1/1/1700#) As String
        Dim nMonths As Decimal
        Dim nBYear As Integer
        Dim nBMonth As Int64
        Dim nCYear As Integer
        Dim nCMonth As Int64
        Dim nTempMonths As Integer
        Dim nAge As Integer

        ' Comparing with the default turns the omitted-argument case into the current date and
        ' time.
        If AsOf = #1/1/1700# Then AsOf = DateTime.Now

        ' As written, nBMonth and nCMonth receive the day of the month and nBYear and nCYear
        ' receive the month number; the checks below use them in those roles.
        nBMonth = DatePart(DateInterval.Day, Birthdate)
        nCMonth = DatePart(DateInterval.Day, AsOf)
        nBYear = DatePart(DateInterval.Month, Birthdate)
        nCYear = DatePart(DateInterval.Month, AsOf)
        nTempMonths = DateDiff(DateInterval.Month, Birthdate, AsOf)
        nMonths = nTempMonths / 12
        nAge = Math.Floor(Convert.ToDouble(nMonths))
        ' Only a same-month AsOf needs the day check; in other months the month count already
        ' gives the right number of whole years.
        If nBYear = nCYear Then
            If nCMonth < nBMonth Then
                nAge = nAge - 1
            End If
        End If

        Return nAge

    End Function
    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a SQL string literal: O'Brien becomes
    ''' O''Brien. Nothing else is changed.
    ''' </summary>
    Public Shared Function FixQuotesForSql(ByVal Sql As String) As String
        Dim s As String = Replace(Sql, "'", "''")
        Return s
    End Function
    ''' <summary>
    ''' Hashes the key's ASCII bytes with SHA-1 and returns the 20-byte digest as a 28-character
    ''' Base64 string; an empty key returns "" without hashing. Characters outside ASCII are encoded
    ''' as '?', so keys that differ only in such characters hash the same.
    ''' </summary>
    Public Shared Function CreateHash(ByVal key As String) As String
        If key = "" Then
            Return ""
        End If
        'create a byte array with the key encoded in ascii
        Dim plaintext As Byte() = Encoding.ASCII.GetBytes(key)

        'create a SHA1 object to hash plaintext
        Dim sha As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()

        'hash the bytes and save them into ciphertext
        Dim ciphertext As Byte() = sha.ComputeHash(plaintext)

        'convert the binary hash into a 64encoded string
        Return Convert.ToBase64String(ciphertext)

    End Function
    Public Shared Sub ObtainLicenseParts(ByRef FirstName As String, ByRef LastName As String, ByRef address1 As String, ByRef LicenseKey As String, ByRef Server As String)

        Dim sSql As String
        Dim dr As SqlDataReader

        sSql = "select first_name, last_name from providers where provider_id = 1"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

        dr.Read()

        FirstName = swglobals.sNullToEmpty(dr("first_name"))
        LastName = swglobals.sNullToEmpty(dr("last_name"))

        dr.Close()

        sSql = "select address1, @@servername serv from offices where office_id = 1"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

        dr.Read()

        address1 = swglobals.sNullToEmpty(dr("address1"))
        Server = swglobals.sNullToEmpty(dr("serv"))

        dr.Close()

        ' Only the first row of license_info is read.
        sSql = "select license_key from license_info"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)

        If dr.Read Then
            LicenseKey = swglobals.sNullToEmpty(dr("license_key"))
        Else
            LicenseKey = ""
        End If

        dr.Close()
    End Sub

    ''' <summary>
    ''' Recomputes the expected key by hashing the license parts plus a fixed product word and an
    ''' edition word, and compares the exact strings. The standard edition is tried first, then the
    ''' second one; a match sets the license flags and returns True. With no match it returns False
    ''' and leaves the flags unchanged.
    ''' </summary>
    Public Shared Function ValidateLicense(ByVal FirstName As String, ByVal LastName As String, ByVal address1 As String, ByVal LicenseKey As String, ByVal Server As String) As Boolean
        Dim sRaw As String
        Dim sHash As String

        ' The parts are joined without separators, so moving characters between fields gives the
        ' same hash: "ab" + "c" and "a" + "bc" produce identical input.
        sRaw = FirstName + LastName + address1 + Server + "ChiroWrite" + "Standard"
        sHash = CreateHash(sRaw)
        If LicenseKey = sHash Then
            gbLicensed = True
            gbLicensedSinger = False
            Return True
        End If
        sRaw = FirstName + LastName + address1 + Server + "ChiroWrite" + "Singer"
        sHash = CreateHash(sRaw)
        If LicenseKey = sHash Then
            gbLicensed = True
            gbLicensedSinger = True
            ' The suffix is appended on each successful call, so validating twice appends it
            ' twice.
            gMdiWindowHandle.Text = gMdiWindowHandle.Text & " SE Edition"
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the key, with quotes doubled, into license_info. The statement has no WHERE clause,
    ''' so it updates every row.
    ''' </summary>
    Public Shared Function UpdateLicense(ByVal LicenseKey As String) As Boolean
        Dim sSql As String
        Dim nRecsAffected As Int32
        sSql = "update license_info set license_key = '" + FixQuotesForSql(LicenseKey) + "'"
        nRecsAffected = dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSql)
        ' Success means exactly one row changed. An empty table (0 rows) or several rows both show
        ' the message and return False, though in the second case the rows have already been
        ' updated.
        If nRecsAffected <> 1 Then
            MessageBox.Show("There has been an error updating the License Key.  Please contact Melralin Solutions.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Packs two 16-bit values into one Integer with low in bits 0 to 15. Example: low 5, high 3
    ''' gives 3 × 65536 + 5 = 196613. Under VB's default overflow checking, a high word of
    ''' &amp;H8000 or more (32768 × 65536 = 2^31) raises OverflowException.
    ''' </summary>
    Public Shared Function MAKELONG(ByVal low As Integer, ByVal high As Integer) As Integer
        Return (low And &HFFFF) Or ((high And &HFFFF) * 65536)
    End Function

    ''' <summary>
    ''' Reverses MAKELONG through BitConverter; on a little-endian machine bytes 0 and 1 hold the
    ''' low word. Example: 196613 gives LoWord 5 and HiWord 3. Both words are signed Int16, so a
    ''' word of &amp;HFFFF comes back as -1.
    ''' </summary>
    Public Shared Function SplitInteger(ByVal Value As Integer, ByRef LoWord As Int16, ByRef HiWord As Int16)
        Dim aLong As Byte()
        ReDim aLong(3)

        aLong = BitConverter.GetBytes(Value)
        LoWord = BitConverter.ToInt16(aLong, 0)
        HiWord = BitConverter.ToInt16(aLong, 2)
    End Function

    ''' <summary>
    ''' Creates a new visit from an existing one. It takes the next visit_id, fills the placeholders
    ''' in each gSQL_ template, runs the visit insert and then each child table's insert on
    ''' gDBConnection1, and finishes with the complaints. The statements run one at a time without a
    ''' transaction, so a failure leaves whatever was already inserted; the exception is shown and
    ''' False is returned.
    ''' </summary>
    Public Shared Function CopyPriorVisit(ByVal VisitIdToCopy As Integer) As Boolean
        Dim nVisitId As Integer

        Dim sSqlNeuro As String
        Dim sSqlOrtho As String
        Dim sSqlRom As String
        Dim sSqlVM As String = Nothing
        Dim sSqlCharges As String
        Dim sSqlDiagnosis As String
        Dim sSqlOrtho2 As String
        Dim sSqlPictures As String
        Dim sSqlTreatments As String
        Dim sSqlSoap As String
        Dim sSqlSoap2 As String
        Dim sSqlVisit As String
        Dim sSqlFoot As String
        Dim sSqlDailyTreatments As String
        Dim sSqlDailyTreatmentsDetail As String
        Dim sSqlDailyLiving As String

        Try
            nVisitId = swglobals.GetKey("visits", "visit_id")
            gLastCopyVisitId = nVisitId

            ' Example: copying visit 12 into new visit 57 turns "... select visit_id_new, ... from
            ' soap where visit_id = visit_id_old" into "... select 57, ... where visit_id = 12".
            ' The replacement is plain text, and only the _old and _new tokens match, so the
            ' column name visit_id itself is left alone.
            sSqlVisit = gSQL_visit.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlVisit = sSqlVisit.Replace("visit_id_new", nVisitId.ToString)
            ' Today.ToString gives the date with a midnight time in the current culture's default
            ' format, quoted as a literal; SQL Server has to be able to parse that text.
            sSqlVisit = sSqlVisit.Replace("visit_date_new", "'" + Today.ToString + "'")

            sSqlNeuro = gSQL_phy_exam_neuro.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlNeuro = sSqlNeuro.Replace("visit_id_new", nVisitId.ToString)

            sSqlOrtho = gSQL_phy_exam_ortho.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlOrtho = sSqlOrtho.Replace("visit_id_new", nVisitId.ToString)

            sSqlRom = gSQL_phy_exam_rom.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlRom = sSqlRom.Replace("visit_id_new", nVisitId.ToString)

            sSqlVM = gSQL_phy_exam_vital_men_post.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlVM = sSqlVM.Replace("visit_id_new", nVisitId.ToString)

            sSqlCharges = gSQL_phys_exam_charges.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlCharges = sSqlCharges.Replace("visit_id_new", nVisitId.ToString)

            sSqlDiagnosis = gSQL_phys_exam_diagnosis.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlDiagnosis = sSqlDiagnosis.Replace("visit_id_new", nVisitId.ToString)

            sSqlOrtho2 = gSQL_phys_exam_ortho_II.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlOrtho2 = sSqlOrtho2.Replace("visit_id_new", nVisitId.ToString)

            sSqlPictures = gSQL_phys_exam_pictures.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlPictures = sSqlPictures.Replace("visit_id_new", nVisitId.ToString)

            sSqlTreatments = gSQL_phys_exam_treatments.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlTreatments = sSqlTreatments.Replace("visit_id_new", nVisitId.ToString)

            sSqlSoap = gSQL_soap.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlSoap = sSqlSoap.Replace("visit_id_new", nVisitId.ToString)

            sSqlSoap2 = gSQL_soap2.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlSoap2 = sSqlSoap2.Replace("visit_id_new", nVisitId.ToString)

            sSqlFoot = gSQL_phys_exam_foot.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlFoot = sSqlFoot.Replace("visit_id_new", nVisitId.ToString)

            sSqlDailyTreatments = gSQL_phys_exam_daily_treatments.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlDailyTreatments = sSqlDailyTreatments.Replace("visit_id_new", nVisitId.ToString)

            sSqlDailyTreatmentsDetail = gSQL_phys_exam_daily_treatments_detail.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlDailyTreatmentsDetail = sSqlDailyTreatmentsDetail.Replace("visit_id_new", nVisitId.ToString)

            sSqlDailyLiving = gSQL_daily_living.Replace("visit_id_old", VisitIdToCopy.ToString)
            sSqlDailyLiving = sSqlDailyLiving.Replace("visit_id_new", nVisitId.ToString)

            ' The visit row goes in first, then each child table's rows for the new id.
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlVisit)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlNeuro)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlOrtho)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlRom)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlVM)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlCharges)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlDiagnosis)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlOrtho2)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlTreatments)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlSoap)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlSoap2)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlFoot)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlDailyTreatments)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlDailyTreatmentsDetail)

            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlDailyLiving)

            ' Picture rows are copied only when gCopyImageData is set; otherwise the new visit has
            ' none.
            If gCopyImageData = True Then
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSqlPictures)
            End If

            ' Complaints are copied last, in their own routine, because each one needs a fresh
            ' complaint id and optionally its detail rows.
            CopyPatientComplaints(VisitIdToCopy, nVisitId)

        Catch ex As Exception
            ' Any failure above lands here; inserts that already ran are not undone.
            GlobalErrorHandler(ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds an INSERT ... SELECT that copies one table's rows for a visit, taking the column list
    ''' from the sysobjects/syscolumns catalog. Columns named visit_id and visit_date are selected
    ''' as the placeholders visit_id_new and visit_date_new, all others copy themselves, and the
    ''' filter is visit_id = visit_id_old. Example for a table t with visit_id, a, b: "insert into
    ''' t(visit_id,a,b) select visit_id_new,a,b from t where visit_id = visit_id_old".
    ''' </summary>
    Public Shared Function BuildVisitCopySql(ByVal TableName As String) As String
        Dim sSql As String
        Dim sSqlFrom As String
        Dim nColCount As Integer = 0

        Dim dr As SqlClient.SqlDataReader

        sSql = "insert into " + TableName + "("
        sSqlFrom = "select "

        Dim sSqlColumns As String
        ' The table name is quote-doubled only in this catalog query; the insert text below uses
        ' it as given.
        sSqlColumns = "select b.name from sysobjects a, syscolumns b where a.name = '" + FixQuotesForSql(TableName) + "' and a.id = b.id"

        ' daily_id is left out of both lists, so the copied rows get no value for it from the
        ' copy.
        If TableName = "phys_exam_daily_treatments_detail" Then
            sSqlColumns = sSqlColumns + " and b.name != 'daily_id'"
        End If

        ' These soap columns are left out of both lists, so copied soap rows do not carry their
        ' values over.
        If TableName = "soap" Then
            sSqlColumns = sSqlColumns + " and b.name not in ('onset', 'palliative', 'provocative', 'quality_sharp','quality_dull' ,'quality_stabbing', 'quality_other','quality_other_loc', 'radiating', 'radiating_where', 'sight','severity', 'timing', 'timing_other', 'nc_last','notablesymp')"
        End If

        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSqlColumns)

        While dr.Read
            ' A comma goes before every column but the first; both lists are built in the same
            ' loop, so their positions always match.
            If nColCount <> 0 Then
                sSql = sSql + ","
                sSqlFrom = sSqlFrom + ","
            End If
            sSql = sSql + dr("name")
            ' The placeholder check ignores case; GetString(0) reads the same name as dr("name").
            If dr.GetString(0).ToLower = "visit_id" Then
                sSqlFrom = sSqlFrom + "visit_id_new"
            ElseIf dr.GetString(0).ToLower = "visit_date" Then
                sSqlFrom = sSqlFrom + "visit_date_new"
            Else
                sSqlFrom = sSqlFrom + dr("name")
            End If

            nColCount = nColCount + 1
        End While

        dr.Close()

        sSql = sSql + ") "

        ' The WHERE clause ends in the visit_id_old token, which CopyPriorVisit replaces with the
        ' source visit id.
        sSqlFrom = sSqlFrom + " from " + TableName + " where visit_id = visit_id_old"

        Return sSql + sSqlFrom

    End Function

    ''' <summary>
    ''' Copies each complaint of the source visit into the new visit, with a new complaint_id from
    ''' GetKey and row_version 1. The reader over the source complaints stays open on gDBConnection2
    ''' while GetKey and the inserts use gDBConnection1.
    ''' </summary>
    Public Shared Sub CopyPatientComplaints(ByVal VisitIdToCopy As Integer, ByVal NewVisitId As Integer)
        Dim sSql2 As String
        Dim sSql As String
        Dim dr As SqlClient.SqlDataReader
        Dim sSelect As String
        Dim sInsert As String
        Dim ComplaintId As Integer
        Dim OriginalComplaintId As Integer

        sSql = "select patient_id,case_id,visit_id,image_areas_id,complaint_id from patient_complaints where visit_id = " + VisitIdToCopy.ToString
        ' Reads complaint_id by ordinal 4, so the order of this select list matters.
        dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSql)

        While dr.Read
            OriginalComplaintId = dr.GetInt32(4)
            ' Each GetKey sees the row inserted in the previous pass, so keys rise by one per
            ' complaint: with a maximum of 100 the copies get 101, 102 and so on.
            ComplaintId = GetKey("patient_complaints", "complaint_id")
            sInsert = "insert into patient_complaints (patient_id,case_id,visit_id,image_areas_id,complaint_id,sequence_no,feeling_today,assessment_today,location,pain_level,pain_type"
            sSelect = "select patient_id,case_id," + NewVisitId.ToString + ",image_areas_id," + ComplaintId.ToString + ",sequence_no,feeling_today,assessment_today,location,pain_level,pain_type"

            ' With "All", the extended columns are copied too, including original_complaint_id,
            ' and both lists grow in the same order so the columns line up.
            If gComplaintCopyLevel = "All" Then
                sInsert = sInsert + ",onset,severity,overall_comments,onset_comments,pallative_comments,provocative_comments,quality_comments,radiating_comments,site_comments,timing_comments,side_effects_comments,specifics_comments, original_complaint_id"
                sSelect = sSelect + ",onset,severity,overall_comments,onset_comments,pallative_comments,provocative_comments,quality_comments,radiating_comments,site_comments,timing_comments,side_effects_comments,specifics_comments, original_complaint_id"
            End If

            sInsert = sInsert + ",row_version) "

            ' The select picks only the one original row by visit and complaint id; patient_id,
            ' case_id and the other columns come from it unchanged.
            sSelect = sSelect + ",1 from patient_complaints where visit_id = " + VisitIdToCopy.ToString + " and complaint_id = " + OriginalComplaintId.ToString

            sSql = sInsert + " " + sSelect
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSql)

            ' With "All", the option rows are copied as well, pointed at the new complaint id.
            If gComplaintCopyLevel = "All" Then
                sSql2 = "insert into patient_complaints_detail (complaint_id,option_id,option_type_id,row_version)"
                sSelect = "select " + ComplaintId.ToString + "," + "option_id,option_type_id,1 from patient_complaints_detail where complaint_id = " + OriginalComplaintId.ToString
                sSql = sSql2 + " " + sSelect
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSql)
            End If
        End While

        dr.Close()


    End Sub

    ''' <summary>
    ''' Returns the path unchanged unless gUseUNCPaths is set; otherwise the shared library converts
    ''' it.
    ''' </summary>
    Public Shared Function GetUNCPath(ByVal Path As String) As String
        If gUseUNCPaths = False Then
            Return Path
        End If

        Dim result As String = Melralin.Solutions.sharplibrary.ShareCollection.PathToUnc(Path)
        Return result

    End Function

    ''' <summary>
    ''' Reads a script file as ASCII and runs each chunk that comes before a marker string as one
    ''' batch on gDBConnection1; text after the last marker is never run. The first failure shows
    ''' two messages and returns False, and batches already run stay applied. On success the file
    ''' can be renamed to .sqo, replacing any existing file of that name.
    ''' </summary>
    Public Shared Function ApplySqlFileToDb(ByVal SqlFile As String, ByVal RenameFile As Boolean) As Boolean
        Dim sr As System.IO.StreamReader
        Dim sSql As String
        Dim sFullText As String
        Dim nPos As Integer
        Dim sPattern As String = "PPT_GO_NOW!_PPT_GO_NOW!"
        Dim sNewFileName As String

        ' gMdiStatusBar must be assigned before this call.
        gMdiStatusBar.Text = "Updating Database with file: " + SqlFile

        sr = New System.IO.StreamReader(SqlFile, System.Text.Encoding.ASCII, False)
        sFullText = sr.ReadToEnd
        sr.Close()

        ' InStr is 1-based and returns 0 when the marker is missing; "nPos <> Nothing" means nPos
        ' <> 0 for an Integer.
        nPos = InStr(sFullText, sPattern)
        While nPos <> Nothing
            Try
                ' Example: "AB" + marker + CRLF + "CD" + marker gives nPos 3 and a batch of
                ' Substring(0, 2) = "AB".
                sSql = sFullText.Substring(0, nPos - 1)
                dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSql)
                ' Remove(0, nPos + 23) drops the batch, the 23-character marker and one more
                ' character; in the example 3 + 23 = 26 removes "AB", the marker and the CR,
                ' leaving LF + "CD" + marker for the next pass.
                sFullText = sFullText.Remove(0, nPos + sPattern.Length)
                nPos = InStr(sFullText, sPattern)
            Catch ex As Exception
                MessageBox.Show(SqlFile + ": There was a problem updating the ChiroWrite database.  Please contact Melralin Solutions for assistance.")
                MessageBox.Show(ex.ToString)
                ApplySqlFileToDb = False
                Exit Function
            End Try
        End While

        ' The rename runs only after every batch succeeded, so a failed file keeps its name.
        If RenameFile = True Then
            Try
                sNewFileName = SqlFile + ".sqo"
                If System.IO.File.Exists(sNewFileName) Then
                    System.IO.File.Delete(sNewFileName)
                End If
                System.IO.File.Move(SqlFile, sNewFileName)
            Catch ex As Exception
                MessageBox.Show(SqlFile + ": There was a problem renaming the file.  Please contact Melralin Solutions for assistance.")
                MessageBox.Show(ex.ToString)
                ApplySqlFileToDb = False
                Exit Function
            End Try
        End If
        ApplySqlFileToDb = True

    End Function

    ''' <summary>
    ''' Builds one treatment's text with RTF control words. Style 1 wraps it in "{\rtf1 ... }" and
    ''' puts the duration on its own paragraph; other styles keep \b and \par but have no wrapper
    ''' and join the duration with " / ". Empty arguments leave out their part. Example, Style 1:
    ''' Ice, 3, week, 15, 2, week gives "{\rtf1 \b Ice \b0 \par      3x per week for 15 minutes \par
    ''' duration of 2 weeks }".
    ''' </summary>
    Public Shared Function FormatSelectedTreatment(ByVal Treatment As String, ByVal Count As String, ByVal Freq As String, ByVal Time As String, ByVal Duration As String, ByVal DurationSpan As String, ByVal DiagnosisId As String, ByVal Purpose As String, ByVal Style As Integer) As String

        If Style = 1 Then
            FormatSelectedTreatment = "{\rtf1 "
        End If

        FormatSelectedTreatment = FormatSelectedTreatment & "\b " & Treatment & " \b0 \par "

        If Count <> "" Then
            FormatSelectedTreatment = FormatSelectedTreatment & "     " & Count & "x"
        End If
        If Freq <> "" Then
            ' These two frequencies are complete phrases, so they get no "per".
            If Freq = "on a PRN basis" Or Freq = "as needed" Then
                FormatSelectedTreatment = FormatSelectedTreatment & " " & Freq
            Else
                FormatSelectedTreatment = FormatSelectedTreatment & " per " & Freq
            End If
        End If
        If Time <> "" Then
            FormatSelectedTreatment = FormatSelectedTreatment & " for " & Time & " minutes"
        End If

        If Duration <> "" And DurationSpan <> "" Then
            If Style = 1 Then
                ' Only "1" keeps the span singular; any other duration, "0" included, adds "s".
                If Duration = "1" Then
                    FormatSelectedTreatment = FormatSelectedTreatment & " \par" & "     " & "duration of 1 " & DurationSpan
                Else
                    FormatSelectedTreatment = FormatSelectedTreatment & " \par" & "     " & "duration of " & Duration & " " & DurationSpan & "s"
                End If
            Else
                If Duration = "1" Then
                    FormatSelectedTreatment = FormatSelectedTreatment & " / " & "duration of 1 " & DurationSpan
                Else
                    FormatSelectedTreatment = FormatSelectedTreatment & " / " & "duration of " & Duration & " " & DurationSpan & "s"
                End If
            End If
        End If

        If Purpose <> "" Then
            FormatSelectedTreatment = FormatSelectedTreatment & " \par" & "     " & Purpose
        End If

        ' Each matching diagnostic_codes row adds a "for diagnosis code - description" paragraph;
        ' the id is quote-doubled into a literal and the lookup runs on gDBConnection2.
        If DiagnosisId <> "" Then
            Dim sSql As String
            Dim dr As SqlClient.SqlDataReader

            sSql = "select code, description from diagnostic_codes where diagnostic_id = '" + FixQuotesForSql(DiagnosisId) + "'"

            dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSql)
            While dr.Read

                FormatSelectedTreatment = FormatSelectedTreatment & " \par" & "     " & "for diagnosis " & swglobals.sNullToEmpty(dr(0)) & " - " & swglobals.sNullToEmpty(dr(1))

            End While
            dr.Close()

        End If
        ' The closing brace matches the opening one added only for Style 1. The result is returned
        ' through the function name, which starts as Nothing and is treated as "" by &.
        If Style = 1 Then
            FormatSelectedTreatment = FormatSelectedTreatment & " }"
        End If

    End Function

    ''' <summary>
    ''' Counts non-overlapping occurrences of substring in value and returns the count.
    ''' </summary>
    Public Shared Function CountDistinctIndexesOf(ByVal substring As String, ByVal value As String) As Integer
        Dim nIndexPos As Integer
        Dim nStartIndex As Integer
        Dim nCount As Integer
        nCount = 0
        nStartIndex = 0
        nIndexPos = InStr(value, substring)
        While nIndexPos <> Nothing
            nCount = nCount + 1
            ' The next search starts just past the match, so matches do not overlap: "aa" in
            ' "aaaa" is found at 1, then at 3, then not from 5, giving 2 rather than 3. InStr
            ' returns 0 once the start passes the end.
            nStartIndex = nIndexPos + substring.Length
            nIndexPos = InStr(nStartIndex, value, substring)
        End While

        Return nCount

    End Function

    ''' <summary>
    ''' Copies every daily_living_text row, in the order the query returns them, into
    ''' gDailyLivingText starting at slot 0; the array holds 15 slots. NULL statements become "".
    ''' Slots past the rows read keep whatever they held, since nothing clears them.
    ''' </summary>
    Public Shared Function LoadDailyLiving()

        Dim dr As SqlClient.SqlDataReader
        Dim nIndex As Integer
        Dim sSql As String

        sSql = "select screen_id, statement_1, statement_2, statement_3, statement_4, statement_5, statement_6 from daily_living_text"
        dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        While dr.Read
            ' nIndex starts at 0, the Integer default.
            gDailyLivingText(nIndex).ScreenId = swglobals.intNullToEmpty(dr.GetInt32(0))
            gDailyLivingText(nIndex).sStatement1 = swglobals.sNullToEmpty(dr(1))
            gDailyLivingText(nIndex).sStatement2 = swglobals.sNullToEmpty(dr(2))
            gDailyLivingText(nIndex).sStatement3 = swglobals.sNullToEmpty(dr(3))
            gDailyLivingText(nIndex).sStatement4 = swglobals.sNullToEmpty(dr(4))
            gDailyLivingText(nIndex).sStatement5 = swglobals.sNullToEmpty(dr(5))
            gDailyLivingText(nIndex).sStatement6 = swglobals.sNullToEmpty(dr(6))
            nIndex = nIndex + 1
        End While
        dr.Close()

    End Function

    ''' <summary>
    ''' Searches every slot for ScreenId; for each match the six controls get their statements, and
    ''' any control whose statement is empty is hidden. Nothing here makes a control visible again,
    ''' so one hidden earlier stays hidden. Slots LoadDailyLiving did not fill have ScreenId 0 and
    ''' statements equal to "", so a ScreenId of 0 matches them.
    ''' </summary>
    Public Shared Function DisplayDailyLiving(ByVal ScreenId As Integer, ByVal ctl1 As Control, ByVal ctl2 As Control, ByVal ctl3 As Control, ByVal ctl4 As Control, ByVal ctl5 As Control, ByVal ctl6 As Control)

        Dim nIndex As Integer
        While nIndex <= gDailyLivingText.GetUpperBound(0)
            ' Every slot is checked, so if several slots share a ScreenId they are applied in
            ' turn.
            If gDailyLivingText(nIndex).ScreenId = ScreenId Then
                If gDailyLivingText(nIndex).sStatement1 <> "" Then
                    ctl1.Text = gDailyLivingText(nIndex).sStatement1
                Else
                    ctl1.Visible = False
                End If
                If gDailyLivingText(nIndex).sStatement2 <> "" Then
                    ctl2.Text = gDailyLivingText(nIndex).sStatement2
                Else
                    ctl2.Visible = False
                End If
                If gDailyLivingText(nIndex).sStatement3 <> "" Then
                    ctl3.Text = gDailyLivingText(nIndex).sStatement3
                Else
                    ctl3.Visible = False
                End If
                If gDailyLivingText(nIndex).sStatement4 <> "" Then
                    ctl4.Text = gDailyLivingText(nIndex).sStatement4
                Else
                    ctl4.Visible = False
                End If
                If gDailyLivingText(nIndex).sStatement5 <> "" Then
                    ctl5.Text = gDailyLivingText(nIndex).sStatement5
                Else
                    ctl5.Visible = False
                End If
                If gDailyLivingText(nIndex).sStatement6 <> "" Then
                    ctl6.Text = gDailyLivingText(nIndex).sStatement6
                Else
                    ctl6.Visible = False
                End If
            End If
            nIndex = nIndex + 1
        End While

    End Function

    ''' <summary>
    ''' Needs the tooltip's window to exist, since GetNativeWindow throws before it is created. On
    ''' older systems the style is left as it was.
    ''' </summary>
    Public Shared Sub SetBalloonStyle(ByVal toolTip As ToolTip)
        ' SetWindowLong replaces the whole style, so any style bits the tooltip had before are
        ' dropped in favour of popup, no-fade and balloon.
        If Environment.OSVersion.Version >= New Version(5, 1) Then
            Dim window As NativeWindow = GetNativeWindow(toolTip)
            ' Windows XP or higher
            SetWindowLong(window.Handle, GWL_STYLE, WS_POPUP Or TTS_NOFADE Or TTS_BALLOON)
        End If
    End Sub

    ''' <summary>
    ''' ColorTranslator.ToWin32 gives a COLORREF with red in the low byte: pure red becomes 255 and
    ''' pure blue &amp;HFF0000. The colour goes to the tooltip in wParam of TTM_SETTIPBKCOLOR.
    ''' </summary>
    Public Shared Sub SetBackColor(ByVal toolTip As ToolTip, ByVal color As Color)
        Dim colorref As Integer = ColorTranslator.ToWin32(color)
        Dim window As NativeWindow = GetNativeWindow(toolTip)
        SendMessage(window.Handle.ToInt32(), TTM_SETTIPBKCOLOR, colorref, 0)
    End Sub

    ''' <summary>
    ''' Reads the ToolTip's non-public field named "window" by reflection to get the native window
    ''' behind it, so it depends on that internal framework field.
    ''' </summary>
    Private Shared Function GetNativeWindow(ByVal toolTip As ToolTip) As NativeWindow
        Dim windowField As Reflection.FieldInfo = toolTip.GetType.GetField("window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static)
        Dim window As NativeWindow = windowField.GetValue(toolTip)
        ' A zero handle means the tooltip window has not been created yet; the caller gets an
        ' ArgumentNullException instead of sending a message to nowhere.
        If window.Handle.ToInt32() = 0 Then
            Throw New ArgumentNullException("window handle is not crated.")
        End If
        Return window
    End Function

    ''' <summary>
    ''' Looks up the patient and case of a visit on gDBConnection2 and delegates to the
    ''' three-argument version. With no visit row both stay 0, and that version searches for patient
    ''' 0 and case 0.
    ''' </summary>
    Public Shared Function PatientComplaintsPopulate(ByVal VisitId As Integer) As ArrayList

        Dim PatientId As Integer
        Dim CaseId As Integer

        Dim sSql As String = "select patient_id, case_id from visits where visit_id = " + VisitId.ToString
        Dim dr As SqlClient.SqlDataReader
        Dim el As New ArrayList

        dr = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSql)

        While dr.Read
            PatientId = swglobals.intNullToEmpty(dr(0))
            CaseId = swglobals.intNullToEmpty(dr(1))
        End While

        dr.Close()

        ' The reader is already closed here, so the three-argument version can use gDBConnection2
        ' for its own reader.
        el = PatientComplaintsPopulate(PatientId, CaseId, VisitId)

        Return el

    End Function

    ''' <summary>
    ''' Uses the current patient, case and visit globals.
    ''' </summary>
    Public Shared Function PatientComplaintsPopulate() As ArrayList
        Dim el As New ArrayList
        el = PatientComplaintsPopulate(gnCurrentPatientId, gnCurrentCaseId, gnCurrentVisitId)
        Return el

    End Function

    ''' <summary>
    ''' Returns one structPatientCompliants per complaint, ordered by sequence_no. Each gets its
    ''' fields from the complaint row, option lists from the detail rows, a narrative from
    ''' ComplaintBuildFullText and comma-joined print texts. The complaint reader stays open on
    ''' gDBConnection2 while each complaint's detail query runs on gDBConnection3. Complaints whose
    ''' image area has no image_areas row are dropped by the join.
    ''' </summary>
    Public Shared Function PatientComplaintsPopulate(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal VisitId As Integer) As ArrayList

        Dim el As New ArrayList
        Dim sSql As String
        Dim drComplaint As SqlClient.SqlDataReader
        Dim drDetails As SqlClient.SqlDataReader

        Dim sComplaintType As String
        Dim pallative As New ArrayList
        Dim provocative As New ArrayList
        Dim quality As New ArrayList
        Dim radiating As New ArrayList
        Dim site As New ArrayList
        Dim timing As New ArrayList
        Dim sideeffects As New ArrayList
        Dim specifics As New ArrayList

        Dim caSpecificsPrint1 As New ArrayList
        Dim caQualityPrint1 As New ArrayList
        Dim caSidesPrint1 As New ArrayList
        Dim caTimingPrint1 As New ArrayList
        Dim caRadiatingPrint1 As New ArrayList
        Dim caProvocativePrint1 As New ArrayList
        Dim caPallativePrint1 As New ArrayList

        Dim caProvocativePrint2 As New ArrayList
        Dim caProvocativePrint3 As New ArrayList
        Dim caPallativePrint2 As New ArrayList
        Dim caPallativePrint3 As New ArrayList

        Dim caQualityPrint2 As New ArrayList
        Dim caQualityPrint3 As New ArrayList
        Dim caSidesPrint2 As New ArrayList
        Dim caSidesPrint3 As New ArrayList

        Dim caSpecificsPrint2 As New ArrayList
        Dim caSpecificsPrint3 As New ArrayList
        Dim caTimingPrint2 As New ArrayList
        Dim caTimingPrint3 As New ArrayList

        Dim caRadiatingPrint2 As New ArrayList
        Dim caRadiatingPrint3 As New ArrayList

        Dim pc As New structPatientCompliants

        ' Fields are read by position below, with 7 as the area description and 17 as
        ' onset_comments, so adding or reordering select-list columns shifts every ordinal.
        sSql = "select a.image_areas_id, complaint_id, onset,location,severity,pain_level,a.overall_comments, b.description, " + _
                "pallative_comments,provocative_comments,quality_comments,radiating_comments,site_comments,timing_comments," + _
                "side_effects_comments,specifics_comments, a.sequence_no, onset_comments, b.coordinates, feeling_today, assessment_today, pain_type, frequency, new_condition, a.body_side, onset_at_accident, onset_after_accident " + _
                "from patient_complaints a, image_areas b where a.patient_id = " + PatientId.ToString + _
                " and case_id = " + CaseId.ToString + " and visit_id = " + VisitId.ToString + " and a.image_areas_id = b.image_areas_id "

        sSql = sSql & " order by a.sequence_no"

        ' This reader is held open across the whole loop, so nothing else may use gDBConnection2
        ' until it is closed.
        drComplaint = dbHelper.ExecuteReader(gDBConnection2, CommandType.Text, sSql)

        While drComplaint.Read


            ' The lists are reused for every complaint and emptied here so options from the
            ' previous complaint don't carry over.
            pallative.Clear()
            provocative.Clear()

            quality.Clear()
            radiating.Clear()
            site.Clear()
            timing.Clear()
            sideeffects.Clear()
            specifics.Clear()

            caSpecificsPrint1.Clear()
            caQualityPrint1.Clear()
            caSidesPrint1.Clear()
            caTimingPrint1.Clear()
            caRadiatingPrint1.Clear()
            caProvocativePrint1.Clear()
            caPallativePrint1.Clear()

            caProvocativePrint2.Clear()
            caProvocativePrint3.Clear()
            caPallativePrint2.Clear()
            caPallativePrint3.Clear()

            caQualityPrint2.Clear()
            caQualityPrint3.Clear()
            caSidesPrint2.Clear()
            caSidesPrint3.Clear()

            caSpecificsPrint2.Clear()
            caSpecificsPrint3.Clear()
            caTimingPrint2.Clear()
            caTimingPrint3.Clear()

            caRadiatingPrint2.Clear()
            caRadiatingPrint3.Clear()

            ' Resetting pc puts every field back to its default before filling, so optional text
            ' from the previous complaint cannot remain.
            pc = Nothing


            pc.Onset = dtNullToEmpty(drComplaint(2))
            pc.Location = sNullToEmpty(drComplaint(3))
            pc.Severity = sNullToEmpty(drComplaint(4))
            pc.PainLevel = sNullToEmpty(drComplaint(5))

            pc.PainType = sNullToEmpty(drComplaint(21))
            pc.Frequency = sNullToEmpty(drComplaint(22))
            pc.NewCondition = sNullToEmpty(drComplaint(23))
            pc.BodySide = sNullToEmpty(drComplaint(24))
            pc.OnsetAtAccident = sNullToEmpty(drComplaint(25))
            pc.OnsetAfterAccident = sNullToEmpty(drComplaint(26))
            pc.FeelingToday = sNullToEmpty(drComplaint(19))
            pc.AssessmentToday = sNullToEmpty(drComplaint(20))

            pc.OverallComments = sNullToEmpty(drComplaint(6))
            ' Ids are kept as strings; the detail query below pastes ComplaintId straight into its
            ' text.
            pc.ComplaintId = drComplaint(1).ToString
            pc.SequenceNo = drComplaint(16).ToString
            pc.ImageAreaId = drComplaint(0).ToString

            ' comment components

            sComplaintType = sNullToEmpty(drComplaint(17))

            ' Despite the variable's name, this holds onset_comments from ordinal 17.
            pc.OnsetComment = sComplaintType
            pc.PallativeComment = sNullToEmpty(drComplaint(8))
            pc.ProvocativeComment = sNullToEmpty(drComplaint(9))
            pc.QualityComment = sNullToEmpty(drComplaint(10))
            pc.RadiatingComment = sNullToEmpty(drComplaint(11))
            pc.SideEffectsComment = sNullToEmpty(drComplaint(14))
            pc.SpecificsComment = sNullToEmpty(drComplaint(15))
            pc.TimingComment = sNullToEmpty(drComplaint(13))

            ' Detail rows are joined through the option tables and sorted by option description,
            ' then sequence. Each row's option type picks its list; print_desc1 to print_desc3 go
            ' to the matching print lists, Site keeps only its description, and unknown types are
            ' skipped.
            sSql = "select c.description, d.option_type, d.description, b.sequence_no, a.option_type_id, d.print_desc1, d.print_desc2, d.print_desc3 "
            sSql = sSql + " from patient_complaints_detail a, image_areas_options_types b, image_areas_options c, image_option_types d "
            sSql = sSql + " where a.complaint_id = " + pc.ComplaintId.ToString + " and a.option_id = b.option_id and a.option_type_id = b.option_type_id and b.option_id = c.option_id and b.option_type_id = d.option_type_id "
            sSql = sSql + "order by 1,4"
            ' The detail reader runs on a third connection because both other readers may be in
            ' use.
            drDetails = dbHelper.ExecuteReader(gDBConnection3, CommandType.Text, sSql)

            While drDetails.Read

                ' The type is trimmed and then compared exactly and case-sensitively against the
                ' names below.
                sComplaintType = drDetails.GetString(1).Trim

                If sComplaintType = "Pallative" Then
                    pallative.Add(drDetails.GetString(2))
                    caPallativePrint1.Add(drDetails.GetString(5))
                    caPallativePrint2.Add(drDetails.GetString(6))
                    caPallativePrint3.Add(drDetails.GetString(7))
                ElseIf sComplaintType = "Provocative" Then
                    provocative.Add(drDetails.GetString(2))
                    caProvocativePrint1.Add(drDetails.GetString(5))
                    caProvocativePrint2.Add(drDetails.GetString(6))
                    caProvocativePrint3.Add(drDetails.GetString(7))
                ElseIf sComplaintType = "Quality" Then
                    quality.Add(drDetails.GetString(2))
                    caQualityPrint1.Add(drDetails.GetString(5))
                    caQualityPrint2.Add(drDetails.GetString(6))
                    caQualityPrint3.Add(drDetails.GetString(7))
                ElseIf sComplaintType = "Radiating" Then
                    radiating.Add(drDetails.GetString(2))
                    caRadiatingPrint1.Add(drDetails.GetString(5))
                    caRadiatingPrint2.Add(drDetails.GetString(6))
                    caRadiatingPrint3.Add(drDetails.GetString(7))
                ElseIf sComplaintType = "Site" Then
                    ' Site items have no print variants, so only the description list grows.
                    site.Add(drDetails.GetString(2))
                ElseIf sComplaintType = "Timing" Then
                    timing.Add(drDetails.GetString(2))
                    caTimingPrint1.Add(drDetails.GetString(5))
                    caTimingPrint2.Add(drDetails.GetString(6))
                    caTimingPrint3.Add(drDetails.GetString(7))
                ElseIf sComplaintType = "Side Effects" Then
                    sideeffects.Add(drDetails.GetString(2))
                    caSidesPrint1.Add(drDetails.GetString(5))
                    caSidesPrint2.Add(drDetails.GetString(6))
                    caSidesPrint3.Add(drDetails.GetString(7))
                ElseIf sComplaintType = "Specifics" Then
                    specifics.Add(drDetails.GetString(2))
                    caSpecificsPrint1.Add(drDetails.GetString(5))
                    caSpecificsPrint2.Add(drDetails.GetString(6))
                    caSpecificsPrint3.Add(drDetails.GetString(7))
                End If

            End While

            drDetails.Close()

            ' Set the ComplaintArea variable in the PatientComplaints array
            If pc.BodySide <> "" Then
                pc.BodySide = pc.BodySide + " "
            End If
            ' A body side is followed by a space, so "Left" and "Shoulder" give "Left Shoulder".
            ' All three area fields start from this, and ComplaintBuildFullText may then overwrite
            ' ComplaintArea and Print1ComplaintArea.
            pc.ComplaintOriginalArea = pc.BodySide + drComplaint.GetString(7)
            pc.ComplaintArea = pc.BodySide + drComplaint.GetString(7)
            pc.Print1ComplaintArea = pc.BodySide + drComplaint.GetString(7)

            ' pc is passed ByRef, so the builder also fills the section texts, the option lists,
            ' FullTextNoNewline and DetailsAvailable on it; FullText is set from the return value
            ' afterwards. The onset argument is the Date's short-date text, which is 1/1/0001 in
            ' US formats when the column was NULL.
            pc.FullText = ComplaintBuildFullText(pc, drComplaint.GetString(7), pc.Onset.ToShortDateString, pc.Location, pc.Severity, _
            pc.PainLevel, pc.OverallComments, pallative, provocative, quality, _
            radiating, site, timing, sideeffects, _
            specifics, pc.OnsetComment, pc.PallativeComment, pc.ProvocativeComment, pc.QualityComment, _
            pc.RadiatingComment, pc.SideEffectsComment, pc.SpecificsComment, pc.TimingComment, caSpecificsPrint1)

            ' Each print text is the lower-cased, comma-joined list, for example "sitting,
            ' standing"; an empty list gives "".
            pc.PallativePrint1 = ComplaintGetSelectedItems(caPallativePrint1)
            pc.PallativePrint2 = ComplaintGetSelectedItems(caPallativePrint2)
            pc.PallativePrint3 = ComplaintGetSelectedItems(caPallativePrint3)
            pc.ProvocativePrint1 = ComplaintGetSelectedItems(caProvocativePrint1)
            pc.ProvocativePrint2 = ComplaintGetSelectedItems(caProvocativePrint2)
            pc.ProvocativePrint3 = ComplaintGetSelectedItems(caProvocativePrint3)
            pc.QualityPrint1 = ComplaintGetSelectedItems(caQualityPrint1)
            pc.QualityPrint2 = ComplaintGetSelectedItems(caQualityPrint2)
            pc.QualityPrint3 = ComplaintGetSelectedItems(caQualityPrint3)
            pc.RadiatingPrint1 = ComplaintGetSelectedItems(caRadiatingPrint1)
            pc.RadiatingPrint2 = ComplaintGetSelectedItems(caRadiatingPrint2)
            pc.RadiatingPrint3 = ComplaintGetSelectedItems(caRadiatingPrint3)
            pc.TimingPrint1 = ComplaintGetSelectedItems(caTimingPrint1)
            pc.TimingPrint2 = ComplaintGetSelectedItems(caTimingPrint2)
            pc.TimingPrint3 = ComplaintGetSelectedItems(caTimingPrint3)
            pc.SideEffectsPrint1 = ComplaintGetSelectedItems(caSidesPrint1)
            pc.SideEffectsPrint2 = ComplaintGetSelectedItems(caSidesPrint2)
            pc.SideEffectsPrint3 = ComplaintGetSelectedItems(caSidesPrint3)
            pc.SpecificsPrint1 = ComplaintGetSelectedItems(caSpecificsPrint1)
            pc.SpecificsPrint2 = ComplaintGetSelectedItems(caSpecificsPrint2)
            pc.SpecificsPrint3 = ComplaintGetSelectedItems(caSpecificsPrint3)

            el.Add(pc)
        End While

        drComplaint.Close()

        Return el

    End Function

    ''' <summary>
    ''' Builds the complaint narrative in this order: Specifics, Onset, a Frequency/Severity/Pain
    ''' Level line, Comments, Better When, Worse When, Quality, Radiating, Timing, Side Effects.
    ''' Each section starts with a newline and feeds three outputs: the returned multi-line text,
    ''' the "; "-joined FullTextNoNewline, and its own field on AreaComplaints with the leading
    ''' newline removed. Onset, frequency, severity, comments and the option sections set
    ''' DetailsAvailable; Specifics and pain level alone do not.
    ''' </summary>
    Private Shared Function ComplaintBuildFullText(ByRef AreaComplaints As structPatientCompliants, _
    ByVal ComplaintArea As String, _
    ByVal onset As String, _
    ByVal location As String, _
    ByVal severity As String, _
    ByVal painlevel As String, _
    ByVal overallComments As String, _
    ByVal PallativeDetail As ArrayList, _
    ByVal ProvocativeDetail As ArrayList, _
    ByVal QualityDetail As ArrayList, _
    ByVal RadiatingDetail As ArrayList, _
    ByVal SiteDetail As ArrayList, _
    ByVal TimingDetail As ArrayList, _
    ByVal SideEffectsDetail As ArrayList, _
    ByVal SpecificsDetail As ArrayList, _
    ByVal OnsetComments As String, _
    ByVal PallativeComments As String, _
    ByVal ProvocativeComments As String, _
    ByVal QualityComments As String, _
    ByVal RadiatingComments As String, _
    ByVal SideEffectsComments As String, _
    ByVal SpecificsComments As String, _
    ByVal TimingComments As String, _
    ByVal SpecificsPrint1 As ArrayList) As String

        Dim FullText As String = ""
        Dim sTmp As String
        Dim sOnset As String
        ' FullTextNoNewline is rebuilt from empty on every call.
        AreaComplaints.FullTextNoNewline = ""

        ' A NULL onset arrives as the minimum date, so it is checked both as the literal US text
        ' and as that date's short form in the current culture.
        If onset = "1/1/0001" Or onset = Date.MinValue.ToShortDateString Then
            onset = ""
        End If

        sOnset = ""
        ' The onset falls back from the date to the at-accident text and then to the
        ' after-accident text.
        If onset <> "" And onset <> "1/1/0001" Then
            sOnset = onset
        ElseIf AreaComplaints.OnsetAtAccident <> "" Then
            sOnset = AreaComplaints.OnsetAtAccident
        ElseIf AreaComplaints.OnsetAfterAccident <> "" Then
            sOnset = AreaComplaints.OnsetAfterAccident
        End If

        ' With specifics items the area name is replaced by the joined, lower-cased list, with its
        ' print form taken from SpecificsPrint1, and any comments go on their own unlabelled line.
        ' With comments only, they appear under a "Specifics:" label.
        If SpecificsDetail.Count > 0 Or SpecificsComments <> "" Then
            sTmp = ""
            If SpecificsDetail.Count > 0 Then
                AreaComplaints.ComplaintArea = ComplaintGetSelectedItems(SpecificsDetail)
                AreaComplaints.Print1ComplaintArea = ComplaintGetSelectedItems(SpecificsPrint1)
                ' For image area 26 the original area name is kept after the specifics list.
                If AreaComplaints.ImageAreaId = 26 Then
                    AreaComplaints.ComplaintArea = AreaComplaints.ComplaintArea + " " + AreaComplaints.ComplaintOriginalArea
                End If
                If SpecificsComments <> "" Then
                    sTmp = sTmp + vbNewLine & SpecificsComments & vbNewLine
                End If
            Else
                sTmp = sTmp & vbNewLine & "Specifics: " & SpecificsComments & vbNewLine
            End If

            FullText = FullText + sTmp
            ' A count of -1 removes every newline in the section before it is joined with "; ".
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.SpecificsComments = ReplaceLeadingNewLineChar(sTmp)
        End If

        ' When there is no onset date or accident text, the comment alone is shown under the Onset
        ' label.
        If sOnset <> "" Or OnsetComments <> "" Then
            sTmp = ""
            If sOnset <> "" Then
                sTmp = sTmp & vbNewLine & "Onset: " & sOnset
                If OnsetComments <> "" Then
                    sTmp = sTmp & vbNewLine & OnsetComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Onset: " & OnsetComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.OnsetComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        ' The location is put in front of the area names unless it already appears in them
        ' (case-sensitive): "Upper" with "Left Shoulder" gives "Upper Left Shoulder".
        If location <> "" Then
            If AreaComplaints.ComplaintArea.IndexOf(location) = -1 Then
                AreaComplaints.ComplaintArea = location + " " + AreaComplaints.ComplaintArea
            End If
            If AreaComplaints.Print1ComplaintArea.IndexOf(location) = -1 Then
                AreaComplaints.Print1ComplaintArea = location + " " + AreaComplaints.Print1ComplaintArea
            End If
        End If

        ' This one-line section has no leading newline; the line break is added when it is
        ' appended below.
        sTmp = ""
        If AreaComplaints.Frequency <> "" Then
            sTmp = sTmp & "Frequency: " & AreaComplaints.Frequency
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + "Frequency: " & AreaComplaints.Frequency
            AreaComplaints.DetailsAvailable = True
        End If

        ' Severity and pain level start with ", ", so when frequency is empty the line begins with
        ' a comma that is stripped below.
        If severity <> "" Then
            sTmp = sTmp & ", Severity: " & severity
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + "Severity: " + severity
            AreaComplaints.DetailsAvailable = True
        End If


        ' Pain level is shown but does not set DetailsAvailable.
        If painlevel <> "" Then
            sTmp = sTmp & ", Pain Level: " & painlevel
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + "Pain Level: " + painlevel
        End If


        ' Example: no frequency, severity Mild, pain 5 gives ", Severity: Mild, Pain Level: 5",
        ' and Remove(0, 2) turns it into "Severity: Mild, Pain Level: 5".
        If sTmp <> "" Then
            If sTmp.Substring(0, 1) = "," Then
                sTmp = sTmp.Remove(0, 2)
            End If
            FullText = FullText + vbNewLine + sTmp
        End If

        ' Comments go on their own line under a "Comments:" label.
        If overallComments <> "" Then
            FullText = FullText & vbNewLine & "Comments: " & overallComments
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + "Comments: " + overallComments
            AreaComplaints.DetailsAvailable = True
        End If

        ' Palliative options appear as "Better When"; the same three-way pattern repeats for each
        ' option section below.
        If PallativeDetail.Count > 0 Or PallativeComments <> "" Then
            sTmp = ""
            If PallativeDetail.Count > 0 Then
                sTmp = sTmp & vbNewLine & "Better When: " & ComplaintGetSelectedItems(PallativeDetail)
                AreaComplaints.PallativeList = ComplaintGetSelectedItems(PallativeDetail)
                If PallativeComments <> "" Then
                    sTmp = sTmp & vbNewLine & PallativeComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Better When: " & PallativeComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.PallativeComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        ' Provocative options appear as "Worse When".
        If ProvocativeDetail.Count > 0 Or ProvocativeComments <> "" Then
            sTmp = ""
            If ProvocativeDetail.Count > 0 Then
                sTmp = sTmp & vbNewLine & "Worse When: " & ComplaintGetSelectedItems(ProvocativeDetail)
                AreaComplaints.ProvocativeList = ComplaintGetSelectedItems(ProvocativeDetail)
                If ProvocativeComments <> "" Then
                    sTmp = sTmp & vbNewLine & ProvocativeComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Worse When: " & ProvocativeComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.ProvocativeComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        If QualityDetail.Count > 0 Or QualityComments <> "" Then
            sTmp = ""
            If QualityDetail.Count > 0 Then
                sTmp = sTmp & vbNewLine & "Quality: " & ComplaintGetSelectedItems(QualityDetail)
                AreaComplaints.QualityList = ComplaintGetSelectedItems(QualityDetail)
                If QualityComments <> "" Then
                    sTmp = sTmp & vbNewLine & QualityComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Quality: " & QualityComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.QualityComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        If RadiatingDetail.Count > 0 Or RadiatingComments <> "" Then
            sTmp = ""
            If RadiatingDetail.Count > 0 Then
                sTmp = sTmp & vbNewLine & "Radiating: " & ComplaintGetSelectedItems(RadiatingDetail)
                AreaComplaints.RadiatingList = ComplaintGetSelectedItems(RadiatingDetail)
                If RadiatingComments <> "" Then
                    sTmp = sTmp & vbNewLine & RadiatingComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Radiating: " & RadiatingComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.RadiatingComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        If TimingDetail.Count > 0 Or TimingComments <> "" Then
            sTmp = ""
            If TimingDetail.Count > 0 Then
                sTmp = sTmp & vbNewLine & "Timing: " & ComplaintGetSelectedItems(TimingDetail)
                AreaComplaints.TimingList = ComplaintGetSelectedItems(TimingDetail)
                If TimingComments <> "" Then
                    sTmp = sTmp & vbNewLine & TimingComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Timing: " & TimingComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.TimingComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        If SideEffectsDetail.Count > 0 Or SideEffectsComments <> "" Then
            sTmp = ""
            If SideEffectsDetail.Count > 0 Then
                sTmp = sTmp & vbNewLine & "Side Effects: " & ComplaintGetSelectedItems(SideEffectsDetail)
                AreaComplaints.SideEffectsList = ComplaintGetSelectedItems(SideEffectsDetail)
                If SideEffectsComments <> "" Then
                    sTmp = sTmp & vbNewLine & SideEffectsComments
                End If
            Else
                sTmp = sTmp & vbNewLine & "Side Effects: " & SideEffectsComments
            End If
            FullText = FullText + sTmp
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline + "; " + Replace(sTmp, vbNewLine, "", 1, -1, CompareMethod.Text)
            AreaComplaints.SideEffectsComments = ReplaceLeadingNewLineChar(sTmp)
            AreaComplaints.DetailsAvailable = True
        End If

        ' Substring(1) drops only the leading ";", so "; Severity: Mild; Pain Level: 5" becomes "
        ' Severity: Mild; Pain Level: 5" with its leading space.
        If AreaComplaints.FullTextNoNewline.Length > 0 Then
            AreaComplaints.FullTextNoNewline = AreaComplaints.FullTextNoNewline.Substring(1, AreaComplaints.FullTextNoNewline.Length - 1)
        End If

        ' Removes the newline that starts the first section, so the text opens with content.
        FullText = ReplaceLeadingNewLineChar(FullText)

        Return FullText

    End Function


    ''' <summary>
    ''' Joins the items with ", " and lower-cases the result, then restores "ROM": "Sitting" and
    ''' "Decreased ROM" give "sitting, decreased ROM". An empty list gives "".
    ''' </summary>
    Private Shared Function ComplaintGetSelectedItems(ByVal alist As ArrayList) As String

        Dim idx As Integer
        Dim sTemp As String

        If alist.Count = 0 Then
            Return ""
        End If

        For idx = 0 To alist.Count - 1
            If idx = 0 Then
                sTemp = alist(idx)
            Else
                sTemp = sTemp + ", " + alist(idx)
            End If
        Next

        ' Lower-casing is applied to the whole joined text, so capitals in stored option text are
        ' not kept.
        sTemp = sTemp.ToLower

        ' The abbreviation is put back in capitals after the blanket lower-casing.
        If InStr(sTemp, "decreased rom") > -1 Then
            sTemp = Replace(sTemp, "decreased rom", "decreased ROM")
        End If


        Return sTemp

    End Function
    ''' <summary>
    ''' Removes one leading CRLF; Replace with a count of 1 from position 1 removes only that first
    ''' line break, and later ones stay. Example: CRLF + "Onset: x" + CRLF + "y" becomes "Onset: x"
    ''' + CRLF + "y".
    ''' </summary>
    Public Shared Function ReplaceLeadingNewLineChar(ByVal s As String) As String
        If s.Length > 0 Then
            If s.StartsWith(vbCrLf) Then
                s = Replace(s, vbNewLine, "", 1, 1, CompareMethod.Text)
            End If
        End If
        Return s
    End Function
End Class
