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
CREATE TABLE visit_type (visit_type_id integer PRIMARY KEY, description varchar(100), status varchar(20), dont_check_in varchar(1));
CREATE TABLE case_type (case_type_id integer PRIMARY KEY, description varchar(100), status varchar(20), picture_path varchar(255));
CREATE TABLE providers (provider_id integer PRIMARY KEY, last_name varchar(50), first_name varchar(50), status varchar(20), seq_no integer,
  rcopia_user_id varchar(50), signature_image image, signature_file varchar(255), signature_text varchar(255));
CREATE TABLE office_provider_mapping (office_id integer, provider_id integer, sequence_no integer);
CREATE TABLE offices (office_id integer PRIMARY KEY, name varchar(100), address1 varchar(100));
CREATE TABLE license_info (license_key varchar(100));
CREATE TABLE insurance (insurance_id integer PRIMARY KEY, name varchar(100), state varchar(10), address1 varchar(100), status varchar(20));
CREATE TABLE patient (patient_id integer PRIMARY KEY, last_name varchar(50), first_name varchar(50), referral varchar(1),
  company_name varchar(100), contact_type varchar(50), phone_1 varchar(30), date_of_birth datetime, sex varchar(10), race varchar(100),
  ethnicity_id integer, language_id integer);
CREATE TABLE workflows (wf_id integer PRIMARY KEY, name varchar(100));
CREATE TABLE workflow_items (screen_id integer, name varchar(100));
CREATE TABLE security (security_id integer PRIMARY KEY, name varchar(100));
CREATE TABLE color_scheme (color_scheme integer PRIMARY KEY, name varchar(100));
CREATE TABLE treatment_categories (treatment_cat_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE screen_part (screen_part_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE diagnostic_codes (code varchar(20), description varchar(255), category varchar(100));
CREATE TABLE cpt_codes (cpt_code varchar(20), description varchar(255));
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
  route varchar(50), frequency varchar(50), status varchar(20), closed_dt datetime, create_dt datetime);
CREATE TABLE patient_lab_results (test_name varchar(100), patient_id integer, test_result_value varchar(50), numeric_result varchar(1));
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
CREATE TABLE patient_medication_allergy (patient_id integer, medication varchar(255));
CREATE TABLE fee_profiles (fee_profile_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE note_types (note_type_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE sms_providers (sms_provider_id integer PRIMARY KEY, name varchar(100));
CREATE TABLE form_groups (form_group_id integer PRIMARY KEY, description varchar(100));
CREATE TABLE relationships (relationship_id integer PRIMARY KEY, description varchar(100), status varchar(20));
CREATE TABLE online_vendor (vendor_id integer PRIMARY KEY, vendor_name varchar(100));
CREATE TABLE membership (membership_id integer PRIMARY KEY, description varchar(100), status varchar(20));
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
CREATE TABLE patient_payment_detail (payment_id integer, ins_payments numeric(12,2), ins_balance numeric(12,2), pat_payments numeric(12,2),
  pat_balance numeric(12,2), adjust_writeoff numeric(12,2), writeoff numeric(12,2));
CREATE TABLE patient_membership_bill (patient_membership_bill_id integer PRIMARY KEY, patient_membership_id integer, amt_due numeric(12,2),
  date_due datetime, status varchar(20), xc_account_id varchar(50), account varchar(50), account_type varchar(50), amt_due_next numeric(12,2),
  next_bill_generated varchar(1));

-- Exercise-portal accounts
CREATE TABLE online_interfaces (provider_id integer, vendor_id integer, physiotec_id varchar(50));
