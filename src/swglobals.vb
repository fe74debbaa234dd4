' Holds process-wide state that every form reads and writes: logon and employee, visit, case and
' patient details, database connections, references to main-window controls, settings and feature
' switches, kiosk and outcome options, stored SQL text and messaging credentials, followed by
' fixed constants and Win32 interop declarations. Every field is Shared and has no initializer
' here, so each starts at its type default (0, False, Nothing or Date.MinValue) until other code
' assigns it, and readers have to cope with those defaults. Nothing here synchronizes access, so
' code on other threads must do its own locking.
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Melralin.Solutions.sharplibrary

Partial Public Class swglobals

    'Used to determine if user is logged in as administrator or normal user
    Public Shared gbAdmin As Boolean
    ''' <summary>
    ''' These flags start False, so any code that reads them before something sets them sees a
    ''' logged-off, offline state rather than an error.
    ''' </summary>
    Public Shared gbLogonOk As Boolean
    Public Shared gbOnline As Boolean

    'Current login user and visit details
    Public Shared gnEmployeeId As Integer
    ''' <summary>
    ''' Only one copy of each of these exists per process. Changing one from any form changes what
    ''' every other form reads next, and a form that keeps its own copy can drift out of step with
    ''' it.
    ''' </summary>
    Public Shared gnCurrentVisitId As Integer

    Public Shared gnCurrentCaseId As Integer
    Public Shared gnSelectedCaseId As Integer
    ''' <summary>
    ''' Date is a value type, so an unassigned field holds Date.MinValue rather than a null. In VB,
    ''' comparing it with Nothing is the same as comparing it with that minimum date.
    ''' </summary>
    Public Shared gCurrentVisitDate As Date

    'Current Patient Details
    Public Shared gnCurrentPatientId As Integer
    Public Shared gnCurrentProviderId As Integer
    ''' <summary>
    ''' This field is a String even though the gn prefix marks Integer fields elsewhere in this
    ''' class, so it cannot be passed where an Integer id is expected.
    ''' </summary>
    Public Shared gnCurrentPatientName As String
    Public Shared gCurrentPatientFirstName As String
    Public Shared gCurrentPatientMiddleName As String
    Public Shared gCurrentPatientLastName As String
    Public Shared gCurrentPatientTitle As String
    Public Shared gCurrentPatientSex As String
    Public Shared gnCurrentPatientLanguageId As Integer
    Public Shared gbPatientHasDateOfBirth As Boolean

    ''' <summary>
    ''' Each of the five connections is Nothing until assigned. Without Multiple Active Result Sets,
    ''' a SqlConnection allows only one open SqlDataReader at a time, so overlapping reads need
    ''' different connections. Nothing here closes or disposes them.
    ''' </summary>
    Public Shared gDBConnection1 As SqlClient.SqlConnection
    Public Shared gDBConnection2 As SqlClient.SqlConnection
    Public Shared gDBConnection3 As SqlClient.SqlConnection
    Public Shared gDBConnection4 As SqlClient.SqlConnection
    Public Shared gDBConnection5 As SqlClient.SqlConnection
    Public Shared gsDBServer As String

    ''' <summary>
    ''' The two arrays are read as a pair: the value at index i belongs to the column named at the
    ''' same index, so both must be filled in the same order and to the same length. Reading an
    ''' element before an array is assigned throws NullReferenceException.
    ''' </summary>
    Public Shared gsParameterColumns() As String 'stores the names of the columns from [parameters] table
    Public Shared gsParameterValues() As String 'stores the value of the previously mentioned column 

    ''' <summary>
    ''' These fields hold .NET Form and Control objects, not raw window handles; pass their Handle
    ''' property to the interop functions at the end of the class. A closed form stays reachable
    ''' through its field until the field is reset.
    ''' </summary>
    Public Shared gMdiWindowHandle As System.Windows.Forms.Form
    Public Shared gMdiStatusBar As System.Windows.Forms.StatusBar
    Public Shared gMdiClientWindowHandle As System.Windows.Forms.Control
    Public Shared gMdiMainTab As C1.Win.C1Command.C1DockingTab
    Public Shared gTabColorIndex As Integer
    Public Shared gMdiTabWindow As System.Windows.Forms.Form
    Public Shared gLastControl As System.Windows.Forms.Control
    Public Shared gApplyDefaultsButton As System.Windows.Forms.Button

    Public Shared gNotesMiscKey As Integer
    Public Shared gNotesScreenId As Integer
    Public Shared gNotesMiscCode As String

    Public Shared gHelpFile As String

    Public Shared gWorxFlow As System.Windows.Forms.Form
    Public Shared gWorxPhrase As System.Windows.Forms.Form
    Public Shared gWorxPhraseScreenPartId As Integer
    Public Shared gWorxPhraseSender As System.Windows.Forms.Control
    Public Shared gDisplayPhrasesOnDoubleClick As Boolean
    Public Shared gDisplayOverallPain As Boolean
    Public Shared gDisplayOverallHealth As Boolean

    Public Shared gMediSoftEnabled As Boolean
    Public Shared gLinkRunnerEnabled As Boolean
    Public Shared gEclipseEnabled As Boolean
    Public Shared gEclipsePatientListen As Boolean
    Public Shared gEzbisEnabled As Boolean
    Public Shared gEzbisAutoLoad As Boolean
    Public Shared gInPhaseEnabled As Boolean
    Public Shared gPMPEnabled As Boolean
    Public Shared gPMPVersion As Boolean
    Public Shared gRunningOnTabletPC As Boolean
    Public Shared gDisplayPatientSummary As Boolean

    Public Shared gApplicationDirectory As String
    Public Shared gApplicationExeDirectory As String

    Public Shared gUNCPath As ShareCollection
    Public Shared gUseUNCPaths As Boolean
    Public Shared gImageTmp As System.Drawing.Image

    Public Shared gLocalInstall As Boolean
    Public Shared gUpdateLocation As String
    Public Shared gComplaintCopyLevel As String

    Public Shared gSOAPOrderBy As String
    Public Shared gLastCopyVisitId As Integer

    Public Shared gCheckForUpdates As String

    Public Shared gExternalExamWfId As Integer
    Public Shared gExternalSoapWfId As Integer

    Public Shared gRomTypeDefault As String
    Public Shared gBackupLocation As String

    ''' <summary>
    ''' These are shared scratch values. Any write from anywhere in the program replaces the
    ''' previous value, so a value holds only between one write and the next.
    ''' </summary>
    Public Shared gTempString1 As String
    Public Shared gTempString2 As String
    Public Shared gTempString3 As String
    Public Shared gTempInteger1 As Integer
    Public Shared gTempInteger2 As Integer
    Public Shared gTempInteger3 As Integer

    Public Shared gTempDecimal1 As Decimal
    Public Shared gTempDecimal2 As Decimal
    Public Shared gTempDecimal3 As Decimal
    Public Shared gTempBoolean1 As Boolean
    Public Shared gTempBoolean2 As Boolean
    Public Shared gTempBoolean3 As Boolean

    Public Shared gProgramUsageCounter As Integer

    Public Shared gEnableListingsOnTreatment As Boolean
    Public Shared gAutoHighlightSubluxOnTreatment As Boolean

    Public Shared gWebServiceProviderId As Integer
    Public Shared gCurrentPatientsSortDefault As String
    Public Shared gIncompleteNotesSortDefault As String
    Public Shared gAskIfNotesComplete As String
    Public Shared gAutoListen As String
    Public Shared gDefaultDiagnosisCategoryId As Integer
    Public Shared gDefaultChargesCategoryId As Integer
    Public Shared gPrintSignature As String
    Public Shared gGenericImportEnabled As Boolean
    Public Shared gScanningOpenTo As String
    Public Shared gScanningPrefix As String
    Public Shared gScanningSuffix As String
    Public Shared gScanPath As String

    Public Shared gEclipseMessageId As Integer

    Public Shared gDualTreatSpineBreakAt As Integer
    Public Shared gDualTreatExtremBreakAt As Integer
    Public Shared gDualTreatOtherBreakAt As Integer

    Public Shared gGeniusImportEnabled As Boolean

    Public Shared gKioskForm As Form

    Public Shared gCurrentPatientsNameDisplayRule As String
    Public Shared gCurrentPatientsNameDisplayRuleInc As String
    Public Shared gAutomaticLogoffSeconds As Integer

    Public Shared gDisplaySubluxFullLength As Boolean
    Public Shared gDisplaySubluxFontSize As String

    ''' <summary>
    ''' These references are typed as Control, so only Control members such as Text and Visible can
    ''' be used on them without a cast.
    ''' </summary>
    Public Shared glblCurrentPatientText As Control
    Public Shared glblNoVisitsText As Control
    Public Shared glblLastVisitText As Control
    Public Shared glblExternalNoText As Control

    Public Shared gDefaultPenWidth As Decimal
    Public Shared gDefaultPenColor As String
    Public Shared gHideSOAPOpeningSentance As Boolean
    Public Shared gEnterNumbersUsingSubstituter As Boolean

    Public Shared gCurrentProviderFilter As Integer
    Public Shared gSubluxShowSelectedFirst As Boolean
    Public Shared gMakeAssignedProviderTreatingProvider As Boolean
    Public Shared gAccidentCollisionLabel As String
    Public Shared gLoggedOnProviderId As Integer
    Public Shared gMakeLoggedOnProviderTreatingProvider As Boolean
    Public Shared gTabInterfaceCloseBoxAtEnd As Boolean
    Public Shared gFileSubstitutorEnabled As Boolean
    Public Shared gHideTreatmentImageAP As Boolean
    Public Shared gHideTreatmentImageLat As Boolean
    Public Shared gOnTreatmentScreen As Boolean
    Public Shared gDefaultHighlighter As String
    Public Shared gDefaultFeeProfileId As Integer

    Public Shared gLastSearchExternalId As Boolean
    Public Shared gRememberLastSearch As Boolean
    Public Shared gMedicalEnabled As Boolean
    Public Shared gSortCustomComplaints As Boolean
    Public Shared gXChargeEnabled As Boolean
    Public Shared gXChargeSignature As Boolean
    Public Shared gEnablePostProcedureSigning As Boolean
    Public Shared gEncryptionCleanUpEnabled As Boolean
    Public Shared gShowAddressInOfficeDropdown As Boolean
    Public Shared gShowNDCRxNormCodes As Boolean
    Public Shared gICD10Enabled As Boolean
    Public Shared gDiagnosisOnsetEnabled As Boolean
    Public Shared gSecurityId As Integer
    Public Shared gCodesDatabaseAvailable As Boolean
    Public Shared gEnableSpellchecking As Boolean
    Public Shared gMUStage As String
    ''' <summary>
    ''' Until set, this holds TimeSpan.Zero, so adding it to a local DateTime leaves that time
    ''' unchanged.
    ''' </summary>
    Public Shared gServerTimeOffset As TimeSpan
    Public Shared gInfoIcon As Bitmap
    Public Shared gDBNameOverride As String
    Public Shared gDisplayMiddleName As Boolean
    Public Shared gShowTodaysTeatmentsOnTop As Boolean
    Public Shared gNotCopyCharges As Boolean
    Public Shared gAutoFormCloseOnSave As Boolean
    Public Shared gRunStandAlone As Boolean
    Public Shared gAllowScenarioOverlayOnExistingVisit As Boolean
    Public Shared gEnableMultiOffice As Boolean
    Public Shared gSystemOfficeId As Integer
    Public Shared gPrintTravelCardOldestToNewest As Boolean
    Public Shared gAutoSelectIncludeObjective As Boolean
    Public Shared gAutoSelectIncludeAssessment As Boolean
    Public Shared gAutoSelectIncludePlan As Boolean
    Public Shared gLockedNotesEnabled As Boolean
    Public Shared gUsingTrustedConnections As Boolean
    Public Shared gShowEditSentReportCommentsOnMarked As Boolean
    Public Shared gEnableMultiplePatientLaunching As Boolean
    Public Shared gCustomHighlightTime As Integer
    Public Shared gEnablePlanCounter As Boolean
    Public Shared gCurrentAccidentDate As Date
    Public Shared gNeuroReflexPlus As Boolean
    Public Shared gExpandNotesText As Boolean
    Public Shared gDefaultTravelCardToTrends As Boolean
    Public Shared gDefaultTrendsTo As String
    Public Shared gDefaultTrendsGraph As String
    Public Shared gMainProviderId As Integer
    Public Shared gCopyReviewOfSystems As Boolean
    Public Shared gCopyExamsOfSystems As Boolean
    Public Shared gCopyFunctionalLimitations As Boolean
    Public Shared gCopyXrayResults As Boolean
    Public Shared gCopyMriResults As Boolean
    Public Shared gCopy2ndProviderDailyTreatments As Boolean
    Public Shared gPrintAdjustmentAsFixation As Boolean
    Public Shared gSearchByPhone As Boolean
    Public Shared gPromptEraseWarning As Boolean
    Public Shared gPrintReviewAndExaminationsInBold As Boolean
    Public Shared gOneClickComboDropped As Boolean
    Public Shared gAutoXrayImport As Boolean
    Public Shared gPrintFixationNotes As Boolean
    Public Shared gPDFExportPath As String
    Public Shared gPDFUserPassword As String
    Public Shared gSqlServer2012 As Boolean
    Public Shared gPhysiotecToken As String
    Public Shared gEnableCptCodeColSearch As Boolean
    Public Shared gAllowMaxCharsWorxphrase As Boolean
    Public Shared gIncludePastDueInTotalDue As Boolean
    Public Shared gHideBalancesInHistoryHeaders As Boolean
    Public Shared gSkipInkRecognition As Boolean
    Public Shared gIncludeInsInfoFeeHistory As Boolean
    Public Shared gHideInsuranceBalInFeeHistory As Boolean
    Public Shared gSortVisitTypes As Boolean
    Public Shared gAutoCheckOutAppointments As Boolean
    Public Shared gShowPatBalInHistoryHeaders As Boolean
    Public Shared gMergeChargesFromNotes As Boolean
    Public Shared gnReportDatabases As Integer
    Public Shared gDontDefaultCopay As Boolean
    Public Shared gDoNotVerifyChargesOnCopy As Boolean
    Public Shared gEmployeeKioskCheckInAlertsEnabled As Boolean
    Public Shared gSystemReadOnly As Boolean
    Public Shared gCurrentWebStatus As String
    ''' <summary>
    ''' These web status dates are Strings, not Date, so comparing or sorting them orders by text.
    ''' They must be parsed before any date arithmetic.
    ''' </summary>
    Public Shared gCurrentWebExpiryDt As String
    Public Shared gCurrentWebLastCallHomeDt As String
    ''' <summary>
    ''' Declared As Object, so member calls on it are late-bound and resolved at run time. That
    ''' compiles only with Option Strict Off, and a misspelled member fails at run time instead of
    ''' at compile time.
    ''' </summary>
    Public Shared gOfficeTasksWindow As Object
    Public Shared gCheckForOfficeAlerts As Boolean
    Public Shared gShowDOBInteadRoomNo As Boolean
    Public Shared gDefaultTasListToPending As Boolean
    Public Shared gSearchByDOB As Boolean
    Public Shared gROMFlag As String
    Public Shared gEmployeeSendsReminders As Boolean
    Public Shared gTermsOfServiceUpdated As Boolean
    Public Shared gAllowCopyForward As Boolean
    Public Shared gCWUpdateURL As String
    Public Shared gCWUpdatePermission As Boolean
    Public Shared gHideInkEditFields As Boolean
    Public Shared gPatientProcedureSignatureAlt As Boolean
    Public Shared gFixPatientImageRotation As Boolean

    Public Shared gKioskWelcomeMessage As String
    Public Shared gKioskFinalMessage As String
    Public Shared gKioskWelcomeImage As Image
    Public Shared gKioskFinalImage As Image
    Public Shared gKioskHeaderImageLeft As Image
    Public Shared gKioskHeaderImageRight As Image
    Public Shared gKioskHeaderMessage As Control

    Public Shared gSelectedComplaintId As String
    Public Shared gSelectedComplaintArea As String
    Public Shared gSelectedCoordinatePoints As String
    Public Shared gSelectedCoordinateShape As String

    ''' <summary>
    ''' Kiosk outcomes come as three numbered slots, each an Integer paired with an Every String.
    ''' The Added, Force and AtferTriggered Boolean groups below repeat the same 1 to 3 numbering,
    ''' so adding a fourth slot means adding a field to each group.
    ''' </summary>
    Public Shared gnKioskCaseId As Integer
    Public Shared gnKioskLastVisitId As Integer
    Public Shared gKioskMVAOutcome As Integer
    Public Shared gKioskWorkOutcome As Integer
    Public Shared gKioskDefaultOutcome As Integer
    Public Shared gKioskOutcome1 As Integer
    Public Shared gKioskOutcome1Every As String
    Public Shared gKioskOutcome2 As Integer
    Public Shared gKioskOutcome2Every As String
    Public Shared gKioskOutcome3 As Integer
    Public Shared gKioskOutcome3Every As String
    Public Shared gMedHistInstructions As String
    Public Shared gMVAInstructions As String
    Public Shared gOswestryInstructions As String
    Public Shared gNeckDisabilityInstructions As String
    Public Shared gRolandInstructions As String
    Public Shared gPainDisabilityInstructions As String
    Public Shared gDLAInstructions As String

    Public Shared gOswestryCategoryId As Integer
    Public Shared gNeckDisabilityCategoryId As Integer
    Public Shared gRolandCategoryId As Integer
    Public Shared gPainDisabilityCategoryId As Integer
    Public Shared gDLACategoryId As Integer
    Public Shared gOutcomesEnabledSoFar As Integer

    Public Shared gFinalScreenSeconds As Integer
    Public Shared gCapturePicture As Boolean             'Camera
    Public Shared gDemoPicture As Boolean             'Camera
    Public Shared gCameraZoom As Decimal
    Public Shared gCameraResolutionHeight As Integer
    Public Shared gCameraResolutionWidth As Integer
    Public Shared gCameraImageTypeId As Integer
    Public Shared gCameraRemoveOldImage As String
    Public Shared gEnableFamilyCheckIn As Boolean
    Public Shared gCaptureSignatureOnScreen As Boolean
    Public Shared gCaptureSignatureOnScreenAlt As Boolean

    'MVA Tab related
    Public Shared gOutcome1Added As Boolean
    Public Shared gOutcome2Added As Boolean
    Public Shared gOutcome3Added As Boolean

    'Listen tab
    Public Shared gForceOutcome1 As Boolean
    Public Shared gForceOutcome2 As Boolean
    Public Shared gForceOutcome3 As Boolean

    Public Shared gOutcome1AtferTriggered As Boolean
    Public Shared gOutcome2AtferTriggered As Boolean
    Public Shared gOutcome3AtferTriggered As Boolean

    Public Shared gShowPriorSelectedComplaints As Boolean 'Display prior complaints, may be visit based.
    Public Shared gHideNewPatientOptions As Boolean
    Public Shared gKioskSkipNewPatientComplaints As Boolean

    'Option to print treatment/diagnosis/plans for print travel card
    Public Shared gPrintTreatmentAsList As String
    Public Shared gPrintDiagnosisAsList As String
    Public Shared gPrintPlanAsList As String
    Public Shared gPrintTreatmentListAsEnum As Boolean
    Public Shared gPrintDiagnosisListAsEnum As Boolean
    Public Shared gPrintPlanListAsEnum As Boolean

    Public Shared gEnableNewPatientSignIn As Boolean              'enable login and pin before going to new patient window
    Public Shared gEnableContactScreenSignIn As Boolean
    Public Shared gNewPatientSigninPIN As String         'Pin for signin

    Public Shared gKioskShowMedicationsScreen As Boolean
    Public Shared gKioskShowAllergiesScreen As Boolean

    Public Shared gKioskOutcomeAssessmentAlert As Boolean
    Public Shared gAlertOnOutcomeAssessment As Boolean

    Public Shared gKioskDefaultLanguageId As Integer
    Public Shared gForceTreatmentProvider As Boolean
    Public Shared gEnableChiroIntakeSync As Boolean

    Public Shared gOverrideScanDevice As String
    Public Shared gOverrideScanCompression As String
    Public Shared gOverrideScanProtocol As String

    Public Shared gOverrideKioskOnScreenSignature As Boolean
    Public Shared gOverrideKioskCameraDevice As String
    Public Shared gOverrideWebBrowserControlPhysiotec As Boolean
    ''' <summary>
    ''' Both bounds start at Date.MinValue. If neither is set, an inclusive range check between them
    ''' admits only that single instant.
    ''' </summary>
    Public Shared gMeaningfulUseFromDt As Date
    Public Shared gMeaningfulUseToDt As Date

    'Rcopia
    Public Shared gRcopiaURL As String
    Public Shared gRcopiaUploadURL As String
    Public Shared gRcopiaDownloadURL As String
    Public Shared gRcopiaURLTS As Date
    Public Shared gRcopiaUserExternalID As String
    Public Shared gRcopiaUserID As String
    Public Shared gRcopiaPracticeUserName As String
    Public Shared gRcopiaPortalSystemName As String
    Public Shared gRcopiaPatientSystemName As String
    Public Shared gRcopiaSecretKey As String
    Public Shared gRcopiaANS1 As String
    Public Shared gRcopiaANS2 As String

    Public Shared gComputerName As String 'Rcopia authentication.
    Public Shared gRcopiaPracticeName As String 'Rcopia Practice Name.
    Public Shared gRcopiaApp As String

    Public Shared gRcopiaDebug As Boolean
    Public Shared gRcopiaEnablePrescriptions As Boolean
    Public Shared gShowReceiptOnPayment As Boolean

    Public Shared gEnableGoogleSync As Boolean
    Public Shared gAccessTokenPath As String
    Public Shared gIgnoreNoVisitMessage As Boolean
    Public Shared gGoogleSyncMachine As Boolean
    Public Shared gSchedulerReminderMachine As Boolean
    Public Shared gEnableCheckNumberCapture As Boolean
    Public Shared gnMiscPatientId As Integer
    Public Shared gInsuranceBillingEnabled As Boolean

    'fee history settings
    Public Shared gFeeHistoryOldestFirst As Boolean
    Public Shared gFeeHistoryHideHeaders As Boolean
    Public Shared gFeeHistoryRunningBalance As Boolean
    Public Shared gFeeHistoryLatestCase As Boolean
    Public Shared gShowPaymentReceiptOnly As Boolean
    Public Shared gAutoUpdateAppointmentPaymentId As Boolean
    Public Shared gMembershipsActiveWhenNotPaid As Boolean
    Public Shared gDoNotWarnDuplicateTrans As Boolean
    Public Shared gUsePostMsgOpenPatCW As Boolean
    Public Shared gFeeHistoryInsDetailPaymentDt As Boolean
    Public Shared gUseFiledDateOnPatientStatements As Boolean
    Public Shared gNumberOfFutureAppointmentsToShow As Integer
    Public Shared gSchedulerOpenOfficeAlerts As Boolean ' Open Office Alerts in scheduler. 
    Public Shared gZeroAllowedPatientResp As Boolean ' Zero allowed patient responsibilty
    Public Shared gOriginalToolStripColor As System.Drawing.Color
    Public Shared gToolStrip1 As MenuStrip
    Public Shared gToolStrip2 As MenuStrip
    Public Shared gAppointmentId_copy As Integer
    Public Shared gAppointmentDefaultVisitTypeID As Integer
    Public Shared gStartPatientWithEditScreen As Boolean

    'Quixote "launching" globals
    Public Shared gRunningQuixote As Boolean
    Public Shared gQuixoteDatasetPath As String
    Public Shared gQuixoteKey As String
    Public Shared gQuixoteDestination As String
    Public Shared gQuixoteVisitId As Integer
    Public Shared gQuixoteWorkflowFilter As String

    Public Shared gSystemDebugLevel As Integer

    ''' <summary>
    ''' ArrayList is non-generic, so items come back as Object and need a cast such as DirectCast
    ''' before use. A wrong item type shows up only when the cast runs.
    ''' </summary>
    Public Shared gCaseImages As ArrayList
    Public Shared gImage1 As Image
    Public Shared gImage2 As Image
    Public Shared gImage3 As Image
    Public Shared gImage4 As Image
    Public Shared gImage5 As Image
    Public Shared gTreatmentLatImage As Image

    Public Shared gImageUp As Image
    Public Shared gImageDown As Image

    ''' <summary>
    ''' These fields hold SQL statement text and are Nothing until assigned. Executing a SqlCommand
    ''' whose CommandText was set from an unassigned one throws InvalidOperationException when the
    ''' command runs.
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
    Public Shared gSQL_visit2 As String
    Public Shared gSQL_visits_large_text As String
    Public Shared gSQL_visit_scenario_verion As String
    Public Shared gSQL_phys_exam_foot As String
    Public Shared gSQL_phys_exam_daily_treatments As String
    Public Shared gSQL_phys_exam_daily_treatments_detail As String
    Public Shared gSQL_daily_living As String
    Public Shared gSQL_phys_exam_systems_review As String
    Public Shared gSQL_phys_exam_subluxation As String
    Public Shared gSQL_phys_exam_additional_notes As String
    Public Shared gSQL_phys_exam_xray As String
    Public Shared gSQL_phys_exam_custom As String
    Public Shared gSQL_phys_exam_daily_treatments_log As String
    Public Shared gSQL_visit_screens As String
    Public Shared gSQL_phys_exam_red_yellow_flags As String
    Public Shared gSQL_phys_exam_detailed_goals As String
    Public Shared gSQL_Copy_Review_Of_Systems As String
    Public Shared gSQL_Copy_Exams_of_Systems As String
    Public Shared gSQL_Copy_Review_Of_Systems_General As String
    Public Shared gSQL_Copy_Exams_of_Systems_General As String
    Public Shared gSQL_functional_levels As String
    Public Shared gSQL_mri_results As String
    Public Shared gSQL_xray_findings As String
    Public Shared gSQL_phys_exam_function_limits As String
    Public Shared gSQL_phys_exam_dynamic_combos As String
    Public Shared gSQL_phys_exam_fixation As String

    'Workflow Related Global Varaibles
    Public Shared gWfPnlMain As Control
    Public Shared gWfPnlPrevNext As Control
    Public Shared gWfPnlNavigation As Control
    Public Shared gWfSplitter1 As Control
    Public Shared gWfPnlTitle As Control
    Public Shared gCmbWorkflows As Control
    Public Shared gBtnWfNext As Button
    Public Shared gBtnWfPrev As Button

    Public Shared gNotesWindow As Form
    Public Shared gNotesEditWindow As Form

    'touchsms
    Public Shared gTouchSMSEnabled As Boolean
    Public Shared gTouchSMS_User As String
    Public Shared gTouchSMS_Pass As String
    Public Shared gTouchSMS_SenderId As String

    Public Shared gTwilioEnabled As Boolean
    Public Shared gTwilioNumber As String
    Public Shared gTwilioAccountSID As String
    Public Shared gTwilioAuthToken As String

    ''' <summary>
    ''' Const values are copied into each caller at compile time. A change here reaches only code,
    ''' including other assemblies that use this class, that is rebuilt afterwards.
    ''' </summary>
    Public Const ChiroWriteVersion As String = "4.0.0.0"
    Public Const ChiroWriteServicePack As String = "SP2"
    Public Const SchedulerServicePack As String = "SP2"

    'the following is used for creating connection strings for sqlservers
    Public Const DBName As String = "chirowrite"
    Public Const DBUserId As String = "sa"
    Public Const DBPassword As String = "YOUR_DB_PASSWORD"

    'The following "constants" are standard for the application
    Public Const DT_String As Integer = 1
    ''' <summary>
    ''' DT_String, DT_Number and DT_Date are the distinct codes 1, 2 and 3. Any code that compares
    ''' against them depends on those exact numbers, so renumbering one changes how an existing code
    ''' is read.
    ''' </summary>
    Public Const DT_Number As Integer = 2
    Public Const DT_Date As Integer = 3
    ''' <summary>
    ''' g_Yes and g_No are single uppercase letters. Under the default Option Compare Binary, VB's =
    ''' on Strings is case-sensitive, so "y" does not equal g_Yes.
    ''' </summary>
    Public Const g_Yes As String = "Y"
    Public Const g_No As String = "N"

    'define terms that are used for sublux check (patient assessments window)
    Public Const JOINTDYSFUNCTION As String = "Joint Dysfunction"
    'joint dysfunctions     copied over from variables.bas
    Public Const JOINTDYSFUNCTIONPRINT As String = "Joint dysfunctions"

    ''' <summary>
    ''' WM_DDE_INITIATE is the Windows DDE initiate message, written here in decimal (992 is
    ''' &amp;H3E0), for use with the message functions below.
    ''' </summary>
    Public Const WM_DDE_INITIATE As Integer = 992

    ''' <summary>
    ''' WM_VSCROLL (277, which is &amp;H115) asks the receiving window to scroll vertically; the
    ''' scroll action is carried in wParam.
    ''' </summary>
    Public Const WM_VSCROLL As Integer = 277
    ''' <summary>
    ''' Using HWND_BROADCAST as the target handle delivers a message to every top-level window.
    ''' PostMessage returns at once, while SendMessage waits on each recipient in turn.
    ''' </summary>
    Public Const HWND_BROADCAST As Integer = &HFFFF
    Public Const WM_USER As Integer = &H400
    ''' <summary>
    ''' These private ids are offsets above WM_USER. &amp;H400 is 1024, so WM_USERPLUS is 1024 + 221
    ''' = 1245, WM_USERPLUS_PMP is 1024 + 2027 = 3051 and WM_USERPLUS_Quixote is 1024 + 2028 = 3052.
    ''' Sender and receiver must use the same numbers, and any new id has to stay distinct from
    ''' these.
    ''' </summary>
    Public Const WM_USERPLUS As Integer = WM_USER + &HDD
    Public Const WM_USERPLUS_PMP As Integer = WM_USER + &H7EB
    Public Const WM_USERPLUS_Quixote As Integer = WM_USER + &H7EC
    ''' <summary>
    ''' WM_SETREDRAW (11) turns painting off with wParam 0 and back on with wParam 1. Every call
    ''' that turns it off needs a matching call that turns it on, or the window stops repainting.
    ''' </summary>
    Public Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' This id is a plain number shared between the sending and receiving code; unlike the ids
    ''' above, it is not derived from WM_USER.
    ''' </summary>
    Public Const SCHDL_OPEN_PATIENT As Integer = 123123
    ''' <summary>
    ''' TTS_BALLOON and TTS_NOFADE are Long, while the message functions below take Integer
    ''' parameters. Passing them is a narrowing conversion that needs CInt under Option Strict On.
    ''' </summary>
    Public Const TTS_BALLOON As Long = &H40
    Public Const TTS_NOFADE As Long = &H20
    ''' <summary>
    ''' As the index to SetWindowLong, GWL_STYLE (-16) selects the window style. The new value
    ''' replaces the whole style, so extra bits have to be Or-ed into the existing style to keep it.
    ''' </summary>
    Public Const GWL_STYLE As Integer = (-16)
    ''' <summary>
    ''' TTM_SETTIPBKCOLOR sets a tooltip's background colour, passed as a COLORREF in wParam.
    ''' </summary>
    Public Const TTM_SETTIPBKCOLOR As Integer = &H413
    ''' <summary>
    ''' Written as an Integer literal, &amp;H80000000 is -2147483648 in VB, the sign bit alone.
    ''' WS_POPUP can therefore be Or-ed with other Integer style bits without overflow.
    ''' </summary>
    Public Const WS_POPUP As Integer = &H80000000

    ''' <summary>
    ''' SendMessage calls the target window's procedure and waits for it to return, so it blocks
    ''' while that window's thread is busy. The handle and parameters are declared Integer, so an
    ''' IntPtr Handle has to be converted with ToInt32 first.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Public Shared Function SendMessage(ByVal hWnd As Integer, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' PostMessage only queues the message and returns at once, so no result comes back from the
    ''' receiver. A nonzero return means the message was queued.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="PostMessage", CharSet:=CharSet.Auto)>
    Public Shared Function PostMessage(ByVal hWnd As Integer, ByVal message As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' GetSystemMetrics returns the system value selected by Index, such as a screen dimension, and
    ''' returns 0 for an index it does not recognize.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetSystemMetrics")>
    Public Shared Function GetSystemMetrics(ByVal Index As Integer) As Integer
    End Function

    ''' <summary>
    ''' SetWindowLong is Private, so only code inside swglobals can call it. It returns the previous
    ''' value on success and 0 on failure.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowLong")>
    Private Shared Function SetWindowLong(ByVal hwnd As IntPtr, ByVal index As Integer, ByVal val As Integer) As Integer
    End Function

    ''' <summary>
    ''' Used as BitBlt's raster operation, SRCCOPY copies source pixels straight to the destination
    ''' without combining them with existing pixels.
    ''' </summary>
    Public Const SRCCOPY As Integer = &HCC0020

    ''' <summary>
    ''' BitBlt copies an nWidth by nHeight rectangle from (xSrc, ySrc) in the source device context
    ''' to (x, y) in the destination, and returns 0 on failure.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="BitBlt")>
    Public Shared Function BitBlt(ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    End Function

    ''' <summary>
    ''' Each device context obtained from GetDC must be handed back with ReleaseDC using the same
    ''' window handle; a DC that is not released stays held.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetDC")>
    Public Shared Function GetDC(ByVal hwnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseDC")>
    Public Shared Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' RegisterWindowMessage returns the same id, in the range &amp;HC000 to &amp;HFFFF, to every
    ''' process that passes the same string. Separate programs can therefore agree on a message
    ''' without hard-coding its number.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="RegisterWindowMessage", CharSet:=CharSet.Auto)>
    Public Shared Function RegisterWindowMessage(ByVal lpString As String) As Integer
    End Function

    ''' <summary>
    ''' Before the call, the cbSize field of LASTINPUTINFO must be set to the structure's size. The
    ''' returned dwTime is a tick count, and subtracting it from Environment.TickCount gives the
    ''' idle time in milliseconds.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetLastInputInfo")>
    Public Shared Function GetLastInputInfo(ByRef plii As LASTINPUTINFO) As Boolean
    End Function

    ''' <summary>
    ''' SetParent makes hwndchild a child of hwndparent and returns the previous parent, or 0 on
    ''' failure. The return is declared Integer here, not IntPtr.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetParent")>
    Public Shared Function SetParent(ByVal hwndchild As IntPtr, ByVal hwndparent As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' FindWindowEx searches the children of parentHandle that come after childAfter, and a Nothing
    ''' class or title matches any value. Because SetLastError is True, Marshal.GetLastWin32Error
    ''' gives the reason when the result is IntPtr.Zero.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindowEx", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function FindWindowEx(ByVal parentHandle As IntPtr, ByVal childAfter As IntPtr, ByVal lclassName As String, ByVal windowTitle As String) As IntPtr
    End Function

    ''' <summary>
    ''' FindWindow searches only top-level windows and returns the first one matching the class and
    ''' title, or 0 when none matches. Nothing for either argument matches any value.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow")>
    Public Shared Function FindWindow(ByVal lplClassname As String, ByVal lpWindowName As String) As Integer
    End Function

End Class
