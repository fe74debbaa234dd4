-- The library's database (PostgreSQL, reached through the SQL Server stand-in, which creates SQL
-- Server's own types and built-ins first): the tables and columns the library's jobs use, and the
-- database functions its SQL calls. Codes live in the "codes" schema (codes..table in the SQL).
CREATE SCHEMA IF NOT EXISTS dbo;
CREATE SCHEMA IF NOT EXISTS codes;

-- The current date and time, moved by the caller's offset in hours (gTimeOffset).
CREATE FUNCTION dbo.offsetdate(integer) RETURNS datetime
  LANGUAGE sql STABLE AS $$ SELECT (localtimestamp + make_interval(hours => $1))::datetime $$;
-- Age in whole years on a date.
CREATE FUNCTION dbo.getage(datetime, datetime) RETURNS integer
  LANGUAGE sql IMMUTABLE AS $$ SELECT date_part('year', age($2::date, $1::date))::integer $$;

-- Dropdown lists (LoadComboBoxValues)
CREATE TABLE title (description varchar(50));
CREATE TABLE state (state varchar(10), description varchar(50), country varchar(10));
CREATE TABLE visit_type (visit_type_id integer PRIMARY KEY, description varchar(100), status varchar(20), dont_check_in varchar(1), visit_duration integer);
CREATE TABLE case_type (case_type_id integer PRIMARY KEY, description varchar(100), status varchar(20), picture_path varchar(255));
CREATE TABLE providers (provider_id integer PRIMARY KEY, last_name varchar(50), first_name varchar(50), status varchar(20), seq_no integer,
  rcopia_user_id varchar(50), signature_image image, signature_file varchar(255), signature_text varchar(255), main_provider varchar(1));
CREATE TABLE office_provider_mapping (office_id integer, provider_id integer, sequence_no integer);
CREATE TABLE offices (office_id integer PRIMARY KEY, name varchar(100), address1 varchar(100));
CREATE TABLE license_info (license_key varchar(100));
CREATE TABLE insurance (insurance_id integer PRIMARY KEY, name varchar(100), state varchar(10), address1 varchar(100), status varchar(20));
CREATE TABLE patient (patient_id integer PRIMARY KEY, last_name varchar(50), first_name varchar(50), referral varchar(1),
  company_name varchar(100), contact_type varchar(50), phone_1 varchar(30), date_of_birth datetime, sex varchar(10), race varchar(100),
  ethnicity_id integer, language_id integer, alert_on_checkin varchar(1), eclipse_patient_id integer, external_patient_id varchar(50),
  external_patient_no varchar(50));
CREATE TABLE workflows (wf_id integer PRIMARY KEY, name varchar(100));
CREATE TABLE workflow_items (screen_id integer, name varchar(100));
CREATE TABLE security (security_id integer PRIMARY KEY, name varchar(100), allow_admin varchar(1), allow_new_visit varchar(1),
  allow_edit_visit varchar(1), allow_new_case varchar(1), allow_edit_case varchar(1), allow_reports varchar(1), allow_new_patient varchar(1),
  allow_edit_patient varchar(1), allow_edit_clinical_decisions varchar(1), allow_see_clinical_decisions varchar(1),
  allow_transaction_edit varchar(1), allow_transaction_dt_edit varchar(1), allow_employee_hours_edit varchar(1),
  allow_transaction_frm_app_edit varchar(1), dont_allow_employee_access varchar(1), dont_allow_security_access varchar(1),
  dont_allow_billing_codes_access varchar(1), allow_transaction_edit_always varchar(1));
CREATE TABLE color_scheme (color_scheme integer PRIMARY KEY, name varchar(100));
CREATE TABLE treatment_categories (treatment_cat_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE screen_part (screen_part_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE diagnostic_codes (diagnostic_id integer, code varchar(20), description varchar(255), category varchar(100));
CREATE TABLE cpt_codes (cpt_code_id integer, cpt_code varchar(20), alternate_code varchar(20), description varchar(255), taxable varchar(1),
  type varchar(20), file_to_insurance varchar(1));
CREATE TABLE image_type (image_type_id varchar(20), description varchar(100));
CREATE TABLE external_case_type (ext_case_type_id varchar(20), description varchar(100));
CREATE TABLE treatment_area_categories (treatment_area_cat_id varchar(20), description varchar(100));
CREATE TABLE introduction_types (introduction_type_id varchar(20), description varchar(100));
CREATE TABLE prognosis_types (prognosis_type_id varchar(20), description varchar(100));
CREATE TABLE categories (category_id integer PRIMARY KEY, description varchar(100), cat_type varchar(50), sequence_no integer);
CREATE TABLE ending_types (ending_type_id varchar(20), description varchar(100));
CREATE TABLE alert_types (alert_type_id integer PRIMARY KEY, description varchar(100), status varchar(20), message_type varchar(50));
CREATE TABLE wf_categories (wf_category_id integer PRIMARY KEY, name varchar(100));
CREATE TABLE treatment_area (treatment_area_id integer PRIMARY KEY, area varchar(100), treatment_area_cat_id integer, seq_no integer);
CREATE TABLE reactions (description varchar(100));
CREATE TABLE patient_medications (patient_id integer, medications_id integer, medication varchar(255), dose varchar(50), form varchar(50),
  route varchar(50), frequency varchar(50), status varchar(20), closed_dt datetime, create_dt datetime, effective_dt datetime,
  ndc_code varchar(20), fdb_code varchar(20), generic_name varchar(255), strength_value varchar(20), strength_unit varchar(20), dose_unit varchar(20));
CREATE TABLE patient_lab_results (test_name varchar(100), patient_id integer, test_result_value varchar(50), numeric_result varchar(1),
  test_date datetime);
CREATE TABLE vaccine_codes (vaccine_id integer PRIMARY KEY, short_description varchar(100), status varchar(20));
CREATE TABLE ethnicity (ethnicity_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE language (language_id integer PRIMARY KEY, description varchar(100), status varchar(20), sequence_no integer);
CREATE TABLE external_entities (facility_id integer PRIMARY KEY, facility_name varchar(100));
CREATE TABLE education (education_id integer PRIMARY KEY, description varchar(255), status varchar(20), external_source varchar(1),
  launch_path varchar(255), append_to_url varchar(255));
CREATE TABLE clinical_decisions (decision_id integer PRIMARY KEY, name varchar(100), status varchar(20), rule_type varchar(20), decision_sql text,
  sex varchar(10), age_condition varchar(50), age_begin integer, age_end integer, race varchar(100), ethnicity_id integer, language_id integer,
  description varchar(255), from_date varchar(20), to_date varchar(20), include_dates varchar(1));
CREATE TABLE patient_orders (patient_order_id integer PRIMARY KEY, patient_id integer, order_type varchar(50), create_dt datetime);
CREATE TABLE patient_orders_detail (patient_order_id integer, order_id integer, patient_id integer);
CREATE TABLE orders (order_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE patient_medication_allergy (patient_id integer, medication varchar(255), reaction varchar(255), effective_dt datetime,
  closed_dt datetime, status varchar(20), snomed_code varchar(20), fdb_code varchar(20), fdb_group_code varchar(20), ndc_code varchar(20));
CREATE TABLE fee_profiles (fee_profile_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE note_types (note_type_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE sms_providers (sms_provider_id integer PRIMARY KEY, name varchar(100));
CREATE TABLE form_groups (form_group_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE relationships (relationship_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE online_vendor (vendor_id integer PRIMARY KEY, vendor_name varchar(100));
CREATE TABLE membership (membership_id integer PRIMARY KEY, description varchar(100), status varchar(20), price numeric(12,2),
  billed_every_no integer, billed_every_period varchar(20), month_recurrency varchar(30), discount numeric(12,2));
CREATE TABLE cdc_observation_identifiers (cdc_observation_id integer PRIMARY KEY, description varchar(255));
CREATE TABLE route_code_set (route_code_set_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE body_site (body_site_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE relationship_codeset (relationship_codeset_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE financial_class_codeset (financial_class_codeset_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE publicity_codeset (publicity_codeset_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE immunization_information_source (immunization_information_source_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE visbarcodes (vis_barcodes_id integer PRIMARY KEY, vis_encoded_text varchar(255));
CREATE TABLE refusal_codeset_nip002 (refusal_codeset_nip002_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE cqm_sop_codes (sop_id varchar(20), description varchar(255));
CREATE TABLE cqm_snomed_visit_codes (snomed_visit_type_id varchar(20), description varchar(255));
CREATE TABLE codes.cqm_value_sets (code varchar(50), description varchar(255), cms_id integer, value_set_name varchar(255));
CREATE TABLE form_groups_details (form_id integer, description varchar(100));
CREATE TABLE orthotics (orthotic_type_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE manufacturer (manufacturer_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE claim_reason_codes (reason_code varchar(20), description varchar(255), status varchar(20), sequence_no integer);
CREATE TABLE payer_type (payer_type_code varchar(20), description varchar(255));
CREATE TABLE medicare_ins_type (medicare_ins_type_code varchar(20), description varchar(255));
CREATE TABLE send_message_type (send_message_type_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE referral_source (source_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE clearinghouses (clearinghouse_id integer PRIMARY KEY, clearinghouse_name varchar(100), status varchar(20));
CREATE TABLE allowed_profiles (allowed_profile_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE labels (label_id integer PRIMARY KEY, description varchar(100));

-- Clinical decision alerts
CREATE TABLE clinical_decisions_status (status_id integer PRIMARY KEY, decision_id integer, patient_id integer, viewed varchar(1), dismissed varchar(1));
CREATE TABLE clinical_decisions_conditions (decision_id integer, diagnosis_code_id integer);
CREATE TABLE clinical_decisions_medications (decision_id integer, medication varchar(255));
CREATE TABLE clinical_decisions_laboratory (decision_id integer, test_name varchar(100), measure varchar(5), value numeric(12,2), and_or varchar(3));
CREATE TABLE clinical_decisions_assign (decision_id integer, security_id integer);

-- Claims, payments and memberships
CREATE TABLE billing_settings (close_claims_when_ins_zero varchar(3));
CREATE TABLE patient_claims (claim_id integer PRIMARY KEY, patient_id integer, total_amt numeric(12,2), status varchar(20), paid_dt datetime,
  ins_balance numeric(12,2), ins_payments numeric(12,2), pat_balance numeric(12,2), pat_payments numeric(12,2), balance numeric(12,2),
  payments numeric(12,2), adjust_writeoff numeric(12,2), writeoff numeric(12,2));
CREATE TABLE patient_claims_payments (claim_id integer, payment_id integer);
CREATE TABLE patient_claims_status (claim_id integer, status varchar(20), create_employee_id integer, create_dt datetime);
CREATE TABLE patient_payment (payment_id integer PRIMARY KEY, patient_id integer, case_id integer, payment_dt datetime, fee_profile_id integer,
  tax_rate numeric(6,3), reversed varchar(1), calc_level smallint, claim_generated varchar(1), membership_payment varchar(1),
  patient_membership_bill_id integer);
CREATE TABLE patient_payment_detail (payment_id integer, detail_id integer, cpt_code_id integer, amt numeric(12,2), units integer,
  original varchar(1), description varchar(255), returned varchar(1), unused_payment_amt numeric(12,2), ins_payments numeric(12,2),
  ins_balance numeric(12,2), pat_payments numeric(12,2), pat_balance numeric(12,2), adjust_writeoff numeric(12,2), writeoff numeric(12,2),
  pat_due_amt numeric(12,2), ins_due_amt numeric(12,2));
CREATE TABLE insurance_payment_distribution (insurance_payment_distrib_id integer PRIMARY KEY, insurance_payment_id integer, claim_id integer,
  payment_id integer, detail_id integer, distrib_dt datetime, trans_amt numeric(12,2), trans_code varchar(30), transfer_to varchar(30),
  create_employee_id integer, description varchar(255), create_dt datetime, orig_payment_id integer, orig_detail_id integer, cpt_code varchar(20));
CREATE TABLE patient_deductibles (patient_id integer, case_id integer, payment_id integer, deductible_amt numeric(12,2), transaction_date datetime);
CREATE TABLE patient_external_deductibles (patient_id integer, case_id integer, amt numeric(12,2), effective_dt datetime);
CREATE TABLE patient_membership (patient_membership_id integer PRIMARY KEY, patient_id integer, membership_id integer, status varchar(20),
  start_dt datetime, stop_dt datetime, next_payment_dt datetime, last_payment_dt datetime);
CREATE TABLE appointment_status (status_id integer PRIMARY KEY, description varchar(50));
CREATE TABLE xcharge_account (xcharge_account_id integer PRIMARY KEY, xc_user varchar(50), xc_password varchar(50));
CREATE TABLE patient_membership_bill (patient_membership_bill_id integer PRIMARY KEY, patient_membership_id integer, amt_due numeric(12,2),
  date_due datetime, status varchar(20), xc_account_id varchar(50), account varchar(50), account_type varchar(50), amt_due_next numeric(12,2),
  next_bill_generated varchar(1), amt_paid numeric(12,2));

-- Exercise-portal accounts
CREATE TABLE online_interfaces (provider_id integer, vendor_id integer, physiotec_id varchar(50));

-- Visits, complaints, appointments and check-in
CREATE TABLE visits (visit_id integer PRIMARY KEY, patient_id integer, case_id integer, visit_date datetime, appointment_id integer,
  provider_id integer, xray_desc text, charges_sent varchar(1), signed_date datetime, locked varchar(1), notes text);
CREATE TABLE cases (case_id integer PRIMARY KEY, patient_id integer, provider_id integer, accident_dt datetime, eclipse_case_no integer);
CREATE TABLE appointments (appointment_id integer PRIMARY KEY, patient_id integer, body text, start_dt datetime, end_dt datetime,
  visit_type varchar(100), subject varchar(255), properties text, service_type_id integer, provider_id integer, create_dt datetime,
  case_id integer, status_id integer, visit_type_id integer, check_in_time datetime, check_out_time datetime, update_dt datetime,
  recurring_id integer, visit_id integer, create_employee_id integer, server_time datetime, kiosk_checkin_alert varchar(1));
CREATE TABLE scheduler_settings (walkin_visit_type_id integer, scheduler_time_interval integer, appt_time_interval integer,
  walkin_appointment_variance integer, payment_category_id integer);
CREATE TABLE checked_in (patient_id integer, case_id integer, provider_id integer, visit_type_id integer, room_id integer,
  appointment_id integer, status varchar(20), create_dt datetime, office_id integer, checked_out_dt datetime);
CREATE TABLE system_settings (eclipse_path varchar(255), ezbis_export_path varchar(255), linkrunner_export_path varchar(255),
  inphase_export_path varchar(255), generic_export_path varchar(255), genius_export_path varchar(255), pmp_import_path varchar(255),
  pmp_export_path varchar(255), pay_period_start_dt datetime, days_in_period integer);
CREATE TABLE export_kiosk (external_patient_id varchar(50), external_provider_caseid varchar(50), create_dt datetime);
CREATE TABLE visit_screens (visit_id integer, wf_item_id integer, create_dt datetime);
CREATE TABLE visit_biometrics (visit_id integer);
CREATE TABLE patient_complaints (complaint_id integer PRIMARY KEY, patient_id integer, case_id integer, visit_id integer,
  image_areas_id integer, onset datetime, location varchar(255), severity varchar(50), pain_level varchar(20), overall_comments text,
  pallative_comments text, provocative_comments text, quality_comments text, radiating_comments text, site_comments text,
  timing_comments text, side_effects_comments text, specifics_comments text, sequence_no integer, onset_comments text,
  feeling_today varchar(100), assessment_today varchar(100), pain_type varchar(50), frequency varchar(50), new_condition varchar(50),
  body_side varchar(20), onset_at_accident varchar(50), onset_after_accident varchar(50), original_complaint_id integer, row_version integer);
CREATE TABLE patient_complaints_detail (complaint_id integer, option_id integer, option_type_id integer, row_version integer);
CREATE TABLE image_areas (image_areas_id integer PRIMARY KEY, description varchar(100), coordinates varchar(255));
CREATE TABLE image_areas_options (option_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE image_areas_options_types (option_id integer, option_type_id integer, sequence_no integer);
CREATE TABLE image_option_types (option_type_id integer PRIMARY KEY, option_type varchar(50), description varchar(100),
  print_desc1 varchar(100), print_desc2 varchar(100), print_desc3 varchar(100));
CREATE TABLE patient_education (patient_id integer, patient_education_id integer, education_id integer, description varchar(255), create_dt datetime);
CREATE TABLE daily_living_text (screen_id integer, statement_1 varchar(255), statement_2 varchar(255), statement_3 varchar(255),
  statement_4 varchar(255), statement_5 varchar(255), statement_6 varchar(255), screen_data varchar(255), language_id integer);
CREATE TABLE daily_living_text2 (LIKE daily_living_text);
CREATE TABLE daily_living_1_to_10_text (screen_id integer, question1 varchar(255), low_text varchar(100), high_text varchar(100),
  screen_data varchar(255), language_id integer);
CREATE TABLE dynamic_combos_options (dynamic_combo_id integer, description varchar(255), sequence_no integer);
CREATE TABLE exam_of_systems_dynamic_combos (option_id integer, description varchar(255), sequence_no integer);
CREATE TABLE audit (audit_id integer PRIMARY KEY, employee_id integer, screen_id integer, patient_id integer, case_id integer,
  visit_id integer, action varchar(100), description varchar(255), table_name varchar(100), column_name varchar(100),
  action_type varchar(1), create_dt datetime);
-- The exam and note tables of a visit: what a visit copy carries and a visit delete removes.
DO $$ DECLARE t text; BEGIN
  FOREACH t IN ARRAY ARRAY['phy_exam_neuro', 'phy_exam_ortho', 'phy_exam_rom', 'phy_exam_vital_men_post', 'phys_exam_charges',
    'phys_exam_diagnosis', 'phys_exam_ortho_ii', 'phys_exam_pictures', 'phys_exam_treatments', 'soap', 'soap2', 'phys_exam_foot',
    'phys_exam_daily_treatments', 'phys_exam_daily_treatments_detail', 'phys_exam_daily_treatments_log', 'daily_living',
    'daily_living_1_to_10', 'roland_morris', 'phys_exam_systems_review', 'phys_exam_subluxation', 'phys_exam_additional_notes',
    'phys_exam_additional_details', 'phys_exam_xray', 'phys_exam_custom', 'visits2', 'visits_large_text', 'phys_exam_red_yellow_flags',
    'phys_exam_detailed_goals', 'phys_exam_function_limits', 'phys_exam_function_prior', 'phys_exam_duties_duress',
    'phys_exam_loss_enjoyment', 'phys_exam_fixation', 'phys_exam_dynamic_combos', 'phys_exam_diagnosis_status',
    'phys_exam_diagnostic_requests', 'phys_exam_quality_measures', 'med_exam_comments', 'med_exam_eos', 'med_exam_eos_general',
    'med_exam_ros', 'med_exam_ros_general', 'complaints', 'external_visit_map', 'visit_changes', 'visit_output']
  LOOP EXECUTE format('CREATE TABLE %I (visit_id integer, notes text)', t); END LOOP;
END $$;
ALTER TABLE phys_exam_charges ADD COLUMN charge_id integer;
ALTER TABLE phys_exam_custom ADD COLUMN screen_id integer;
ALTER TABLE phys_exam_diagnosis ADD COLUMN diagnostic_id integer;
