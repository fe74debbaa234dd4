Option Strict Off
Option Explicit On

Imports dbconn.dbconn
Imports System.Data.SqlClient
Imports melralin.solutions.sharplibrary
Imports System.Drawing.Printing

Imports C1.Win.C1FlexGrid

Partial Public Class swglobals


    ''' <summary>
    ''' Fills each ComboBoxValues slot from its own table. Each slot number is the key other
    ''' code uses to find the list, so numbers must not be reused or reordered. The ReLoad subs
    ''' repeat the queries for slots 21, 23, 32, 33 and 40, so a change to one of those queries
    ''' must be made in both places.
    ''' </summary>
    Public Shared Sub LoadComboBoxValues()
        ' DECLARE LOCAL VARIABLES.

        Dim DataTypeChosen As Integer
        Dim FieldNameClause As String
        Dim MasterTableName As String
        Dim SortBy As String

        ' A new empty list is created on every call, so calling this again drops any case
        ' images gathered before.
        gCaseImages = New ArrayList


        ' SET THE LOCAL VARIABLES.

        DataTypeChosen = 1
        FieldNameClause = "description"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "title", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        DataTypeChosen = 2
        FieldNameClause = "state"
        MasterTableName = "description"
        SortBy = "description"

        ' The Canadian setting is checked first, so Canadian states win when both regional
        ' flags are True.
        If gEnableCanadianSettings = True Then
            SelectComboBoxValuesWhere(DataTypeChosen, "state", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "country = 'CAN'", "")
        ElseIf gEnableAustralianSettings = True Then
            SelectComboBoxValuesWhere(DataTypeChosen, "state", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "country = 'AUS'", "")
        Else
            ' The US branch also takes rows whose country is empty or a single space, so
            ' states with no country set still appear.
            SelectComboBoxValuesWhere(DataTypeChosen, "state", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "country = 'USA' or country = '' or country = ' '", "")
        End If

        ' VISIT TYPES.

        DataTypeChosen = 3
        FieldNameClause = "visit_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "visit_type", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "status = 'Active'", "description")

        ' CASE TYPE. 

        DataTypeChosen = 4
        FieldNameClause = "case_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "case_type", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "(status = 'Active' or status is null)", Nothing)

        ' PROVIDERS. 

        DataTypeChosen = 5
        ' With multiple offices, only providers mapped to gSystemOfficeId are listed, in the
        ' mapping table's sequence_no order rather than the providers table's seq_no.
        If gEnableMultiOffice = True Then
            FieldNameClause = "b.provider_id"
            MasterTableName = "b.last_name + ', ' + b.first_name name"
            SortBy = "name"
            ' For PMP or InPhase, provider_id 1 and lower are left out of the list.
            If gPMPVersion Or gInPhaseEnabled Then
                ' gSystemOfficeId is an Integer written into the text, so an office id of 3
                ' gives "a.office_id= 3 and ...".
                SelectComboBoxValuesWhere(DataTypeChosen, "office_provider_mapping a, providers b", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "a.office_id= " & gSystemOfficeId.ToString & " and a.provider_id=b.provider_id and b.provider_id > 1 and (status = 'Active' or status is null)", "a.sequence_no")
            Else
                SelectComboBoxValuesWhere(DataTypeChosen, "office_provider_mapping a, providers b", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "a.office_id= " & gSystemOfficeId.ToString & " and a.provider_id=b.provider_id and (status = 'Active' or status is null)", "a.sequence_no")
            End If
        Else
            FieldNameClause = "provider_id"
            MasterTableName = "last_name + ', ' + first_name name"
            SortBy = "name"
            If gPMPVersion Or gInPhaseEnabled Then
                SelectComboBoxValuesWhere(DataTypeChosen, "providers", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " provider_id > 1 and (status = 'Active' or status is null)", "seq_no")
            Else
                SelectComboBoxValuesWhere(DataTypeChosen, "providers", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "(status = 'Active' or status is null)", "seq_no")
            End If
        End If

        ' OFFICE 

        DataTypeChosen = 6
        FieldNameClause = "office_id"
        MasterTableName = "name"
        SortBy = "name"
        ' With addresses shown, SortBy switches to the nameplus alias given in the select
        ' expression. The two must keep the same name.
        If gShowAddressInOfficeDropdown = True Then
            MasterTableName = "name + ', ' + address1 nameplus"
            SortBy = "nameplus"
        End If
        SelectComboBoxValues(DataTypeChosen, "offices", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' INSURANCE. 

        DataTypeChosen = 7
        FieldNameClause = "insurance_id"
        ' state and address1 are wrapped in isnull so that a NULL in either still leaves a
        ' label, for example name "Plan A", state NULL, address1 "12 Main St" gives "Plan A -
        ' , 12 Main St".
        MasterTableName = "name + ' - ' + isnull(state,'') + ', ' + isnull(address1, '') nameplus"
        SortBy = "nameplus"
        SelectComboBoxValuesWhere(DataTypeChosen, "insurance", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "(status = 'Active' or status is null)", "nameplus")

        ' REFERRAL SOURCE 

        DataTypeChosen = 8
        FieldNameClause = "patient_id"
        MasterTableName = "last_name + ', ' + first_name name"
        SortBy = "name"
        ' Same referral = 'Y' filter as slot 87. Slot 79 narrows it further to contacts of
        ' type Lawyer.
        SelectComboBoxValuesWhere(DataTypeChosen, "patient", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " referral = 'Y' ", Nothing)

        ' WF_ID 

        DataTypeChosen = 9
        FieldNameClause = "wf_id"
        MasterTableName = "name"
        SortBy = "name"
        ' Only workflows with wf_id above 0 are listed.
        SelectComboBoxValuesWhere(DataTypeChosen, "workflows", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " wf_id > 0 ", Nothing)

        ' SECURITY

        DataTypeChosen = 10
        FieldNameClause = "security_id"
        MasterTableName = "name"
        SortBy = "name"
        SelectComboBoxValues(DataTypeChosen, "security", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' COLOR SCHEME

        DataTypeChosen = 11
        FieldNameClause = "color_scheme"
        MasterTableName = "name"
        SortBy = "name"
        SelectComboBoxValues(DataTypeChosen, "color_scheme", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' TREATMENT AREA CATEGORY.    

        DataTypeChosen = 12
        FieldNameClause = "treatment_cat_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "treatment_categories", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' SCREEN PARTS 

        DataTypeChosen = 13
        FieldNameClause = "screen_part_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "screen_part", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' DIAGNOSTIC CODES.

        DataTypeChosen = 14
        FieldNameClause = "category"
        MasterTableName = "category"
        SortBy = "category"
        ' Rows with no category are left out so that no blank entry is added.
        SelectComboBoxValuesWhere(DataTypeChosen, "diagnostic_codes", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "category is not null", "")

        ' CPT CODES.  

        DataTypeChosen = 15
        FieldNameClause = "cpt_code"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "cpt_codes", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' IMAGE TYPES  

        DataTypeChosen = 16
        FieldNameClause = "image_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "image_type", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' EXTERNAL CASE TYPE.  

        DataTypeChosen = 17
        FieldNameClause = "ext_case_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "external_case_type", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' TREATMENT AREA CATEGORY.  

        DataTypeChosen = 18
        FieldNameClause = "treatment_area_cat_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "treatment_area_categories", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' INTRODUCTION TYPES   

        DataTypeChosen = 19
        FieldNameClause = "introduction_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "introduction_types", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' PROGNOSIS TYPES   

        DataTypeChosen = 20
        FieldNameClause = "prognosis_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "prognosis_types", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' PHRASE CATEGORIES   

        DataTypeChosen = 21
        FieldNameClause = "category_id"
        MasterTableName = "description"
        SortBy = "description"
        ' Slots 21, 24 and 25 read the same categories table and differ only in cat_type.
        ' ReLoadPhraseCategories repeats this query for slot 21.
        SelectComboBoxValuesWhere(DataTypeChosen, "categories", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "cat_type = 'Phrases'", "sequence_no")

        ' ENDING TYPES   

        DataTypeChosen = 22
        FieldNameClause = "ending_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "ending_types", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' ALERT TYPES   

        DataTypeChosen = 23
        FieldNameClause = "alert_type_id"
        MasterTableName = "description"
        SortBy = "description"
        ' No message_type filter is used here. ReLoadAlertTypes later narrows slot 23 by
        ' message type.
        SelectComboBoxValuesWhere(DataTypeChosen, "alert_types", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "(status = 'Active' or status is null)", "description")

        ' DIAGNOSIS CATEGORIES   

        DataTypeChosen = 24
        FieldNameClause = "category_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "categories", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "cat_type = 'Diagnosis'", "sequence_no")

        ' CPT CATEGORIES   

        DataTypeChosen = 25
        FieldNameClause = "category_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "categories", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "cat_type = 'CPT'", "sequence_no")

        ' WORKFLOW CATEGORIES   

        DataTypeChosen = 26
        FieldNameClause = "wf_category_id"
        MasterTableName = "name"
        SortBy = "name"
        ' Only workflow categories whose names start with one of these prefixes are listed. A
        ' new category appears here only if its prefix is added.
        SelectComboBoxValuesWhere(DataTypeChosen, "wf_categories", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "name like 'oswest%' or name like 'daily living%' or name like 'roland%' or name like 'neck disability%' or name like 'pdq%'", "name")

        ' LOWER TREATMENT AREAS   

        DataTypeChosen = 27
        FieldNameClause = "treatment_area_id"
        MasterTableName = "area"
        SortBy = "area"
        ' Slots 27, 28 and 29 read the same treatment_area table and differ only in
        ' treatment_area_cat_id (1, 2, 3). They are ordered by seq_no.
        SelectComboBoxValuesWhere(DataTypeChosen, "treatment_area", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "treatment_area_cat_id = 1", "seq_no")

        ' Upper TREATMENT AREAS   

        DataTypeChosen = 28
        FieldNameClause = "treatment_area_id"
        MasterTableName = "area"
        SortBy = "area"
        SelectComboBoxValuesWhere(DataTypeChosen, "treatment_area", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "treatment_area_cat_id = 2", "seq_no")

        ' Cervical TREATMENT AREAS   

        DataTypeChosen = 29
        FieldNameClause = "treatment_area_id"
        MasterTableName = "area"
        SortBy = "area"
        SelectComboBoxValuesWhere(DataTypeChosen, "treatment_area", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "treatment_area_cat_id = 3", "seq_no")

        ' SOFT TISSUE

        DataTypeChosen = 30
        FieldNameClause = "screen_part_id"
        MasterTableName = "description"
        SortBy = "description"
        ' Keeps screen part 0 and every part numbered 100 or higher.
        SelectComboBoxValuesWhere(DataTypeChosen, "screen_part", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "screen_part_id = 0 or screen_part_id >= 100", "description")

        ' REACTIONS

        DataTypeChosen = 31
        FieldNameClause = "description"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "reactions", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' MEDICATION

        DataTypeChosen = 32
        ' ReLoadMedicationCategories repeats this query for slot 32, so change both together.
        FieldNameClause = "medication"
        MasterTableName = "medication"
        SortBy = "medication"
        SelectComboBoxValues(DataTypeChosen, "patient_medications", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' LAB_RESULT

        DataTypeChosen = 33
        ' ReLoadLabResultCategories repeats this query for slot 33, so change both together.
        FieldNameClause = "test_name"
        MasterTableName = "test_name"
        SortBy = "test_name"
        SelectComboBoxValues(DataTypeChosen, "patient_lab_results", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' VACCINE

        DataTypeChosen = 34
        FieldNameClause = "vaccine_id"
        MasterTableName = "short_description"
        SortBy = "short_description"
        SelectComboBoxValuesWhere(DataTypeChosen, "vaccine_codes", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "status = 'Active'", "short_description")

        ' ETHNICITY

        DataTypeChosen = 35
        FieldNameClause = "ethnicity_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "ethnicity", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "status = 'Active'", "description")

        ' LANGUAGE

        DataTypeChosen = 36
        FieldNameClause = "language_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "language", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "status = 'Active'", "sequence_no")

        ' TRAUMA CENTER

        DataTypeChosen = 37
        FieldNameClause = "facility_id"
        MasterTableName = "facility_name"
        SortBy = "facility_name"
        SelectComboBoxValuesWhere(DataTypeChosen, "external_entities", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "", "facility_name")

        ' EDUCATION

        DataTypeChosen = 38
        FieldNameClause = "education_id"
        MasterTableName = "description"
        SortBy = "description"
        ' education_id 1 and lower are left out along with inactive rows.
        SelectComboBoxValuesWhere(DataTypeChosen, "education", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active' and education_id > 1 ", "description")

        ' PROVIDERS 

        DataTypeChosen = 39
        FieldNameClause = "provider_id"
        MasterTableName = "last_name + ', ' + first_name name"
        SortBy = "name"
        ' Unlike slot 5, this list keeps only providers whose rcopia_user_id is neither NULL
        ' nor empty, and ignores status and office.
        SelectComboBoxValuesWhere(DataTypeChosen, "providers", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " rcopia_user_id is not null and rcopia_user_id != '' ", Nothing)

        ' REMINDER CATEGORY

        DataTypeChosen = 40
        FieldNameClause = "decision_id"
        MasterTableName = "name"
        SortBy = "name"
        ' ReLoadReminderCategories repeats this query for slot 40, so change both together.
        SelectComboBoxValuesWhere(DataTypeChosen, "clinical_decisions", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active' and rule_type='Reminder' ", "name")

        ' Patient Orders Types

        DataTypeChosen = 41
        FieldNameClause = "patient_order_id"
        MasterTableName = "order_type"
        SortBy = "order_type"
        ' Only orders with patient_id 0 are listed, newest create_dt first.
        SelectComboBoxValuesWhere(DataTypeChosen, "patient_orders", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " patient_id = 0 ", "create_dt desc")

        ' Patient Orders Types

        DataTypeChosen = 42
        FieldNameClause = "order_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "patient_orders_detail a, orders b", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " and patient_order_id = 0 ", "b.description")

        DataTypeChosen = 43
        FieldNameClause = "medication"
        MasterTableName = "medication"
        SortBy = "medication"
        SelectComboBoxValuesWhere(DataTypeChosen, "patient_medication_allergy", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "", "medication")

        ' FEE PROFILES

        DataTypeChosen = 44
        FieldNameClause = "fee_profile_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "fee_profiles", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "status = 'Active'", "description")

        ' NOTE TYPES

        DataTypeChosen = 45
        FieldNameClause = "note_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "note_types", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "", "description")

        ' SMS PROVIDERS

        DataTypeChosen = 46
        FieldNameClause = "sms_provider_id"
        MasterTableName = "name"
        SortBy = "name"
        SelectComboBoxValues(DataTypeChosen, "sms_providers", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' FORM GROUPS

        DataTypeChosen = 47
        FieldNameClause = "form_group_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "form_groups", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' RELATIONSHIP CODESET

        DataTypeChosen = 48
        FieldNameClause = "relationship_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "relationships", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active'", "description")

        ' ONLINE VENDOR

        DataTypeChosen = 49
        FieldNameClause = "vendor_id"
        MasterTableName = "vendor_name"
        SortBy = "vendor_name"
        SelectComboBoxValues(DataTypeChosen, "online_vendor", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' MEMBERSHIP

        DataTypeChosen = 50
        FieldNameClause = "membership_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "membership", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active'", "description")

        ' CDC OBSERVATION IDENTIFIER

        DataTypeChosen = 51
        FieldNameClause = "cdc_observation_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "cdc_observation_identifiers", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' ROUTE CODE SET

        DataTypeChosen = 52
        FieldNameClause = "route_code_set_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "route_code_set", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' BODY SITE

        DataTypeChosen = 53
        FieldNameClause = "body_site_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "body_site", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' RELATIONSHIP CODESET

        DataTypeChosen = 54
        FieldNameClause = "relationship_codeset_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "relationship_codeset", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' FINANCIAL CLASS CODESET

        DataTypeChosen = 55
        FieldNameClause = "financial_class_codeset_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "financial_class_codeset", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' PUBLICITY CODESET

        DataTypeChosen = 56
        FieldNameClause = "publicity_codeset_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "publicity_codeset", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' IMMUNIZATION_INFORMATION_SOURCE

        DataTypeChosen = 57
        FieldNameClause = "Immunization_information_source_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "Immunization_information_source", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' VACCINE SHEET BARCODES

        DataTypeChosen = 58
        FieldNameClause = "vis_barcodes_id"
        MasterTableName = "vis_encoded_text"
        SortBy = "vis_encoded_text"
        SelectComboBoxValues(DataTypeChosen, "VISBarcodes", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' REFUSAL_CODESET_NIP002_ID

        DataTypeChosen = 59
        FieldNameClause = "refusal_codeset_nip002_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "refusal_codeset_nip002", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' SOP CODE SETS

        DataTypeChosen = 60
        FieldNameClause = "sop_id"
        MasterTableName = "description + ', ' + sop_id descript"
        SortBy = "descript"
        ' Label is description, a comma, then sop_id, with the alias descript, which SortBy
        ' repeats.
        SelectComboBoxValuesWhere(DataTypeChosen, "cqm_sop_codes", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "", "sop_id")

        ' SNOMED VISIT TYPE CODESET

        DataTypeChosen = 61
        FieldNameClause = "snomed_visit_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "cqm_snomed_visit_codes", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)

        ' Slots 62 to 75 read the separate codes database and load only when
        ' gCodesDatabaseAvailable is True. Each one has its own Try with an empty Catch, so an
        ' exception from one value set is dropped and the later value sets and slots 76 to 88
        ' still load.
        Try
            ' PNEUMOVAX_VACCINE_VALUE_SET  
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 62
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 127 and value_set_name in ('History of Pneumococcal Vaccine','Pneumococcal Vaccine Administered','Pneumococcal Vaccine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Pneumovax Vaccine Decline Reason Value Set
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 63
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                ' 'Medical Reason' is also requested for slots 69 and 71, so the cms_id filter
                ' is the only thing that keeps these value sets apart.
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 139 and value_set_name in ('Medical Reason')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Referral Value Set
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 64
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 50 and value_set_name in ('Referral')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Consultant Report Value Set
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 65
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 50 and value_set_name in ('Consultant Report')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Pneumovax Decline Reason Values Sets 
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 66
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 68 and value_set_name in ('Medical or Other reason not done')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Pneumovax Decline Comfort Menu
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 67
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 123 and value_set_name in ('Bilateral Amputee')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Current Status of Influenza
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 68
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 147 and value_set_name in ('Previous Receipt of Influenza Vaccine','Influenza Vaccination','Influenza Vaccine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Current Status of Influenza Reasons
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 69
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 147 and value_set_name in ('Influenza Vaccination Declined','Medical Reason','Patient Reason','System Reason','Allergy to Influenza Vaccine','Allergy to eggs','Intolerance to Influenza Vaccine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Tobacco Cessation and Tobacco Cessation Pharmacotherapy Menu
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 70
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 138 and value_set_name in ('Tobacco Use Cessation Counseling','Tobacco Use Cessation Pharmacotherapy')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Tobacco Cessation Reason Menu
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 71
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 138 and value_set_name in ('Medical Reason')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Recommendation for Healthy Diet, Physical Activity or Weight Assessment
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 72
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 69 and value_set_name in ('Above Normal Follow-up','Above Normal Medications','Referrals where weight assessment may occur','Below Normal Follow up')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            ' Below Normal Follow UpReasons Menu
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 73
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 69 and value_set_name in ('Palliative Care','Patient Reason Refused','Medical or Other reason not done')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 74
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 166 and value_set_name in ('X-Ray of Lower Spine','CT Scan of Lower Spine','MRI of Lower Spine')", "")
            End If
        Catch ex As Exception
        End Try

        Try
            If gCodesDatabaseAvailable = True Then
                DataTypeChosen = 75
                FieldNameClause = "code"
                MasterTableName = "description"
                SortBy = "description"
                SelectComboBoxValuesWhere(DataTypeChosen, "codes..cqm_value_sets", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "cms_id = 165 and value_set_name in ('Dialysis Education','Dialysis Services','ESRD Monthly Outpatient Services','Kidney Transplant','Other Services Related to Dialysis','Vascular Access for Dialysis')", "")
            End If
        Catch ex As Exception
        End Try
        ' Form Name

        DataTypeChosen = 76
        FieldNameClause = "form_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "form_groups_details", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' SELECT ALL THE ORTHOTIC ITEMS.     

        DataTypeChosen = 77
        FieldNameClause = "orthotic_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "orthotics", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' SELECT ALL THE MANUFACTURER ITEMS.     

        DataTypeChosen = 78
        FieldNameClause = "manufacturer_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "manufacturer", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)

        ' LAWYER Contact 

        DataTypeChosen = 79
        FieldNameClause = "patient_id"
        ' phone_1 is wrapped in isnull so that a contact with no phone still gets a label,
        ' ending in a trailing space after the first name.
        MasterTableName = "last_name + ', ' + first_name + ' ' + isnull(phone_1,'') name"
        SortBy = "name"
        SelectComboBoxValuesWhere(DataTypeChosen, "patient", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " referral = 'Y' and contact_type = 'Lawyer' ", Nothing)

        ' CLAIM_REASON_CODE

        DataTypeChosen = 80
        FieldNameClause = "reason_code"
        ' Label is code, a dash, then description, for example code "45" with "Charge exceeds
        ' fee" gives "45 - Charge exceeds fee". Slots 81 and 82 build their labels the same
        ' way.
        MasterTableName = "reason_code + ' - ' + description combined"
        SortBy = "combined"
        SelectComboBoxValuesWhere(DataTypeChosen, "claim_reason_codes", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, " status = 'Active'", "sequence_no")

        ' INSURANCE_PAYER_TYPE

        DataTypeChosen = 81
        FieldNameClause = "payer_type_code"
        MasterTableName = "payer_type_code + ' - ' + description combined"
        SortBy = "combined"
        SelectComboBoxValuesWhere(DataTypeChosen, "payer_type", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "", "payer_type_code")

        ' MEDICARE_INSURANCE_TYPE

        DataTypeChosen = 82
        FieldNameClause = "medicare_ins_type_code"
        MasterTableName = "medicare_ins_type_code + ' - ' + description combined"
        SortBy = "combined"
        SelectComboBoxValuesWhere(DataTypeChosen, "medicare_ins_type", FieldNameClause, MasterTableName, DataType.DT_String, SortBy, "", "medicare_ins_type_code")

        ' SEND_MESSAGE_TYPE

        DataTypeChosen = 83
        FieldNameClause = "send_message_type_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "send_message_type", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active'", Nothing)

        ' REFERRAL SOURCE

        DataTypeChosen = 84
        FieldNameClause = "source_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "referral_source", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active'", Nothing)

        ' Clearing_Houses

        DataTypeChosen = 85
        FieldNameClause = "clearinghouse_id"
        MasterTableName = "clearinghouse_name"
        SortBy = "clearinghouse_name"
        SelectComboBoxValuesWhere(DataTypeChosen, "clearinghouses", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active'", Nothing)

        ' Allowed_Profiles

        DataTypeChosen = 86
        FieldNameClause = "allowed_profile_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValuesWhere(DataTypeChosen, "allowed_profiles", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active'", Nothing)

        ' Patients

        DataTypeChosen = 87
        FieldNameClause = "patient_id"
        MasterTableName = "last_name + ', ' + first_name name"
        SortBy = "name"
        ' Same table and referral = 'Y' filter as slot 8, held in its own slot.
        SelectComboBoxValuesWhere(DataTypeChosen, "patient", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " referral = 'Y'", Nothing)

        ' Labels

        DataTypeChosen = 88
        FieldNameClause = "label_id"
        MasterTableName = "description"
        SortBy = "description"
        SelectComboBoxValues(DataTypeChosen, "labels", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy)


    End Sub

    ''' <summary>
    ''' Reloads slot 21 with the same query LoadComboBoxValues uses for it, so the two must stay
    ''' identical.
    ''' </summary>
    Public Shared Sub ReLoadPhraseCategories()
        Dim DataTypeChosen As Integer
        Dim FieldNameClause As String
        Dim MasterTableName As String
        Dim SortBy As String
        ' SET THE LOCAL VARIABLES.
        ' PHRASE CATEGORIES   
        DataTypeChosen = 21
        FieldNameClause = "category_id"
        MasterTableName = "description"
        SortBy = "description"
        ' Clears all three parallel lists together so the reload starts from no entries. They
        ' must already exist, since .Clear is called on them.
        With ComboBoxValues(DataTypeChosen)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValuesWhere(DataTypeChosen, "categories", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, "cat_type = 'Phrases'", "sequence_no")
    End Sub

    ''' <summary>
    ''' Type picks the message_type filter: 1 Scheduled Alert, 2 Instant Message, 3 Reminder, 4
    ''' Scheduled Alert or Reminder, 5 Kiosk Alert. The list then replaces slot 23, which
    ''' LoadComboBoxValues filled with every active alert type.
    ''' </summary>
    Public Shared Sub ReLoadAlertTypes(ByVal Type As Integer)
        Dim DataTypeChosen As Integer
        Dim FieldNameClause As String
        Dim MasterTableName As String
        Dim SortBy As String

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
            whereClause = "(message_type = 'Scheduled Alert' OR message_type = 'Reminder') "
        ElseIf Type = 5 Then
            whereClause = "message_type = 'Kiosk Alert' "
        End If

        DataTypeChosen = 23
        FieldNameClause = "alert_type_id"
        MasterTableName = "description"
        SortBy = "description"

        ' All three parallel lists of slot 23 are emptied together, so the reload starts from
        ' no entries. They must already exist, because .Clear is called on them.
        With ComboBoxValues(DataTypeChosen)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With

        ' Each field is then set to a new zero-length array, so slot 23 holds empty lists
        ' before the loader runs.
        ComboBoxValues(DataTypeChosen).sCodeValue = New String() {}
        ComboBoxValues(DataTypeChosen).nCodeValue = New Long() {}
        ComboBoxValues(DataTypeChosen).Description = New String() {}

        ' The Active filter is added after the Type filter, if any, and the order stays by
        ' description as in the first load of slot 23.
        SelectComboBoxValuesWhere(DataTypeChosen, "alert_types", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, If(whereClause = "", "", whereClause & " and ") & "status='Active'", "description")

    End Sub

    ''' <summary>
    ''' Reloads slot 32 with the same query LoadComboBoxValues uses, after the list is emptied.
    ''' </summary>
    Public Shared Sub ReLoadMedicationCategories()
        Dim DataTypeChosen As Integer
        Dim FieldNameClause As String
        Dim MasterTableName As String
        Dim SortBy As String
        ' SET THE LOCAL VARIABLES.
        ' MEDICATION
        DataTypeChosen = 32
        FieldNameClause = "medication"
        MasterTableName = "medication"
        SortBy = "medication"
        With ComboBoxValues(DataTypeChosen)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValues(DataTypeChosen, "patient_medications", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)
    End Sub

    ''' <summary>
    ''' Reloads slot 33 with the same query LoadComboBoxValues uses, after the list is emptied.
    ''' </summary>
    Public Shared Sub ReLoadLabResultCategories()
        Dim DataTypeChosen As Integer
        Dim FieldNameClause As String
        Dim MasterTableName As String
        Dim SortBy As String
        ' SET THE LOCAL VARIABLES.
        ' LAB_RESULT
        DataTypeChosen = 33
        FieldNameClause = "test_name"
        MasterTableName = "test_name"
        SortBy = "test_name"
        With ComboBoxValues(DataTypeChosen)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValues(DataTypeChosen, "patient_lab_results", FieldNameClause, MasterTableName, DataType.DT_String, SortBy)
    End Sub
    ''' <summary>
    ''' Reloads slot 40 with the same query LoadComboBoxValues uses, after the list is emptied.
    ''' </summary>
    Public Shared Sub ReLoadReminderCategories()
        Dim DataTypeChosen As Integer
        Dim FieldNameClause As String
        Dim MasterTableName As String
        Dim SortBy As String
        DataTypeChosen = 40
        FieldNameClause = "decision_id"
        MasterTableName = "name"
        SortBy = "name"
        With ComboBoxValues(DataTypeChosen)
            .Description.Clear(.Description, 0, .Description.Length)
            .nCodeValue.Clear(.nCodeValue, 0, .nCodeValue.Length)
            .sCodeValue.Clear(.sCodeValue, 0, .sCodeValue.Length)
        End With
        SelectComboBoxValuesWhere(DataTypeChosen, "clinical_decisions", FieldNameClause, MasterTableName, DataType.DT_Number, SortBy, " status = 'Active' and rule_type='Reminder' ", "name")
    End Sub

End Class
