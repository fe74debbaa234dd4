' Fills numbered lookup slots for drop-down lists from database tables, and rebuilds a few of
' those slots on demand. LoadComboBoxValues works through keys 1 to 88 in order. For each key it
' sets a code column, a display expression and the name that display column carries in the result,
' then passes them, with a table, a data type and an optional filter and ordering, to
' SelectComboBoxValues or SelectComboBoxValuesWhere. Shared flags pick the country filter, the
' provider query and the office label, and slots 62 to 75 load only when gCodesDatabaseAvailable
' is set. Each ReLoad method clears the Description, nCodeValue and sCodeValue arrays of one
' ComboBoxValues slot and repeats that slot's query, so its key and arguments must stay in step
' with LoadComboBoxValues.
Option Strict Off
Option Explicit On

Imports dbconn.dbconn
Imports System.Data.SqlClient
Imports melralin.solutions.sharplibrary
Imports System.Drawing.Printing

Imports C1.Win.C1FlexGrid

Partial Public Class swglobals


    ''' <summary>
    ''' Loads every lookup slot in one pass, one block per key. Each block reassigns all three
    ''' strings before its call, so no value leaks from the previous block. Only the value-set
    ''' blocks sit inside Try. An exception in any other block leaves the sub and skips every later
    ''' slot. Keys must stay unique, because the reload methods below rebuild keys 21, 23, 32, 33
    ''' and 40 with the same arguments.
    ''' </summary>
    Public Shared Sub LoadComboBoxValues()
        ' DECLARE LOCAL VARIABLES.

        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String

        ' gCaseImages is replaced with a new empty ArrayList on every call, so calling this sub
        ' again drops the entries it held.
        gCaseImages = New ArrayList


        ' SET THE LOCAL VARIABLES.

        nKey = 1
        ' Slot 1 uses description as both code and label, so the stored code of a choice is its
        ' visible text. That is why it is passed as DT_String.
        sCodeColumn = "description"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "title", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        nKey = 2
        ' Slot 2 keys on the text column state and shows its description. The country filter below
        ' picks which rows load.
        sCodeColumn = "state"
        sDescriptionColumn = "description"
        AlternateName = "description"

        ' The Canadian flag is tested first. If both the Canadian and the Australian flags are
        ' set, only the CAN rows load.
        If gEnableCanadianSettings = True Then
            SelectComboBoxValuesWhere(nKey, "state", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "country = 'CAN'", "")
        ElseIf gEnableAustralianSettings = True Then
            SelectComboBoxValuesWhere(nKey, "state", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "country = 'AUS'", "")
        Else
            ' The default branch also accepts rows whose country is empty or a single space, so
            ' states stored without a country join the US list.
            SelectComboBoxValuesWhere(nKey, "state", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "country = 'USA' or country = '' or country = ' '", "")
        End If

        ' VISIT TYPES.

        nKey = 3
        sCodeColumn = "visit_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        ' Slot 3 takes only rows whose status is exactly Active. Slot 4 below also accepts rows
        ' with a null status.
        SelectComboBoxValuesWhere(nKey, "visit_type", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "status = 'Active'", "description")

        ' CASE TYPE. 

        nKey = 4
        sCodeColumn = "case_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "case_type", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "(status = 'Active' or status is null)", Nothing)

        ' PROVIDERS. 

        nKey = 5
        ' With multi-office on, the comma join uses a.provider_id=b.provider_id as its join
        ' condition. The list is limited to gSystemOfficeId, and the order comes from the mapping
        ' row's sequence_no, so each office has its own order.
        If gEnableMultiOffice = True Then
            ' Both tables hold provider_id, so the columns are prefixed with b. The label keeps
            ' the alias name, and AlternateName must repeat it.
            sCodeColumn = "b.provider_id"
            sDescriptionColumn = "b.last_name + ', ' + b.first_name name"
            AlternateName = "name"
            ' When either gPMPVersion or gInPhaseEnabled is set, provider_id > 1 keeps ids 0, 1
            ' and any lower ids out of the list. Otherwise every active or null-status provider
            ' appears.
            If gPMPVersion Or gInPhaseEnabled Then
                SelectComboBoxValuesWhere(nKey, "office_provider_mapping a, providers b", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "a.office_id= " & gSystemOfficeId.ToString & " and a.provider_id=b.provider_id and b.provider_id > 1 and (status = 'Active' or status is null)", "a.sequence_no")
            Else
                SelectComboBoxValuesWhere(nKey, "office_provider_mapping a, providers b", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "a.office_id= " & gSystemOfficeId.ToString & " and a.provider_id=b.provider_id and (status = 'Active' or status is null)", "a.sequence_no")
            End If
        Else
            ' The single-office query builds the same "last, first" label from providers alone and
            ' orders it by the provider's own seq_no.
            sCodeColumn = "provider_id"
            sDescriptionColumn = "last_name + ', ' + first_name name"
            AlternateName = "name"
            If gPMPVersion Or gInPhaseEnabled Then
                SelectComboBoxValuesWhere(nKey, "providers", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " provider_id > 1 and (status = 'Active' or status is null)", "seq_no")
            Else
                SelectComboBoxValuesWhere(nKey, "providers", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "(status = 'Active' or status is null)", "seq_no")
            End If
        End If

        ' OFFICE 

        nKey = 6
        ' By default slot 6 shows the plain office name. The flag below widens the label.
        sCodeColumn = "office_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        ' With addresses shown, AlternateName switches to the nameplus alias given in the select
        ' expression. The two must keep the same name.
        If gShowAddressInOfficeDropdown = True Then
            sDescriptionColumn = "name + ', ' + address1 nameplus"
            AlternateName = "nameplus"
        End If
        SelectComboBoxValues(nKey, "offices", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' INSURANCE. 

        nKey = 7
        sCodeColumn = "insurance_id"
        ' isnull turns a missing state or address into an empty string, so the whole label stays
        ' non-null. For example, name 'Plan A' with state 'TX' and a null address1 gives 'Plan A -
        ' TX, '.
        sDescriptionColumn = "name + ' - ' + isnull(state,'') + ', ' + isnull(address1, '') nameplus"
        AlternateName = "nameplus"
        ' The ordering uses the alias nameplus, so the list sorts by the full label, name first.
        SelectComboBoxValuesWhere(nKey, "insurance", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "(status = 'Active' or status is null)", "nameplus")

        ' REFERRAL SOURCE 

        nKey = 8
        ' Slot 8 lists patient rows flagged referral = 'Y' as "last, first". Slot 87 runs the same
        ' filter, and slot 79 takes a lawyer-only subset of it.
        sCodeColumn = "patient_id"
        sDescriptionColumn = "last_name + ', ' + first_name name"
        AlternateName = "name"
        SelectComboBoxValuesWhere(nKey, "patient", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " referral = 'Y' ", Nothing)

        ' WF_ID 

        nKey = 9
        sCodeColumn = "wf_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        ' wf_id > 0 leaves out workflow rows with id 0 or below.
        SelectComboBoxValuesWhere(nKey, "workflows", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " wf_id > 0 ", Nothing)

        ' SECURITY

        nKey = 10
        sCodeColumn = "security_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        SelectComboBoxValues(nKey, "security", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' COLOR SCHEME

        nKey = 11
        ' The code column here is color_scheme itself, read as a number.
        sCodeColumn = "color_scheme"
        sDescriptionColumn = "name"
        AlternateName = "name"
        SelectComboBoxValues(nKey, "color_scheme", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' TREATMENT AREA CATEGORY.    

        nKey = 12
        sCodeColumn = "treatment_cat_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "treatment_categories", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' SCREEN PARTS 

        nKey = 13
        sCodeColumn = "screen_part_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "screen_part", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' DIAGNOSTIC CODES.

        nKey = 14
        ' Slot 14 uses category as both code and label and skips rows where it is null. No
        ' ordering is asked for.
        sCodeColumn = "category"
        sDescriptionColumn = "category"
        AlternateName = "category"
        SelectComboBoxValuesWhere(nKey, "diagnostic_codes", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "category is not null", "")

        ' CPT CODES.  

        nKey = 15
        ' CPT codes are text keys, so slot 15 is loaded as DT_String.
        sCodeColumn = "cpt_code"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "cpt_codes", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' IMAGE TYPES  

        nKey = 16
        sCodeColumn = "image_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "image_type", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' EXTERNAL CASE TYPE.  

        nKey = 17
        sCodeColumn = "ext_case_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "external_case_type", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' TREATMENT AREA CATEGORY.  

        nKey = 18
        sCodeColumn = "treatment_area_cat_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "treatment_area_categories", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' INTRODUCTION TYPES   

        nKey = 19
        sCodeColumn = "introduction_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "introduction_types", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' PROGNOSIS TYPES   

        nKey = 20
        sCodeColumn = "prognosis_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "prognosis_types", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' PHRASE CATEGORIES   

        nKey = 21
        ' Slots 21, 24 and 25 all read the categories table. They differ only in the cat_type
        ' filter, and each is ordered by sequence_no. ReLoadPhraseCategories repeats slot 21's
        ' call exactly.
        sCodeColumn = "category_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "categories", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "cat_type = 'Phrases'", "sequence_no")

        ' ENDING TYPES   

        nKey = 22
        sCodeColumn = "ending_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "ending_types", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' ALERT TYPES   

        nKey = 23
        ' This first load of slot 23 accepts Active or null status. ReLoadAlertTypes later
        ' replaces it with a narrower filter.
        sCodeColumn = "alert_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "alert_types", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "(status = 'Active' or status is null)", "description")

        ' DIAGNOSIS CATEGORIES   

        nKey = 24
        sCodeColumn = "category_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "categories", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "cat_type = 'Diagnosis'", "sequence_no")

        ' CPT CATEGORIES   

        nKey = 25
        sCodeColumn = "category_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "categories", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "cat_type = 'CPT'", "sequence_no")

        ' WORKFLOW CATEGORIES   

        nKey = 26
        sCodeColumn = "wf_category_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        ' Each trailing % makes a prefix match, so any workflow category whose name starts with
        ' one of these five words is taken. The rows are sorted by name.
        SelectComboBoxValuesWhere(nKey, "wf_categories", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "name like 'oswest%' or name like 'daily living%' or name like 'roland%' or name like 'neck disability%' or name like 'pdq%'", "name")

        ' LOWER TREATMENT AREAS   

        nKey = 27
        sCodeColumn = "treatment_area_id"
        sDescriptionColumn = "area"
        AlternateName = "area"
        ' Slots 27, 28 and 29 share one query shape. Only treatment_area_cat_id changes (1, 2, 3),
        ' and each slot is ordered by seq_no.
        SelectComboBoxValuesWhere(nKey, "treatment_area", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "treatment_area_cat_id = 1", "seq_no")

        ' Upper TREATMENT AREAS   

        nKey = 28
        sCodeColumn = "treatment_area_id"
        sDescriptionColumn = "area"
        AlternateName = "area"
        SelectComboBoxValuesWhere(nKey, "treatment_area", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "treatment_area_cat_id = 2", "seq_no")

        ' Cervical TREATMENT AREAS   

        nKey = 29
        sCodeColumn = "treatment_area_id"
        sDescriptionColumn = "area"
        AlternateName = "area"
        SelectComboBoxValuesWhere(nKey, "treatment_area", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "treatment_area_cat_id = 3", "seq_no")

        ' SOFT TISSUE

        nKey = 30
        sCodeColumn = "screen_part_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        ' Slot 30 takes screen part 0 plus every id from 100 up, sorted by description. Slot 13
        ' takes all screen parts unfiltered.
        SelectComboBoxValuesWhere(nKey, "screen_part", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "screen_part_id = 0 or screen_part_id >= 100", "description")

        ' REACTIONS

        nKey = 31
        sCodeColumn = "description"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "reactions", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' MEDICATION

        nKey = 32
        ' Slot 32 keys on the medication text itself. ReLoadMedicationCategories repeats this
        ' call.
        sCodeColumn = "medication"
        sDescriptionColumn = "medication"
        AlternateName = "medication"
        SelectComboBoxValues(nKey, "patient_medications", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' LAB_RESULT

        nKey = 33
        ' Slot 33 keys on test_name text. ReLoadLabResultCategories repeats this call.
        sCodeColumn = "test_name"
        sDescriptionColumn = "test_name"
        AlternateName = "test_name"
        SelectComboBoxValues(nKey, "patient_lab_results", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' VACCINE

        nKey = 34
        sCodeColumn = "vaccine_id"
        sDescriptionColumn = "short_description"
        AlternateName = "short_description"
        SelectComboBoxValuesWhere(nKey, "vaccine_codes", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "status = 'Active'", "short_description")

        ' ETHNICITY

        nKey = 35
        sCodeColumn = "ethnicity_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "ethnicity", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "status = 'Active'", "description")

        ' LANGUAGE

        nKey = 36
        sCodeColumn = "language_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "language", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "status = 'Active'", "sequence_no")

        ' TRAUMA CENTER

        nKey = 37
        sCodeColumn = "facility_id"
        sDescriptionColumn = "facility_name"
        AlternateName = "facility_name"
        ' An empty filter string is passed, and the rows are only sorted by facility_name.
        SelectComboBoxValuesWhere(nKey, "external_entities", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "", "facility_name")

        ' EDUCATION

        nKey = 38
        sCodeColumn = "education_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        ' Slot 38 keeps active rows and leaves out education ids 0 and 1.
        SelectComboBoxValuesWhere(nKey, "education", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active' and education_id > 1 ", "description")

        ' PROVIDERS 

        nKey = 39
        sCodeColumn = "provider_id"
        sDescriptionColumn = "last_name + ', ' + first_name name"
        AlternateName = "name"
        ' Slot 39 keeps only providers whose rcopia_user_id is neither null nor empty, with no
        ' ordering. Slot 5 is the general provider list.
        SelectComboBoxValuesWhere(nKey, "providers", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " rcopia_user_id is not null and rcopia_user_id != '' ", Nothing)

        ' REMINDER CATEGORY

        nKey = 40
        sCodeColumn = "decision_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        ' Slot 40 holds active Reminder rules sorted by name. ReLoadReminderCategories repeats
        ' this filter and order.
        SelectComboBoxValuesWhere(nKey, "clinical_decisions", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active' and rule_type='Reminder' ", "name")

        ' Patient Orders Types

        nKey = 41
        sCodeColumn = "patient_order_id"
        sDescriptionColumn = "order_type"
        AlternateName = "order_type"
        ' Slot 41 reads only patient_orders rows with patient_id = 0, newest create_dt first.
        SelectComboBoxValuesWhere(nKey, "patient_orders", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " patient_id = 0 ", "create_dt desc")

        ' Patient Orders Types

        nKey = 42
        sCodeColumn = "order_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "patient_orders_detail a, orders b", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " and patient_order_id = 0 ", "b.description")

        nKey = 43
        sCodeColumn = "medication"
        sDescriptionColumn = "medication"
        AlternateName = "medication"
        ' Slot 43 keys on the allergy's medication text, sorted by it.
        SelectComboBoxValuesWhere(nKey, "patient_medication_allergy", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "", "medication")

        ' FEE PROFILES

        nKey = 44
        sCodeColumn = "fee_profile_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "fee_profiles", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "status = 'Active'", "description")

        ' NOTE TYPES

        nKey = 45
        sCodeColumn = "note_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "note_types", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "", "description")

        ' SMS PROVIDERS

        nKey = 46
        sCodeColumn = "sms_provider_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        ' Slots 46 and 47 load the whole table with no filter or ordering.
        SelectComboBoxValues(nKey, "sms_providers", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' FORM GROUPS

        nKey = 47
        sCodeColumn = "form_group_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "form_groups", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' RELATIONSHIP CODESET

        nKey = 48
        sCodeColumn = "relationship_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "relationships", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active'", "description")

        ' ONLINE VENDOR

        nKey = 49
        sCodeColumn = "vendor_id"
        sDescriptionColumn = "vendor_name"
        AlternateName = "vendor_name"
        SelectComboBoxValues(nKey, "online_vendor", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' MEMBERSHIP

        nKey = 50
        sCodeColumn = "membership_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "membership", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active'", "description")

        ' CDC OBSERVATION IDENTIFIER

        nKey = 51
        sCodeColumn = "cdc_observation_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "cdc_observation_identifiers", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' ROUTE CODE SET

        nKey = 52
        sCodeColumn = "route_code_set_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "route_code_set", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' BODY SITE

        nKey = 53
        sCodeColumn = "body_site_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "body_site", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' RELATIONSHIP CODESET

        nKey = 54
        sCodeColumn = "relationship_codeset_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "relationship_codeset", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' FINANCIAL CLASS CODESET

        nKey = 55
        sCodeColumn = "financial_class_codeset_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "financial_class_codeset", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' PUBLICITY CODESET

        nKey = 56
        sCodeColumn = "publicity_codeset_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "publicity_codeset", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' IMMUNIZATION_INFORMATION_SOURCE

        nKey = 57
        ' The table and code-column names are passed in the mixed case written here.
        sCodeColumn = "Immunization_information_source_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "Immunization_information_source", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' VACCINE SHEET BARCODES

        nKey = 58
        sCodeColumn = "vis_barcodes_id"
        sDescriptionColumn = "vis_encoded_text"
        AlternateName = "vis_encoded_text"
        ' Slot 58 shows vis_encoded_text as the label for each barcode id.
        SelectComboBoxValues(nKey, "VISBarcodes", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' REFUSAL_CODESET_NIP002_ID

        nKey = 59
        sCodeColumn = "refusal_codeset_nip002_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "refusal_codeset_nip002", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' SOP CODE SETS

        nKey = 60
        sCodeColumn = "sop_id"
        sDescriptionColumn = "description + ', ' + sop_id descript"
        AlternateName = "descript"
        ' Label is description, a comma, then sop_id, with the alias descript, which AlternateName
        ' repeats.
        SelectComboBoxValuesWhere(nKey, "cqm_sop_codes", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "", "sop_id")

        ' SNOMED VISIT TYPE CODESET

        nKey = 61
        sCodeColumn = "snomed_visit_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "cqm_snomed_visit_codes", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)

        ' Slots 62 to 75 each sit in their own Try with an empty Catch, so a failing query there
        ' is dropped silently and the next slot still loads. They run only when
        ' gCodesDatabaseAvailable is set. The name codes..cqm_value_sets refers to the
        ' cqm_value_sets table, default schema, in the database named codes.
        Try
            ' PNEUMOVAX_VACCINE_VALUE_SET  
            If gCodesDatabaseAvailable = True Then
                nKey = 62
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                ' cms_id picks one measure and the IN list picks value sets within it. Codes load
                ' as text, with no ordering.
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 127 and value_set_name in ('History of Pneumococcal Vaccine','Pneumococcal Vaccine Administered','Pneumococcal Vaccine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Pneumovax Vaccine Decline Reason Value Set
            If gCodesDatabaseAvailable = True Then
                nKey = 63
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                ' 'Medical Reason' also appears under cms_id 138 in slot 71 and cms_id 147 in slot
                ' 69. The cms_id keeps each slot to its own measure's rows.
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 139 and value_set_name in ('Medical Reason')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Referral Value Set
            If gCodesDatabaseAvailable = True Then
                nKey = 64
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                ' Slots 64 and 65 share cms_id 50 and differ only in the value set name.
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 50 and value_set_name in ('Referral')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Consultant Report Value Set
            If gCodesDatabaseAvailable = True Then
                nKey = 65
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 50 and value_set_name in ('Consultant Report')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Pneumovax Decline Reason Values Sets 
            If gCodesDatabaseAvailable = True Then
                nKey = 66
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 68 and value_set_name in ('Medical or Other reason not done')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Pneumovax Decline Comfort Menu
            If gCodesDatabaseAvailable = True Then
                nKey = 67
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 123 and value_set_name in ('Bilateral Amputee')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Current Status of Influenza
            If gCodesDatabaseAvailable = True Then
                nKey = 68
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                ' Slots 68 and 69 both read cms_id 147. Slot 68 holds vaccine-given sets, and slot
                ' 69 holds decline, reason and allergy sets.
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 147 and value_set_name in ('Previous Receipt of Influenza Vaccine','Influenza Vaccination','Influenza Vaccine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Current Status of Influenza Reasons
            If gCodesDatabaseAvailable = True Then
                nKey = 69
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 147 and value_set_name in ('Influenza Vaccination Declined','Medical Reason','Patient Reason','System Reason','Allergy to Influenza Vaccine','Allergy to eggs','Intolerance to Influenza Vaccine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Tobacco Cessation and Tobacco Cessation Pharmacotherapy Menu
            If gCodesDatabaseAvailable = True Then
                nKey = 70
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                ' Slots 70 and 71 split cms_id 138 into cessation-action sets and a reason set.
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 138 and value_set_name in ('Tobacco Use Cessation Counseling','Tobacco Use Cessation Pharmacotherapy')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Tobacco Cessation Reason Menu
            If gCodesDatabaseAvailable = True Then
                nKey = 71
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 138 and value_set_name in ('Medical Reason')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Recommendation for Healthy Diet, Physical Activity or Weight Assessment
            If gCodesDatabaseAvailable = True Then
                nKey = 72
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                ' Slots 72 and 73 split cms_id 69 into follow-up sets and not-done reason sets.
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 69 and value_set_name in ('Above Normal Follow-up','Above Normal Medications','Referrals where weight assessment may occur','Below Normal Follow up')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Below Normal Follow UpReasons Menu
            If gCodesDatabaseAvailable = True Then
                nKey = 73
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Slot 74 holds the lower spine imaging value sets of cms_id 166.
            If gCodesDatabaseAvailable = True Then
                nKey = 74
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 166 and value_set_name in ('X-Ray of Lower Spine','CT Scan of Lower Spine','MRI of Lower Spine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Slot 75 holds the dialysis-related value sets of cms_id 165.
            If gCodesDatabaseAvailable = True Then
                nKey = 75
                sCodeColumn = "code"
                sDescriptionColumn = "description"
                AlternateName = "description"
                SelectComboBoxValuesWhere(nKey, "codes..cqm_value_sets", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "cms_id = 165 and value_set_name in ('Dialysis Education','Dialysis Services','ESRD Monthly Outpatient Services','Kidney Transplant','Other Services Related to Dialysis','Vascular Access for Dialysis')", "")
            End If
        Catch ex As Exception
        End Try
        ' Form Name

        nKey = 76
        sCodeColumn = "form_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        ' The value-set slots end here. From slot 76 on, exceptions again propagate out of the
        ' sub.
        SelectComboBoxValues(nKey, "form_groups_details", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' SELECT ALL THE ORTHOTIC ITEMS.     

        nKey = 77
        sCodeColumn = "orthotic_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "orthotics", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' SELECT ALL THE MANUFACTURER ITEMS.     

        nKey = 78
        sCodeColumn = "manufacturer_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValues(nKey, "manufacturer", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)

        ' LAWYER Contact 

        nKey = 79
        sCodeColumn = "patient_id"
        ' isnull on phone_1 keeps the label when no phone is stored. For example, last 'L', first
        ' 'F' and a null phone give 'L, F '.
        sDescriptionColumn = "last_name + ', ' + first_name + ' ' + isnull(phone_1,'') name"
        AlternateName = "name"
        ' These are the same referral rows as slot 8, narrowed to contact_type Lawyer.
        SelectComboBoxValuesWhere(nKey, "patient", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " referral = 'Y' and contact_type = 'Lawyer' ", Nothing)

        ' CLAIM_REASON_CODE

        nKey = 80
        sCodeColumn = "reason_code"
        ' Slots 80 to 82 key on the code text but show the code and description together. For
        ' example, reason_code 'A1' with description 'Text' gives 'A1 - Text' under the alias
        ' combined.
        sDescriptionColumn = "reason_code + ' - ' + description combined"
        AlternateName = "combined"
        SelectComboBoxValuesWhere(nKey, "claim_reason_codes", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, " status = 'Active'", "sequence_no")

        ' INSURANCE_PAYER_TYPE

        nKey = 81
        sCodeColumn = "payer_type_code"
        sDescriptionColumn = "payer_type_code + ' - ' + description combined"
        AlternateName = "combined"
        ' Slots 81 and 82 have no filter and sort by their code column.
        SelectComboBoxValuesWhere(nKey, "payer_type", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "", "payer_type_code")

        ' MEDICARE_INSURANCE_TYPE

        nKey = 82
        sCodeColumn = "medicare_ins_type_code"
        sDescriptionColumn = "medicare_ins_type_code + ' - ' + description combined"
        AlternateName = "combined"
        SelectComboBoxValuesWhere(nKey, "medicare_ins_type", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName, "", "medicare_ins_type_code")

        ' SEND_MESSAGE_TYPE

        nKey = 83
        sCodeColumn = "send_message_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        ' Slots 83 to 86 each keep only rows whose status is exactly Active, in no requested
        ' order.
        SelectComboBoxValuesWhere(nKey, "send_message_type", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active'", Nothing)

        ' REFERRAL SOURCE

        nKey = 84
        sCodeColumn = "source_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "referral_source", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active'", Nothing)

        ' Clearing_Houses

        nKey = 85
        sCodeColumn = "clearinghouse_id"
        sDescriptionColumn = "clearinghouse_name"
        AlternateName = "clearinghouse_name"
        SelectComboBoxValuesWhere(nKey, "clearinghouses", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active'", Nothing)

        ' Allowed_Profiles

        nKey = 86
        sCodeColumn = "allowed_profile_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        SelectComboBoxValuesWhere(nKey, "allowed_profiles", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active'", Nothing)

        ' Patients

        nKey = 87
        sCodeColumn = "patient_id"
        sDescriptionColumn = "last_name + ', ' + first_name name"
        AlternateName = "name"
        ' Slot 87 repeats slot 8's patient query with the same referral = 'Y' filter.
        SelectComboBoxValuesWhere(nKey, "patient", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " referral = 'Y'", Nothing)

        ' Labels

        nKey = 88
        sCodeColumn = "label_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        ' Slot 88 is the last key loaded, so a new slot would take key 89.
        SelectComboBoxValues(nKey, "labels", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName)


    End Sub

    ''' <summary>
    ''' Rebuilds slot 21 with exactly the arguments used for it in LoadComboBoxValues: phrase
    ''' categories from categories, ordered by sequence_no.
    ''' </summary>
    Public Shared Sub ReLoadPhraseCategories()
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        ' SET THE LOCAL VARIABLES.
        ' PHRASE CATEGORIES   
        nKey = 21
        sCodeColumn = "category_id"
        sDescriptionColumn = "description"
        AlternateName = "description"
        With ComboBoxValues(nKey)
            ' Array.Clear, reached here through the instance, resets each element to Nothing or 0
            ' but keeps the array's length. Each array must already exist, because reading .Length
            ' on Nothing throws a NullReferenceException.
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValuesWhere(nKey, "categories", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, "cat_type = 'Phrases'", "sequence_no")
    End Sub

    ''' <summary>
    ''' Rebuilds slot 23 with an alert type filter picked by Type. Types 1 to 5 each map to a
    ''' message_type condition, and any other value adds none. For example, Type 2 gives
    ''' "message_type = 'Instant Message' and status='Active'", while Type 0 gives just
    ''' "status='Active'".
    ''' </summary>
    Public Shared Sub ReLoadAlertTypes(ByVal Type As Integer)
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String

        Dim whereClause As String = ""
        ' SET THE LOCAL VARIABLES.
        ' ALERT TYPES   

        If Type = 1 Then
            whereClause = "message_type = 'Scheduled Alert'"
        ElseIf Type = 2 Then
            whereClause = "message_type = 'Instant Message'"
        ElseIf Type = 3 Then
            whereClause = "message_type = 'Reminder'"
        ElseIf Type = 4 Then
            ' The parentheses keep the OR together. Without them, the and appended below would
            ' bind only to the Reminder test, letting inactive Scheduled Alert rows through.
            whereClause = "(message_type = 'Scheduled Alert' OR message_type = 'Reminder') "
        ElseIf Type = 5 Then
            whereClause = "message_type = 'Kiosk Alert' "
        End If

        ' Unlike the first load of slot 23, which also accepts null status, this reload requires
        ' status='Active'. Alert types with a null status therefore drop out of the list after a
        ' reload.
        nKey = 23
        sCodeColumn = "alert_type_id"
        sDescriptionColumn = "description"
        AlternateName = "description"

        With ComboBoxValues(nKey)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With

        ' After clearing, the three arrays are replaced with zero-length arrays, so the selector
        ' starts from empty arrays. The other reload methods keep the cleared arrays at their old
        ' length.
        ComboBoxValues(nKey).sCodeValue = New String() {}
        ComboBoxValues(nKey).nCodeValue = New Long() {}
        ComboBoxValues(nKey).Description = New String() {}

        ' The Active filter is added after the Type filter, if any, and the order stays by
        ' description as in the first load of slot 23.
        SelectComboBoxValuesWhere(nKey, "alert_types", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, If(whereClause = "", "", whereClause & " and ") & "status='Active'", "description")

    End Sub

    ''' <summary>
    ''' Rebuilds slot 32 from patient_medications with no filter, matching its first load.
    ''' </summary>
    Public Shared Sub ReLoadMedicationCategories()
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        ' SET THE LOCAL VARIABLES.
        ' MEDICATION
        nKey = 32
        sCodeColumn = "medication"
        sDescriptionColumn = "medication"
        AlternateName = "medication"
        With ComboBoxValues(nKey)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValues(nKey, "patient_medications", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)
    End Sub

    ''' <summary>
    ''' Rebuilds slot 33 from patient_lab_results with no filter, matching its first load.
    ''' </summary>
    Public Shared Sub ReLoadLabResultCategories()
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        ' SET THE LOCAL VARIABLES.
        ' LAB_RESULT
        nKey = 33
        sCodeColumn = "test_name"
        sDescriptionColumn = "test_name"
        AlternateName = "test_name"
        With ComboBoxValues(nKey)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValues(nKey, "patient_lab_results", sCodeColumn, sDescriptionColumn, DataType.DT_String, AlternateName)
    End Sub
    ''' <summary>
    ''' Rebuilds slot 40 with the same Active Reminder filter and name ordering as its first load.
    ''' </summary>
    Public Shared Sub ReLoadReminderCategories()
        Dim nKey As Integer
        Dim sCodeColumn As String
        Dim sDescriptionColumn As String
        Dim AlternateName As String
        nKey = 40
        sCodeColumn = "decision_id"
        sDescriptionColumn = "name"
        AlternateName = "name"
        ' As in the other reloads, the slot's arrays must exist before Array.Clear reads their
        ' Length.
        With ComboBoxValues(nKey)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValuesWhere(nKey, "clinical_decisions", sCodeColumn, sDescriptionColumn, DataType.DT_Number, AlternateName, " status = 'Active' and rule_type='Reminder' ", "name")
    End Sub

End Class
