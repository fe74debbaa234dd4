Partial Public Class swglobals

    ''' <summary>
    ''' Numbering starts at 1, so a DataType field left at its default value of 0 matches neither
    ''' member.
    ''' </summary>
    Public Enum DataType
        DT_Number = 1
        DT_String = 2
    End Enum

    ''' <summary>
    ''' DetailsNone is 0, so a field of this type that is never set reads as DetailsNone.
    ''' </summary>
    Public Enum AdditionalDetailsType
        DetailsNone = 0
        DetailsType1 = 1
        DetailsType2 = 2
        DetailsType3 = 3
    End Enum

    ''' <summary>
    ''' In a new instance all three arrays are Nothing, so each one needs ReDim or an assignment
    ''' before it is indexed. Assigning the structure copies only the array references, so both
    ''' copies then share the same arrays.
    ''' </summary>
    Public Structure structComboBoxValues
        Public sCodeValue() As String
        Public nCodeValue() As Long
        Public Description() As String
    End Structure

    ''' <summary>
    ''' Assigning this structure or passing it ByVal copies all nine fields, so changes made to the
    ''' copy leave the original unchanged.
    ''' </summary>
    Public Structure structDailyLiving
        Public ScreenId As Integer
        Public LanguageId As Integer
        Public sStatement1 As String
        Public sStatement2 As String
        Public sStatement3 As String
        Public sStatement4 As String
        Public sStatement5 As String
        Public sStatement6 As String
        Public sScreenData As String
    End Structure

    ''' <summary>
    ''' Every assignment copies all of these fields. An element read from a collection such as a
    ''' List is therefore a copy, and changes to it must be written back to the collection.
    ''' </summary>
    Public Structure structPatientCompliants
        Public ImageAreaId As Integer
        Public ComplaintId As Integer
        Public SequenceNo As Integer
        Public FullText As String
        Public FullTextNoNewline As String
        Public ComplaintOriginalArea As String
        Public ComplaintArea As String
        Public Print1ComplaintArea As String
        Public ComplaintAreaPrint2 As String
        Public ComplaintAreaPrint3 As String
        ''' <summary>
        ''' Onset is DateTime.MinValue until it is set, so code that reads it cannot tell an unset
        ''' value from a real date by checking for Nothing.
        ''' </summary>
        Public Onset As DateTime
        Public OnsetAtAccident As String
        Public OnsetAfterAccident As String
        Public Location As String
        Public Severity As String
        Public Frequency As String
        Public PainLevel As String
        Public PainType As String
        Public NewCondition As String
        Public BodySide As String
        Public FeelingToday As String
        Public AssessmentToday As String
        Public AreaDescription As String
        Public OverallComments As String
        Public OnsetComments As String
        Public PallativeComments As String
        Public ProvocativeComments As String
        Public QualityComments As String
        Public RadiatingComments As String
        Public SideEffectsComments As String
        Public SpecificsComments As String
        Public TimingComments As String
        ''' <summary>
        ''' DetailsAvailable is False unless it is set explicitly.
        ''' </summary>
        Public DetailsAvailable As Boolean
        Public OnsetComment As String
        Public PallativeComment As String
        Public ProvocativeComment As String
        Public QualityComment As String
        Public RadiatingComment As String
        Public SideEffectsComment As String
        Public SpecificsComment As String
        Public TimingComment As String
        Public PallativeList As String
        Public ProvocativeList As String
        Public QualityList As String
        Public RadiatingList As String
        Public SideEffectsList As String
        Public SpecificsList As String
        Public TimingList As String
        Public PallativePrint1 As String
        Public ProvocativePrint1 As String
        Public QualityPrint1 As String
        Public RadiatingPrint1 As String
        Public SideEffectsPrint1 As String
        Public SpecificsPrint1 As String
        Public TimingPrint1 As String
        Public PallativePrint2 As String
        Public ProvocativePrint2 As String
        Public QualityPrint2 As String
        Public RadiatingPrint2 As String
        Public SideEffectsPrint2 As String
        Public SpecificsPrint2 As String
        Public TimingPrint2 As String
        Public PallativePrint3 As String
        Public ProvocativePrint3 As String
        Public QualityPrint3 As String
        Public RadiatingPrint3 As String
        Public SideEffectsPrint3 As String
        Public SpecificsPrint3 As String
        Public TimingPrint3 As String
    End Structure

    ' What a patient's tab keeps in its Tag: the patient's globals when the tab opened and its
    ' stack of open forms (OpenForms, with their names in OpenFormsType).
    Public Structure structPatientEnvironmentVariables
        Public gnCurrentPatientId As Integer
        Public gnCurrentProviderId As Integer
        Public gnCurrentPatientName As String
        Public gCurrentPatientFirstName As String
        Public gCurrentPatientLastName As String
        Public gCurrentPatientTitle As String
        Public gCurrentPatientSex As String
        Public gbPatientHasDateOfBirth As Boolean
        Public lblCurrentPatientText As String
        Public lblNoVisitsText As String
        Public lblLastVisitText As String
        Public lblExternalNoText As String
        Public gnCurrentVisitId As Integer
        Public gnCurrentCaseId As Integer
        ''' <summary>
        ''' gCurrentAccidentDate is Date.MinValue in a new instance.
        ''' </summary>
        Public gCurrentAccidentDate As Date
        ''' <summary>
        ''' OpenForms and OpenFormsType are references. A copy of the structure shares both lists
        ''' with the original, so adding or removing forms through either one changes both. Both are
        ''' Nothing until they are created.
        ''' </summary>
        Public OpenForms As ArrayList
        Public OpenFormsType As ArrayList
    End Structure

    ' One language's wording of a kiosk item.
    Public Structure TranslationItemStruct
        Public LanguageId As Integer
        Public EnglishString As String
        Public TranslationString As String
        ''' <summary>
        ''' KioskInstructions is a class reference, so copies of this structure share one
        ''' InstructionsTranslationItem instance. It is Nothing until assigned.
        ''' </summary>
        Public KioskInstructions As InstructionsTranslationItem
    End Structure

    ' A kiosk control (or option type) and its TranslationItemStruct entries.
    Public Structure TranslationControlItemStruct
        Public ControlId As Integer
        ''' <summary>
        ''' TranslationArray is Nothing in a new instance and must be created before
        ''' TranslationItemStruct entries can be added.
        ''' </summary>
        Public TranslationArray As ArrayList
    End Structure

    ' The kiosk instructions of one language.
    Public Class InstructionsTranslationItem
    End Class

    ' Filled by GetLastInputInfo.
    Public Structure LASTINPUTINFO
        ''' <summary>
        ''' GetLastInputInfo requires cbSize to hold the structure's size before the call. For these
        ''' two UInteger fields that is 8 bytes. These two fields must keep this order and these
        ''' types so that the structure matches the native layout.
        ''' </summary>
        Public cbSize As UInteger
        ''' <summary>
        ''' dwTime is the system tick count, in milliseconds, at the last input event, and it wraps
        ''' about every 49.7 days. Idle time is the difference from the current tick count. For
        ''' example, 125000 now minus 120000 gives 5 seconds.
        ''' </summary>
        Public dwTime As UInteger
    End Structure

End Class
