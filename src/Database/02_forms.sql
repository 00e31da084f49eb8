-- Dynamic checklist forms: definitions (forms, pages, groups, items), saved entries with their answers,
-- the save-point log, mandatory-form settings, form-usage records and the forms' flat tables, with sample data.
--
-- Sample data:
--   F001 "Initial Assessment": page 1 (items of every control type, top group G101 and sub-group G102),
--        page 2 (top group G201 without items of its own and sub-groups G202 IP / G203 OP / G204 both,
--        whose items hold the placeholders). Flat table: dyninitialassessment ("DYN" + "InitialAssessment").
--   F000 "Consent": required before F001 for IP and for OP (mandatory_pages). Flat table: dynconsent.
--   Entry 1: F000 saved for admission IP0001, so ValidateMandatoryPages('F001', 'IP0001', '') is True.
--            No F000 entry exists for OP visit V0001, so ValidateMandatoryPages('F001', 'V0001', 'OP') is False.
--   Entry 2: F001 for IP0001 with answers and two save points (yesterday 09:00:00 by U001, 14:30:15 by U002).

CREATE TABLE checklists (
    ckl_code varchar(20) PRIMARY KEY,
    ckl_name varchar(200) NOT NULL          -- the form's title; its flat table is "dyn" + title without its first space
);

CREATE TABLE checklist_pages (
    ckl_code varchar(20) NOT NULL REFERENCES checklists,
    npageno integer NOT NULL,
    cpagename varchar(100) NOT NULL,
    PRIMARY KEY (ckl_code, npageno)
);

-- A group of questions on a page: level 1 is a top group, level 2 a sub-group of cparent_group.
CREATE TABLE checklist_groups (
    ckg_code varchar(20) PRIMARY KEY,
    ckl_code varchar(20) NOT NULL,
    npageno integer NOT NULL,
    ckg_name varchar(200) NOT NULL,
    ckg_level integer NOT NULL DEFAULT 1,
    cparent_group varchar(20) REFERENCES checklist_groups,
    ckg_order integer NOT NULL DEFAULT 0,
    FOREIGN KEY (ckl_code, npageno) REFERENCES checklist_pages
);

-- A question. ckc_type: O = OP, I = IP, B = both, NULL = none (which placeholder set its text uses).
-- ckd_control_type: T text, M multiline, C checkbox, R radio, K rich text, L label.
-- ckd_values: options, comma separated; an option holding a comma is written in double quotes.
CREATE TABLE checklist_items (
    cd_code varchar(20) PRIMARY KEY,
    ckg_code varchar(20) NOT NULL REFERENCES checklist_groups,
    ndisp_order integer NOT NULL DEFAULT 0,
    item text NOT NULL,
    ckc_type char(1) CHECK (ckc_type IN ('O', 'I', 'B')),
    ckd_control_type char(1) NOT NULL CHECK (ckd_control_type IN ('T', 'M', 'C', 'R', 'K', 'L')),
    ckd_values text,
    answers text,                           -- default answer
    ckd_other char(1) NOT NULL DEFAULT 'N' CHECK (ckd_other IN ('Y', 'N')),
    ckd_othercaption varchar(100),
    ckd_desc text,
    ckd_combo_entry text
);

-- A saved entry of a form for a patient's admission (ip_no) or OP visit (visit_no).
CREATE TABLE checklist_entries (
    icn_slno serial PRIMARY KEY,
    ckl_code varchar(20) NOT NULL REFERENCES checklists,
    pt_no varchar(20),
    ip_no varchar(20),
    visit_no varchar(20),
    tb_slno varchar(20),
    user_code varchar(20),
    icd_entdate timestamp NOT NULL
);

CREATE TABLE checklist_entry_values (
    icn_slno integer NOT NULL REFERENCES checklist_entries,
    cd_code varchar(20) NOT NULL REFERENCES checklist_items,
    icc_value text,
    ckd_othervalue text,
    PRIMARY KEY (icn_slno, cd_code)
);

-- Save points: who saved the entry when (to the second), and all its answers at that time.
CREATE TABLE checklist_log (
    log_id serial PRIMARY KEY,
    icn_slno integer NOT NULL REFERENCES checklist_entries,
    user_code varchar(20),
    log_datetime timestamp(0) NOT NULL
);

CREATE TABLE checklist_log_values (
    log_id integer NOT NULL REFERENCES checklist_log,
    cd_code varchar(20) NOT NULL,
    icc_value text,
    ckd_othervalue text,
    PRIMARY KEY (log_id, cd_code)
);

-- Forms that must have a saved entry for the same admission (opip 'IP') or OP visit (opip 'OP')
-- before form ckl_code may be saved.
CREATE TABLE mandatory_pages (
    ckl_code varchar(20) NOT NULL REFERENCES checklists,
    required_ckl_code varchar(20) NOT NULL REFERENCES checklists,
    opip varchar(2) NOT NULL CHECK (opip IN ('IP', 'OP')),
    PRIMARY KEY (ckl_code, required_ckl_code, opip)
);

-- Records that a form was opened for a patient's visit or admission (SettingsBLL.SaveDynFormDetails).
CREATE TABLE dyn_form_usage (
    usage_id serial PRIMARY KEY,
    pt_no varchar(20),
    adm_no varchar(20),                     -- OP visit number
    ip_no varchar(20),
    do_code varchar(20),
    ckl_code varchar(20),
    click_type varchar(10),
    opip varchar(2) NOT NULL,
    used_at timestamp NOT NULL DEFAULT localtimestamp
);

-- ---------------------------------------------------------------- sample forms

INSERT INTO checklists VALUES ('F000', 'Consent'), ('F001', 'Initial Assessment');
INSERT INTO checklist_pages VALUES ('F000', 1, 'Consent'), ('F001', 1, 'Assessment'), ('F001', 2, 'Summary');

INSERT INTO checklist_groups VALUES
 ('G001', 'F000', 1, 'Consent for treatment', 1, NULL, 1),
 ('G101', 'F001', 1, 'General Information', 1, NULL, 1),
 ('G102', 'F001', 1, 'Nursing Assessment', 2, 'G101', 1),
 ('G201', 'F001', 2, 'Record Summary', 1, NULL, 1),
 ('G202', 'F001', 2, 'Admission', 2, 'G201', 1),
 ('G203', 'F001', 2, 'Outpatient Visit', 2, 'G201', 2),
 ('G204', 'F001', 2, 'Patient and Hospital', 2, 'G201', 3);

INSERT INTO checklist_items (cd_code, ckg_code, ndisp_order, item, ckc_type, ckd_control_type, ckd_values, answers, ckd_other, ckd_othercaption, ckd_desc) VALUES
 ('CN01', 'G001', 1, 'Consent given', NULL, 'R', 'Yes,No', NULL, 'N', NULL, 'Consent'),
 ('CN02', 'G001', 2, 'Signed by', NULL, 'T', NULL, NULL, 'N', NULL, 'Signed by'),

 ('IA01', 'G101', 1, 'Chief complaint', NULL, 'T', NULL, NULL, 'N', NULL, 'Chief complaint'),
 ('IA02', 'G101', 2, 'History of present illness', NULL, 'M', NULL, 'None reported', 'N', NULL, 'History'),
 ('IA03', 'G101', 3, 'Mobility', NULL, 'R', 'Independent,Needs assistance,Bed bound', NULL, 'Y', 'Other', 'Mobility'),
 ('IA04', 'G101', 4, 'Past medical history', NULL, 'C', 'Diabetes,Hypertension,"Asthma, COPD",None', NULL, 'N', NULL, 'Past history'),
 ('IA05', 'G102', 1, 'Please complete every field of this assessment.', NULL, 'L', NULL, NULL, 'N', NULL, 'Instruction'),
 ('IA06', 'G102', 2, 'Skin and wound notes', NULL, 'K', NULL, '<b>Skin:</b> intact', 'N', NULL, 'Skin'),
 ('IA07', 'G102', 3, 'Assessed by [USERNAME]', NULL, 'T', NULL, NULL, 'N', NULL, 'Assessed by'),

 ('IA08', 'G202', 1, 'Admitted on [Admission Date] to [Ward].', 'I', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA09', 'G202', 2, 'Nurse notes: [Nurse Notes]', 'I', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA10', 'G202', 3, 'Doctors orders: [Doctors Orders] Progress notes: [Progress Notes]', 'I', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA11', 'G202', 4, 'Care plan: [Care Plan] Anaesthetic machine: [Vitals Anaesthetic Machine]', 'I', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA12', 'G203', 1, 'Visit [Visit NO.] at [Appointment Time]. Complaints: [Complaints]', 'O', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA13', 'G203', 2, 'Patient [PatientName] ([Patient#])', 'O', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA14', 'G204', 1, '[PatientName] ([Patient#]), [Age#], [Gender], born [Date Of Birth]; [Marital Status], [Occupation], [Religion], [Nationality]', 'B', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA15', 'G204', 2, 'Contact: [Mobile] [Email] [Address]; emergency contact [Emergency Contact]; civil ID [Emirates ID]; passport [Passport NO.] issued at [Issues Place], expires [Passport Expiry Date]', 'B', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA16', 'G204', 3, 'Insurance: [Insurance] card [Card NO.] policy [Policy NO.] deduction [Deduction] expiry [Insurance Expiry Date]; registered [Patient Registered Date]; company [Company]', 'B', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA17', 'G204', 4, '[Hospital Name] [Hospital Address] [Hospital Email]', 'B', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA18', 'G204', 5, 'Doctor: [DoctorName] [Qualification] [Speciality] [Doctor Registraion No]', 'B', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA19', 'G204', 6, 'Diagnosis: [Diagnosis] Prescription: [Prescription] Vital signs: [Vital Signs] Allergies: [Allergies]', 'B', 'L', NULL, NULL, 'N', NULL, NULL),
 ('IA20', 'G204', 7, 'Appointment [Appointment Time], visit [Visit NO.]. Printed on [Print Date] at [Print Time] by [USERNAME]', 'B', 'L', NULL, NULL, 'N', NULL, NULL);

INSERT INTO mandatory_pages VALUES ('F001', 'F000', 'IP'), ('F001', 'F000', 'OP');

-- ---------------------------------------------------------------- sample entries and save points

INSERT INTO checklist_entries (icn_slno, ckl_code, pt_no, ip_no, visit_no, tb_slno, user_code, icd_entdate) VALUES
 (1, 'F000', 'P0001', 'IP0001', NULL, NULL, 'U001', CURRENT_DATE - 2 + TIME '10:00:00'),
 (2, 'F001', 'P0001', 'IP0001', NULL, NULL, 'U002', CURRENT_DATE - 1 + TIME '09:00:00');
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('checklist_entries', 'icn_slno'), 2); END $$;

INSERT INTO checklist_entry_values VALUES
 (1, 'CN01', 'Yes', NULL),
 (1, 'CN02', 'John Smith', NULL),
 (2, 'IA01', 'Chest pain, resolved', NULL),
 (2, 'IA02', 'Pain since two days', NULL),
 (2, 'IA03', '', 'Uses a walking frame'),
 (2, 'IA04', 'Diabetes,"Asthma, COPD"', NULL),
 (2, 'IA06', '<b>Skin:</b> dry', NULL);

INSERT INTO checklist_log (log_id, icn_slno, user_code, log_datetime) VALUES
 (1, 1, 'U001', CURRENT_DATE - 2 + TIME '10:00:05'),
 (2, 2, 'U001', CURRENT_DATE - 1 + TIME '09:00:00'),
 (3, 2, 'U002', CURRENT_DATE - 1 + TIME '14:30:15');
DO $$ BEGIN PERFORM setval(pg_get_serial_sequence('checklist_log', 'log_id'), 3); END $$;

INSERT INTO checklist_log_values VALUES
 (1, 'CN01', 'Yes', NULL),
 (1, 'CN02', 'John Smith', NULL),
 (2, 'IA01', 'Chest pain', NULL),
 (2, 'IA03', 'Independent', NULL),
 (2, 'IA04', 'Hypertension', NULL),
 (3, 'IA01', 'Chest pain, resolved', NULL),
 (3, 'IA02', 'Pain since two days', NULL),
 (3, 'IA03', '', 'Uses a walking frame'),
 (3, 'IA04', 'Diabetes,"Asthma, COPD"', NULL),
 (3, 'IA06', '<b>Skin:</b> dry', NULL);

-- ---------------------------------------------------------------- the forms' flat tables
-- One row per form, IP or visit number and entry serial; one text column per item code (lower case).

CREATE TABLE dynconsent (
    ckl_code varchar(20) NOT NULL,
    ip_no varchar(20),
    visit_no varchar(20),
    icn_slno integer NOT NULL,
    pt_no varchar(20),
    do_code varchar(20),
    opip varchar(2),
    cn01 text, cn02 text
);

CREATE TABLE dyninitialassessment (
    ckl_code varchar(20) NOT NULL,
    ip_no varchar(20),
    visit_no varchar(20),
    icn_slno integer NOT NULL,
    pt_no varchar(20),
    do_code varchar(20),
    opip varchar(2),
    ia01 text, ia02 text, ia03 text, ia04 text, ia05 text, ia06 text, ia07 text, ia08 text, ia09 text, ia10 text,
    ia11 text, ia12 text, ia13 text, ia14 text, ia15 text, ia16 text, ia17 text, ia18 text, ia19 text, ia20 text
);

INSERT INTO dynconsent (ckl_code, ip_no, visit_no, icn_slno, pt_no, do_code, opip, cn01, cn02)
VALUES ('F000', 'IP0001', NULL, 1, 'P0001', 'D001', 'IP', 'Yes', 'John Smith');
INSERT INTO dyninitialassessment (ckl_code, ip_no, visit_no, icn_slno, pt_no, do_code, opip, ia01, ia02, ia03, ia04, ia06)
VALUES ('F001', 'IP0001', NULL, 2, 'P0001', 'D001', 'IP', 'Chest pain, resolved', 'Pain since two days', '', 'Diabetes,"Asthma, COPD"', '<b>Skin:</b> dry');
