' Holds process-wide state shared by the whole program: licensing, feature, copy-suppression,
' kiosk, debug and security flags, search and path strings, untyped lists, and color-scheme
' values. It also provides helpers that turn database DBNull values into plain defaults, and two
' key helpers that read the current MAX or MIN of a column to produce the next key. Every member
' is Public Shared, so one copy exists per application domain, and any code may read or write it
' with no synchronization here. GetKey and GetMinKey run their query through ExecuteReader,
' brought in by the dbHelper import, against gDBConnection1, so that connection must be usable
' before either is called.
Imports melralin.solutions.swdbhelper.dbHelper
Imports System.data.SqlClient
Imports Chilkatdotnet

Partial Public Class swglobals


    ''' <summary>
    ''' Licensing flags start False, so licensed behavior stays off until some code assigns them.
    ''' </summary>
    Public Shared gbEnableVersion2 As Boolean = False
    Public Shared gbLicensed As Boolean = False
    Public Shared gbLicensedSinger As Boolean = False
    ''' <summary>
    ''' The two DataSets are created once when the type initializes and stay empty until something
    ''' fills them; all callers share the same instance.
    ''' </summary>
    Public Shared dsWorkFlow As New DataSet
    Public Shared dsSubjectiveOptions As New DataSet
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 89 elements (0 to 88), the next 145,
    ''' gDailyLivingText 35 and gDailyLivingText1To10 16; being structure arrays, every slot already
    ''' exists with default field values.
    ''' </summary>
    Public Shared ComboBoxValues(88) As structComboBoxValues
    Public Shared ComboBoxStaticValues(144) As structComboBoxValues
    Public Shared gDailyLivingText(34) As structDailyLiving
    Public Shared gDailyLivingText1To10(15) As structDailyLiving
    ''' <summary>
    ''' An untyped ArrayList, so readers must cast each entry to the type that was stored.
    ''' </summary>
    Public Shared gTabColors As New ArrayList
    Public Shared gVersion2Only As Boolean = False
    Public Shared gCopyImageData As Boolean = False


    ''' <summary>
    ''' A shared object that can serve as a SyncLock target; it only serializes code that locks on
    ''' this same instance.
    ''' </summary>
    Public Shared gReportLock As New Object


    ''' <summary>
    ''' Feature switches that default to False, leaving each feature off until assigned.
    ''' </summary>
    Public Shared gEnableSOAPAutoGenForQuixote As Boolean = False
    Public Shared gStartSubluxOnSOAP As Boolean = False
    Public Shared gDisplayImagesOnSummary As Boolean = False
    Public Shared gEnableCanadianSettings As Boolean = False
    Public Shared gEnableAustralianSettings As Boolean = False
    Public Shared gMedicalAssistIntoClosing As Boolean = False
    Public Shared gCopyPriorOutcomes As Boolean = False
    Public Shared gEnableAuditing As Boolean = False
    Public Shared gLockVisitsAfterPeriod As Boolean = False
    Public Shared gLaunchCheckinAssignments As Boolean = False
    Public Shared gEmployeeAlertsEnabled As Boolean = False
    Public Shared gHideSSN As Boolean = False
    Public Shared gEraseScreenAllowed As Boolean = False
    Public Shared gUseJointDysfunction As Boolean = False
    Public Shared gLicenseExpired As Boolean = False


    'Module Level maintained variables
    Public Shared gEnabledScenarios As Boolean = False
    Public Shared gEnabledPatientScanning As Boolean = False
    Public Shared gEnablePriorSubluxation As Boolean = False
    Public Shared gEnablePriorFixation As Boolean = False
    Public Shared gUseEclipseMessageId As Boolean = False
    Public Shared gAskExamType As Boolean = False
    Public Shared gAskSOAPType As Boolean = False

    'This is used to indicate that hip DC may have two treatment areas and we will record both in tblTransactions
    Public Shared gDualTreatmentAreas As Boolean = False
    ''' <summary>
    ''' Copy-suppression flags, one per note section and custom screen (ten of each kind); all start
    ''' False, so copying is not suppressed by default.
    ''' </summary>
    Public Shared gNoCopySubjectiveComments As Boolean = False
    Public Shared gOverrideKioskSigningVisitDt As Boolean = False
    Public Shared gNoCopyObjectiveComments As Boolean = False
    Public Shared gNoCopyAssessmentComments As Boolean = False
    Public Shared gNoCopyPlanComments As Boolean = False
    Public Shared gNoCopyPlanGoals As Boolean = False
    Public Shared gNoCopyTreatmentComments As Boolean = False
    Public Shared gNoCopyCustomScreen1 As Boolean = False
    Public Shared gNoCopyCustomScreen2 As Boolean = False
    Public Shared gNoCopyCustomScreen3 As Boolean = False
    Public Shared gNoCopyCustomScreen4 As Boolean = False
    Public Shared gNoCopyCustomScreen5 As Boolean = False
    Public Shared gNoCopyCustomScreen6 As Boolean = False
    Public Shared gNoCopyCustomScreen7 As Boolean = False
    Public Shared gNoCopyCustomScreen8 As Boolean = False
    Public Shared gNoCopyCustomScreen9 As Boolean = False
    Public Shared gNoCopyCustomScreen10 As Boolean = False
    Public Shared gNoCopyCustomExamScreen1 As Boolean = False
    Public Shared gNoCopyCustomExamScreen2 As Boolean = False
    Public Shared gNoCopyCustomExamScreen3 As Boolean = False
    Public Shared gNoCopyCustomExamScreen4 As Boolean = False
    Public Shared gNoCopyCustomExamScreen5 As Boolean = False
    Public Shared gNoCopyCustomExamScreen6 As Boolean = False
    Public Shared gNoCopyCustomExamScreen7 As Boolean = False
    Public Shared gNoCopyCustomExamScreen8 As Boolean = False
    Public Shared gNoCopyCustomExamScreen9 As Boolean = False
    Public Shared gNoCopyCustomExamScreen10 As Boolean = False
    Public Shared gNoCopyTodayTreatments As Boolean = False
    Public Shared gDefaultTreatmentImageLat As Boolean = False
    Public Shared gNoCopyTodayTreatmentLog As Boolean = False
    Public Shared gNickNameRule As String = ""
    Public Shared gExistingImagesPath As String = ""
    Public Shared gDebugSaveInputFiles As Boolean = False
    Public Shared gDisplaySubluxOnSummary As Boolean = False
    Public Shared gDisplayMyNotesInsteadOfImage As Boolean = False

    ''' <summary>
    ''' Mixes Boolean switches with String settings; the strings start empty and the switches False.
    ''' </summary>
    Public Shared gAutoCheckOut As Boolean = False
    Public Shared gShowExernalPatientNo As String = ""
    Public Shared gTreatmentSortOrder As String = ""
    Public Shared gAutoLoadExternalImages As Boolean = False
    Public Shared gHomeButtonLaunchCurrentPatients As Boolean = False
    Public Shared gRxNormDatabaseAvailable As Boolean = False
    Public Shared gEclipseSingleClientCharges As Boolean = False
    Public Shared gEnableVisitSurfing As Boolean = False
    Public Shared gSOAPRangeNoPrintExamDates As Boolean = False
    Public Shared gEnableAutomaticLogoff As Boolean = False
    Public Shared gLogAllErrors As Boolean = False
    Public Shared gDebugTreatmentScreen As Boolean = False
    Public Shared gDebugWriteClassInfo As Boolean = False
    Public Shared gDebugTreatmentScreenNoInk As Boolean = False
    Public Shared gDebugHealthVault As Boolean = False
    Public Shared gHidePhone As Boolean = False
    Public Shared gDemoMode As Boolean = False
    Public Shared gRomCmbDefault As Boolean = False
    Public Shared gTreatmentAreaExpanded As Boolean = False  'display treatment code label wiht full width of available space
    Public Shared gExportFilesToExternalSystem As Boolean = False
    Public Shared gEnableMultiPatientInterface As Boolean = False
    ''' <summary>
    ''' These copy lists are separate shared ArrayLists that persist across uses until cleared, so
    ''' stale entries remain visible to the next reader.
    ''' </summary>
    Public Shared gTreatmentCopyList As New ArrayList
    Public Shared gRestoreOccuring As Boolean = False
    Public Shared gOrthoCustomScreenEnabled As Boolean = False
    Public Shared gLogCopyList As New ArrayList
    Public Shared gSelectedTreatmentsCopyList As New ArrayList
    Public Shared gSelectedDiagnosisCopyList As New ArrayList
    Public Shared gPrintMedications As String = ""
    Public Shared gPrintAllergies As String = ""
    ''' <summary>
    ''' Remembered search criteria, kept between searches because they are shared; the doctor id
    ''' starts at -1 while the text criteria start empty.
    ''' </summary>
    Public Shared gLastSearchLastName As String = ""
    Public Shared gLastSearchFirstName As String = ""
    Public Shared gLastSearchSSN As String = ""
    Public Shared gLastSearchDoctorId As Integer = -1
    Public Shared gLastSearchId As String = ""
    Public Shared gLastSearchStatus As String = ""
    Public Shared gLastSearchOrderBy As String = ""
    Public Shared gPlanSortOrder As String = ""
    Public Shared g3DRXTestMode As Boolean = False
    ''' <summary>
    ''' Notes-locking settings: a day count starting at 0 and a password string.
    ''' </summary>
    Public Shared gNotesLockingNoDays As Integer = 0
    Public Shared gNotesLockingPassword As String = ""
    Public Shared gGroupChargeExportSplit As String = ""
    ''' <summary>
    ''' An integer offset starting at 0; its unit is set by whatever code assigns and reads it.
    ''' </summary>
    Public Shared gTimeOffset As Integer = 0
    ''' <summary>
    ''' Unlike most settings in this class, this string has a non-empty literal default.
    ''' </summary>
    Public Shared gPhysiotecEntityId As String = "328332"
    Public Shared gPhysiotecClmId As String = ""
    ''' <summary>
    ''' Defaults to True, so this integration is on unless it is switched off.
    ''' </summary>
    Public Shared gPhysiotecEnabled As Boolean = True
    Public Shared gUpdateVisitReasonCheckInOut As Boolean = False
    Public Shared gExternalXrays As String = ""
    Public Shared gPatientPaymentPostingOrder As String = ""
    Public Shared gAnnouncementsDebug As Boolean = False
    Public Shared gRunAsKiosk As Boolean = False
    ''' <summary>
    ''' Separate untyped lists for image locations, colors, area ids, descriptions, area locations,
    ''' default locations, body sides and shapes; nothing here ties their lengths together, so code
    ''' that pairs entries by index must add and remove in step.
    ''' </summary>
    Public Shared gImageLocations As New ArrayList
    Public Shared gImageSelectedColor As New ArrayList
    Public Shared gImageAreaId As New ArrayList
    Public Shared gImageAreaDescription As New ArrayList
    Public Shared gImageAreaLocations As New ArrayList
    Public Shared gImageAreaDefaultLocation As New ArrayList
    Public Shared gImageAreaBodySide As New ArrayList
    Public Shared gImageShape As New ArrayList
    ''' <summary>
    ''' Three more independent kiosk outcome lists, under the same rule: entries matched by index
    ''' must be kept aligned by the code filling them.
    ''' </summary>
    Public Shared gKioskOutcomeNo As New ArrayList
    Public Shared gKioskOutcomeImageAreasId As New ArrayList
    Public Shared gKioskOutcomeToRun As New ArrayList
    ''' <summary>
    ''' Kiosk behavior switches, all starting False.
    ''' </summary>
    Public Shared gSignInOnly As Boolean = False
    Public Shared gCaptureSubjective As Boolean = False
    Public Shared gCaptureDoing As Boolean = False
    Public Shared gCaptureFrequency As Boolean = False
    Public Shared gCaptureSeverity As Boolean = False
    Public Shared gCaptureIntensity As Boolean = False
    Public Shared gAllowNewComplaints As Boolean = False
    Public Shared gAskNewComplaints As Boolean = False
    Public Shared gHideNoProblems As Boolean = False
    Public Shared gSignaturePadAvailable As Boolean = False
    Public Shared gExportCheckinFile As Boolean = False
    Public Shared gForceSubjective As Boolean = False
    Public Shared gForceComplaint As Boolean = False
    Public Shared gKioskFormSigning As Boolean = False
    Public Shared gAddOutcomeToSignInOnly As Boolean = False
    Public Shared gEnableKioskLanguageSelect As Boolean = False
    Public Shared gLanguageTranslationsArray As New ArrayList  'holds indices of the languages, only used for arrVitalDefinitions in frmKioskFirstScreen
    Public Shared gInstructionsTranslationsArray As New ArrayList  'holds indices of the languages, only used for arrVitalDefinitions in frmKioskFirstScreen
    Public Shared gOptionTypeTranslationsArray As New ArrayList  'holds indices of the languages, used for clsSelectedComplaints class
    Public Shared gDailyLivingTransationsArray As New ArrayList  'holds indices of the languages, used for clsSelectedComplaints class
    Public Shared gProcessingCheckIn As Boolean = False
    Public Shared gFastFinalScreen As Boolean = False
    Public Shared gCameraName As String = ""   'holds name of camera or device to be used for ScanFromCameraSupport application
    ''' <summary>
    ''' Family check-in data is spread over four lists (ids, first names, last names, case ids);
    ''' entries for one patient line up only if every list is appended in the same order.
    ''' </summary>
    Public Shared gFamilyCheckInPatientIds As New ArrayList
    Public Shared gFamilyCheckInPatientFirstNames As New ArrayList
    Public Shared gFamilyCheckInPatientLastNames As New ArrayList
    Public Shared gFamilyCheckInPatientCaseIds As New ArrayList  ' hows the patient case
    Public Shared gRunAsWaitingRoom As Boolean = False
    Public Shared gGetChiroIntakePatientsURLDebug As String = ""   'holds address to web service for checkins from Chiroinitaiate
    Public Shared gGetChiroIntakeAnnouncementsURLDebug As String = ""   'holds address to web service for announcements from Chiroinitaiate
    Public Shared gPushChiroIntakeSyncURLDebug As String = ""   'holds address to web service for push sync to Chiroinitaiate
    Public Shared gChiroIntakeWebServiceProviderIdDebug As String = ""   'holds address to receiving providerId
    Public Shared gMelralinApiURL As String = ""
    Public Shared gCertified As Boolean = False
    Public Shared gDrFirstEnabled As Boolean = False
    Public Shared gLabResultsPath As String = ""
    Public Shared gImagesPendingPath As String = ""
    ''' <summary>
    ''' Scheduler switches start False.
    ''' </summary>
    Public Shared gSchedulerEnabled As Boolean = False
    Public Shared gCallFromScheduler As Boolean = False
    Public Shared gAutoCreateAppointments As Boolean = False
    ''' <summary>
    ''' A list of ignored visit types that starts empty, so no type is ignored until entries are
    ''' added.
    ''' </summary>
    Public Shared gVisitTypesIgnored As New ArrayList
    ''' <summary>
    ''' The Allow permissions default to True, so access is granted until some code revokes it.
    ''' </summary>
    Public Shared gSecurityAllowAdmin As Boolean = True
    Public Shared gSecurityAllowNewVisit As Boolean = True
    Public Shared gSecurityAllowEditVisit As Boolean = True
    Public Shared gSecurityAllowNewCase As Boolean = True
    Public Shared gSecurityAllowEditCase As Boolean = True
    Public Shared gSecurityAllowNewPatient As Boolean = True
    Public Shared gSecurityAllowEditPatient As Boolean = True

    Public Shared gSecurityAllowPatientReports As Boolean = True
    Public Shared gSecurityAllowEditClinicalDecisions As Boolean = True
    Public Shared gSecurityAllowSeeClinicalDecisions As Boolean = True
    Public Shared gSecurityAllowEditTransactions As Boolean = True
    Public Shared gSecurityAllowEditTransactionDate As Boolean = True
    Public Shared gSecurityAllowEmployeeHours As Boolean = True
    Public Shared gSecurityAllowEditTransactionsFromAppointment As Boolean = True
    ''' <summary>
    ''' The DontAllow flags default to False, which is also permissive; the Always flag for editing
    ''' transactions starts False.
    ''' </summary>
    Public Shared gDontAllowBillingCodesAccess As Boolean = False
    Public Shared gDontAllowEmployeeScreenAccess As Boolean = False
    Public Shared gDontAllowSecurityScreenAccess As Boolean = False
    Public Shared gSecurityAllowEditTransactionsAlways As Boolean = False
    Public Shared gQuixoteShowDiagnosisScreen As Boolean = False
    ''' <summary>
    ''' Area view/edit permissions start False, the opposite of the Allow flags above.
    ''' </summary>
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
    ''' Color scheme number starts at 1; four gradient start/end pairs, numbered 1 to 4, follow.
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

    ''' <summary>
    ''' FromArgb with three arguments sets red, green and blue with alpha 255, so these colors are
    ''' fully opaque.
    ''' </summary>
    Public Shared gCheckedColor1 As Color = Color.FromArgb(192, 255, 192)
    Public Shared gCheckedColor2 As Color = Color.FromArgb(255, 255, 128)
    Public Shared gCheckedColor3 As Color = Color.FromArgb(255, 224, 192)

    ''' <summary>
    ''' A vertical gradient mode, shared by whatever code paints with these gradient colors.
    ''' </summary>
    Public Shared gGradientLinearMode1 As Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.Vertical

    ''' <summary>
    ''' Uses the same RGB values as gCheckedColor1.
    ''' </summary>
    Public Shared gWorxflowNodeBackColor As Color = Color.FromArgb(192, 255, 192)

    ''' <summary>
    ''' DBNull.Value is a singleton, so the Is test catches database nulls; a VB Nothing is not
    ''' DBNull and passes to CType, which returns Nothing, and non-string values are converted, so
    ''' an integer 5 becomes "5".
    ''' </summary>
    Public Shared Function sNullToEmpty(ByVal Value As Object) As String
        If Value Is DBNull.Value Then
            Return ""
        Else
            Return CType(Value, String)
        End If
    End Function
    ''' <summary>
    ''' For a DateTime return, Nothing yields DateTime.MinValue, so callers cannot tell a null
    ''' column apart from a stored MinValue.
    ''' </summary>
    Public Shared Function dtNullToEmpty(ByVal Value As Object) As DateTime
        If Value Is DBNull.Value Then
            Return Nothing
        Else
            Return CType(Value, DateTime)
        End If
    End Function
    ''' <summary>
    ''' A null and a stored 0 both come back as 0; a non-numeric value makes CType throw an
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function intNullToEmpty(ByVal Value As Object) As Integer
        If Value Is DBNull.Value Then
            Return 0
        Else
            Return CType(Value, Integer)
        End If
    End Function
    ''' <summary>
    ''' Same pattern as intNullToEmpty, but for Long columns: null becomes 0.
    ''' </summary>
    Public Shared Function bigintNullToEmpty(ByVal Value As Object) As Long
        If Value Is DBNull.Value Then
            Return 0
        Else
            Return CType(Value, Long)
        End If
    End Function
    ''' <summary>
    ''' The value converts to Int16 and then widens to the Integer return, so anything outside
    ''' -32768 to 32767 raises an OverflowException.
    ''' </summary>
    Public Shared Function smallintNullToEmpty(ByVal Value As Object) As Integer
        If Value Is DBNull.Value Then
            Return 0
        Else
            Return CType(Value, Int16)
        End If
    End Function
    ''' <summary>
    ''' A null reads as False, the same result as a stored False.
    ''' </summary>
    Public Shared Function booleanNullToEmpty(ByVal Value As Object) As Boolean
        If Value Is DBNull.Value Then
            Return False
        Else
            Return CType(Value, Boolean)
        End If
    End Function
    ''' <summary>
    ''' A null and a stored 0 both give 0D.
    ''' </summary>
    Public Shared Function decNullToZero(ByVal Value As Object) As Decimal
        If Value Is DBNull.Value Then
            Return 0D
        Else
            Return CType(Value, Decimal)
        End If
    End Function
    ''' <summary>
    ''' Returning -1D lets callers tell a null apart from a stored zero, as long as -1 is never
    ''' stored.
    ''' </summary>
    Public Shared Function decNullToNegativeOne(ByVal Value As Object) As Decimal
        If Value Is DBNull.Value Then
            Return -1D
        Else
            Return CType(Value, Decimal)
        End If
    End Function
    ''' <summary>
    ''' Returns one more than the column's current maximum; a MAX over an empty table yields a
    ''' single NULL row, which becomes 0 and then 1, and a stored maximum of 0 also gives 1. With a
    ''' maximum of 41 the result is 42; with a maximum of -5 it is -4.
    ''' </summary>
    Public Shared Function GetKey(ByVal sTableName As String, ByVal sColumnName As String) As Integer
        Dim dr As SqlDataReader
        Dim iKey As Integer = -1
        Dim sSql As String


        ' The aggregate is aliased with the column's own name, so the reader can index the result
        ' by sColumnName; the table and column names are inserted verbatim into the SQL text.
        sSql = "Select max(" & sColumnName & ") " & sColumnName & " from " & sTableName

        ' ExecuteReader here is the helper brought in by the dbHelper import, run on the shared
        ' gDBConnection1.
        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        If dr.Read Then
            iKey = intNullToEmpty(dr(sColumnName))
            If iKey = 0 Then
                iKey = 1
            Else
                iKey = iKey + 1
            End If
        Else
            iKey = 1
        End If
        ' The reader is closed before returning so the connection is released; an open
        ' SqlDataReader blocks further commands on the same connection.
        dr.Close()
        Return iKey
    End Function
    ''' <summary>
    ''' Mirrors GetKey downward and returns one less than the current minimum: a minimum of 5 gives
    ''' 4, -3 gives -4, and 1 gives 0. A NULL (empty table) or a minimum of 0 gives -1.
    ''' </summary>
    Public Shared Function GetMinKey(ByVal sTableName As String, ByVal sColumnName As String) As Integer
        Dim dr As SqlDataReader
        Dim iKey As Integer = -1
        Dim sSql As String


        ' The aggregate is aliased with the column name so dr(sColumnName) can locate the value.
        sSql = "Select min(" & sColumnName & ") " & sColumnName & " from " & sTableName

        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        If dr.Read Then
            iKey = intNullToEmpty(dr(sColumnName))
            If iKey = 0 Then
                iKey = -1
            Else
                iKey = iKey - 1
            End If
        Else
            iKey = -1
        End If
        ' Closing the reader here frees gDBConnection1 for the next command.
        dr.Close()
        Return iKey

    End Function


End Class
