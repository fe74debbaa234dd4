-- A few rows for the example: two providers, an insurer, and patient 1 with a charge, a payment
-- and a complaint on visit 1.
INSERT INTO providers (provider_id, last_name, first_name, status, seq_no) VALUES (2, 'Smith', 'Ann', 'Active', 1), (3, 'Jones', 'Bo', 'Active', 2);
INSERT INTO insurance (insurance_id, name, state, address1, status) VALUES (1, 'Acme Health', 'NY', '1 Main St', 'Active');
INSERT INTO patient (patient_id, last_name, first_name) VALUES (1, 'Doe', 'Jane');
INSERT INTO cpt_codes (cpt_code_id, cpt_code, description, taxable) VALUES (10, '97110', 'Therapeutic exercise', 'N');
INSERT INTO patient_payment (payment_id, patient_id, case_id, payment_dt, tax_rate, calc_level) VALUES (1, 1, 1, '2024-03-01', 0, 0), (2, 1, 1, '2024-03-02', 0, 0);
INSERT INTO patient_payment_detail (payment_id, detail_id, cpt_code_id, amt, units) VALUES (1, 1, 10, 45, 2), (2, 1, 0, 60, 1);
INSERT INTO visits (visit_id, patient_id, case_id, visit_date) VALUES (1, 1, 1, '2024-03-01');
INSERT INTO image_areas (image_areas_id, description) VALUES (4, 'Lower Back');
INSERT INTO patient_complaints (complaint_id, patient_id, case_id, visit_id, image_areas_id, sequence_no, severity, pain_level)
  VALUES (1, 1, 1, 1, 4, 1, 'Moderate', '6');
