-- Clinical tables read by the page's placeholders: OP consultations and their diagnoses, prescriptions,
-- EMR items, vitals, allergies, insurance, appointments; IP rounds consultations and their diagnoses,
-- vitals, anaesthetic-machine vitals, nursing notes, medicine requests, investigations and rounds notes.
-- With sample data for OP visits V0001 (open) / V0002 (closed) of P0002 and admission IP0001 of P0001.

-- Look-ups --------------------------------------------------------------------------------------------

CREATE TABLE icd_codes (
    icd_code varchar(20) PRIMARY KEY,
    icd_desc varchar(300) NOT NULL
);

CREATE TABLE medicines (
    med_code varchar(20) PRIMARY KEY,
    medicinename varchar(150) NOT NULL,
    genericname varchar(150) NOT NULL,
    strength varchar(50),
    uom varchar(30)
);

-- Period units of prescriptions and medicine requests (T: no fixed period).
CREATE TABLE medicine_period_types (
    periodtype char(1) PRIMARY KEY,
    periodtypedesc varchar(50) NOT NULL
);

-- Kinds of non-drug allergies: E, F, P, S, O.
CREATE TABLE allergy_types (
    allergytype char(1) PRIMARY KEY,
    algytype varchar(50) NOT NULL
);

-- OP side -----------------------------------------------------------------------------------------------

-- A doctor's consultation of an OP visit; closed = TRUE once it may no longer be edited.
CREATE TABLE op_consultations (
    opn_key bigint PRIMARY KEY,
    visit_no varchar(20) NOT NULL REFERENCES op_visits,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    do_code varchar(20) NOT NULL REFERENCES doctors,
    visit_date timestamp NOT NULL,
    ins_slno integer,
    other_diagnosis text,
    other_allergy text,
    complaints text,
    history_of_complaints text,
    general_exam text,
    local_exam text,
    closed boolean NOT NULL DEFAULT FALSE
);

-- icd_level: 1 principal, 2 secondary.
CREATE TABLE op_diagnoses (
    dg_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES op_consultations,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    icd_code varchar(20) NOT NULL REFERENCES icd_codes,
    icd_level integer NOT NULL CHECK (icd_level IN (1, 2))
);

CREATE TABLE op_prescriptions (
    pr_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES op_consultations,
    med_code varchar(20) NOT NULL REFERENCES medicines,
    dosage numeric(8,2),
    frequency varchar(50),
    route varchar(30),
    period integer,
    periodtype char(1) REFERENCES medicine_period_types,
    remarks text
);

-- item_type: 1 chief complaint, 2 history of complaints, 5 review of systems, 6 physical examination,
-- 10 titled note. periodtype: 1 days, 2 weeks, 3 hours, 4 months, 5 years.
CREATE TABLE emr_items (
    em_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES op_consultations,
    item_type integer NOT NULL,
    description varchar(300) NOT NULL,
    remarks text,
    period integer,
    periodtype integer CHECK (periodtype BETWEEN 1 AND 5)
);

-- OP vital signs of a patient; an unrecorded measure is NULL.
CREATE TABLE op_vitals (
    vt_slno serial PRIMARY KEY,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    ent_date timestamp NOT NULL,
    temperature numeric(4,1), pulse integer, respiration integer, sbp integer, dbp integer,
    weight numeric(6,2), height numeric(5,1), bmi numeric(5,2), bsa numeric(4,2), hr integer,
    headc numeric(5,1), birthweight numeric(5,2), waistc numeric(5,1), hipc numeric(5,1),
    midarmc numeric(5,1), headneckc numeric(5,1), spo2 integer, crt numeric(4,1), bglevel numeric(6,1),
    painscore integer
);

-- A patient's allergies: kind D (drug: generic name, optionally one medicine item) or X (other: type and text).
CREATE TABLE patient_allergies (
    al_slno serial PRIMARY KEY,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    kind char(1) NOT NULL CHECK (kind IN ('D', 'X')),
    genericname varchar(150),
    med_code varchar(20) REFERENCES medicines,
    allergytype char(1) REFERENCES allergy_types,
    otherallergy varchar(300),
    active boolean NOT NULL DEFAULT TRUE,
    CHECK (kind = 'D' AND genericname IS NOT NULL OR kind = 'X' AND allergytype IS NOT NULL AND otherallergy IS NOT NULL)
);

-- A patient's insurance cards, numbered per patient (ins_slno of op_visits / admissions).
CREATE TABLE patient_insurance (
    pt_no varchar(20) NOT NULL REFERENCES patients,
    ins_slno integer NOT NULL,
    tpaname varchar(150),
    inscompany varchar(150) NOT NULL,
    inc_memberid varchar(50),
    ins_policyno varchar(50),
    op_deductamt numeric(10,2),
    opn_deductper numeric(5,2),
    ind_pto date,
    PRIMARY KEY (pt_no, ins_slno)
);

-- Appointments (bk_slno of op_visits) per hospital.
CREATE TABLE appointments (
    bk_slno integer NOT NULL,
    ho_code varchar(10) NOT NULL REFERENCES hospital,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    do_code varchar(20) NOT NULL REFERENCES doctors,
    appn_date date NOT NULL,
    appn_time time NOT NULL,
    PRIMARY KEY (bk_slno, ho_code)
);

-- IP side -----------------------------------------------------------------------------------------------

-- A doctor's rounds consultation of an admission; visit_slno numbers the rounds visit (NULL when none).
CREATE TABLE ip_consultations (
    opn_key bigint PRIMARY KEY,
    visit_slno integer UNIQUE,
    visit_date timestamp NOT NULL,
    do_code varchar(20) NOT NULL REFERENCES doctors,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    ip_no varchar(20) NOT NULL REFERENCES admissions,
    other_diagnosis text,
    other_advice text,
    other_investigation text
);

-- icd_level: 1 principal, 2 secondary; icd_type: 1 provisional, 2 final.
CREATE TABLE ip_diagnoses (
    dg_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES ip_consultations,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    icd_code varchar(20) NOT NULL REFERENCES icd_codes,
    icd_level integer NOT NULL CHECK (icd_level IN (1, 2)),
    icd_type integer NOT NULL DEFAULT 2 CHECK (icd_type IN (1, 2))
);

-- Vital signs charted during an admission.
CREATE TABLE ip_vitals (
    vtd_slno serial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admissions,
    vtd_date timestamp NOT NULL,
    sbp integer, dbp integer, pulse integer, temperature numeric(4,1), respiration integer,
    spo2 integer, pco2 numeric(5,1), cvp numeric(5,1), etco2 numeric(5,1), hco3 numeric(5,1), ph numeric(4,2)
);

-- Readings of the anaesthetic machine during an admission (temperature in Celsius).
CREATE TABLE ip_anaesthetic_vitals (
    av_slno serial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admissions,
    vitalsreaddate timestamp NOT NULL,
    sbp integer, dbp integer, pulse integer, temperature numeric(4,1), spo2 integer, bis integer
);

CREATE TABLE ip_nursing_notes (
    ntd_slno serial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admissions,
    ntd_date timestamp NOT NULL,
    nursing_note text,
    planof_action text,
    user_code varchar(20) REFERENCES users
);

-- adv_status: 1 stop, 2 continue, 3 stop after course.
CREATE TABLE ip_medicine_requests (
    mr_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES ip_consultations,
    med_code varchar(20) NOT NULL REFERENCES medicines,
    dosage numeric(8,2),
    frequency varchar(50),
    route varchar(30),
    period integer,
    periodtype char(1) REFERENCES medicine_period_types,
    remarks text,
    adv_status integer NOT NULL DEFAULT 2 CHECK (adv_status IN (1, 2, 3))
);

-- procname: the order's group (LABORATORY, RADIOLOGY, PROCEDURE, TREATMENT, ...).
CREATE TABLE ip_investigations (
    inv_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES ip_consultations,
    procname varchar(50) NOT NULL,
    description varchar(300) NOT NULL,
    req_date timestamp NOT NULL,
    remarks text
);

-- The doctor's rounds notes of a consultation; irn_painscore 0 none, 11 not assessable.
CREATE TABLE ip_rounds_notes (
    ird_slno serial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES ip_consultations,
    ird_roundsdate timestamp,
    irc_pain varchar(100), irc_sleep varchar(100), irc_motion varchar(100), irc_urine varchar(100),
    irc_drainage varchar(100), irn_drainagevol numeric(7,1), irc_dressing varchar(100), irc_remarks text,
    irc_diet varchar(100), irn_painscore integer NOT NULL DEFAULT 0 CHECK (irn_painscore BETWEEN 0 AND 11),
    irc_nutrition varchar(100), irc_posted varchar(200), irc_desired varchar(200),
    do_code varchar(20) REFERENCES doctors
);

-- Sample data --------------------------------------------------------------------------------------------

INSERT INTO icd_codes VALUES
 ('J18.9', 'Pneumonia, unspecified organism'),
 ('E11.9', 'Type 2 diabetes mellitus without complications'),
 ('I10', 'Essential (primary) hypertension'),
 ('J02.9', 'Acute pharyngitis, unspecified'),
 ('R50.9', 'Fever, unspecified'),
 ('J45.909', 'Unspecified asthma, uncomplicated');

INSERT INTO medicines VALUES
 ('M001', 'AMOXIL 500MG CAPSULE', 'AMOXICILLIN', '500 mg', 'CAPSULE'),
 ('M002', 'PANADOL 500MG TABLET', 'PARACETAMOL', '500 mg', 'TABLET'),
 ('M003', 'ROCEPHIN 1G INJECTION', 'CEFTRIAXONE', '1 g', 'VIAL'),
 ('M004', 'GLUCOPHAGE 500MG TABLET', 'METFORMIN', '500 mg', 'TABLET'),
 ('M005', 'VOLTAREN 50MG TABLET', 'DICLOFENAC', '50 mg', 'TABLET');

INSERT INTO medicine_period_types VALUES
 ('D', 'Days'), ('W', 'Weeks'), ('H', 'Hours'), ('M', 'Months'), ('Y', 'Years'), ('T', 'Till further orders');

INSERT INTO allergy_types VALUES
 ('E', 'Environmental'), ('F', 'Food'), ('P', 'Pet'), ('S', 'Insect sting'), ('O', 'Other');

-- OP: V0002 (30 days ago) has a closed consultation 500; V0001 (today) the open consultation 501.
INSERT INTO op_consultations VALUES
 (500, 'V0002', 'P0002', 'D001', CURRENT_DATE - 30 + TIME '11:00', NULL, 'Viral fever', '', 'Fever', 'Fever for 2 days',
  'Febrile', '', TRUE),
 (501, 'V0001', 'P0002', 'D001', CURRENT_DATE + TIME '10:15', 2, 'Suspected allergic rhinitis', 'Latex gloves',
  'Sore throat and fever', 'Symptoms since 3 days, worse at night', 'Conscious, oriented', 'Throat congested', FALSE);

INSERT INTO op_diagnoses (opn_key, pt_no, icd_code, icd_level) VALUES
 (500, 'P0002', 'R50.9', 1),
 (501, 'P0002', 'J45.909', 2),
 (501, 'P0002', 'J02.9', 1),
 (501, 'P0002', 'R50.9', 2);

INSERT INTO op_prescriptions (opn_key, med_code, dosage, frequency, route, period, periodtype, remarks) VALUES
 (500, 'M002', 1, '1-1-1', 'Oral', 3, 'D', NULL),
 (501, 'M001', 1, '1-0-1', 'Oral', 5, 'D', 'after food'),
 (501, 'M002', 2, '1-1-1', 'Oral', 3, 'D', NULL);

INSERT INTO emr_items (opn_key, item_type, description, remarks, period, periodtype) VALUES
 (501, 1, 'Sore throat', 'Painful swallowing', 3, 1),
 (501, 1, 'Fever', 'High grade, evening rise', 2, 1),
 (501, 2, 'Onset', 'Sudden, after a cold drink', NULL, NULL),
 (501, 5, 'Respiratory', 'Mild dry cough, no breathlessness', NULL, NULL),
 (501, 6, 'Throat', 'Tonsils enlarged, congested', NULL, NULL),
 (501, 10, 'Advice', 'Warm saline gargles, plenty of fluids', NULL, NULL),
 (500, 1, 'Fever', 'Intermittent', 2, 1);

-- Two readings today (the later one at 10:40 is shown) and one on the closed visit's day.
INSERT INTO op_vitals (pt_no, ent_date, temperature, pulse, respiration, sbp, dbp, weight, height, bmi, bsa, hr, spo2, bglevel, painscore) VALUES
 ('P0002', CURRENT_DATE + TIME '10:20', 38.4, 96, 20, 118, 76, 62, 165, 22.77, 1.69, 96, 97, 110, 3),
 ('P0002', CURRENT_DATE + TIME '10:40', 38.1, 92, 18, 120, 78, 62, 165, 22.77, 1.69, 92, 98, NULL, 2),
 ('P0002', CURRENT_DATE - 30 + TIME '11:05', 38.9, 100, 22, 110, 70, 61, 165, 22.41, 1.68, 100, 96, NULL, 4);

INSERT INTO patient_allergies (pt_no, kind, genericname, med_code, allergytype, otherallergy, active) VALUES
 ('P0002', 'D', 'PENICILLIN', NULL, NULL, NULL, TRUE),
 ('P0002', 'D', 'DICLOFENAC', 'M005', NULL, NULL, TRUE),
 ('P0002', 'X', NULL, NULL, 'F', 'PEANUTS', TRUE),
 ('P0002', 'X', NULL, NULL, 'E', 'DUST MITES', TRUE),
 ('P0002', 'X', NULL, NULL, 'O', 'OLD ENTRY', FALSE),
 ('P0001', 'D', 'CEFTRIAXONE', 'M003', NULL, NULL, TRUE),
 ('P0001', 'X', NULL, NULL, 'E', 'POLLEN', TRUE),
 ('P0001', 'X', NULL, NULL, 'F', 'SHELLFISH', TRUE),
 ('P0001', 'X', NULL, NULL, 'S', 'BEE STING', TRUE);

INSERT INTO patient_insurance VALUES
 ('P0001', 1, 'Care Plus TPA', 'Gulf Insurance Co', 'MEM-1001', 'POL-77881', NULL, 10, DATE '2027-12-31'),
 ('P0002', 1, NULL, 'Old Mutual Insurance', 'MEM-2001', 'POL-11111', 5, NULL, DATE '2022-01-31'),
 ('P0002', 2, NULL, 'National Health Insurance', 'MEM-2002', 'POL-22222', 20, NULL, DATE '2028-06-30');

INSERT INTO appointments VALUES
 (1, 'H01', 'P0002', 'D001', CURRENT_DATE, TIME '10:00');

-- IP: admission IP0001 (2 days ago). Rounds consultations of D001: 1001 (visit slno 1, admission day 11:00)
-- and 1002 (visit slno 2, yesterday 09:00, the latest).
INSERT INTO ip_consultations VALUES
 (1001, 1, CURRENT_DATE - 2 + TIME '11:00', 'D001', 'P0001', 'IP0001', 'Rule out pulmonary TB', 'Bed rest',
  'Sputum for AFB'),
 (1002, 2, CURRENT_DATE - 1 + TIME '09:00', 'D001', 'P0001', 'IP0001', 'Improving pneumonia', 'Encourage ambulation',
  'Repeat chest X-ray before discharge');

INSERT INTO ip_diagnoses (opn_key, pt_no, icd_code, icd_level, icd_type) VALUES
 (1001, 'P0001', 'J18.9', 1, 1),
 (1001, 'P0001', 'E11.9', 2, 2),
 (1002, 'P0001', 'I10', 2, 2),
 (1002, 'P0001', 'J18.9', 1, 2),
 (1002, 'P0001', 'E11.9', 2, 2);

INSERT INTO ip_vitals (ip_no, vtd_date, sbp, dbp, pulse, temperature, respiration, spo2, pco2, cvp, etco2, hco3, ph) VALUES
 ('IP0001', CURRENT_DATE - 2 + TIME '10:00', 140, 90, 104, 38.9, 24, 92, 44, 8, 38, 22, 7.36),
 ('IP0001', CURRENT_DATE - 2 + TIME '18:00', 136, 88, 98, 38.2, 22, 94, NULL, NULL, NULL, NULL, NULL),
 ('IP0001', CURRENT_DATE - 1 + TIME '08:00', 128, 82, 88, 37.4, 18, 97, 41, 7, 36, 24, 7.40),
 ('IP0001', CURRENT_DATE - 1 + TIME '20:00', 124, 80, 84, 37.1, 18, 98, NULL, NULL, NULL, NULL, NULL);

-- Anaesthetic machine: two readings today (inside the page's default range: today 00:00:01 to now) and two
-- on the admission day.
INSERT INTO ip_anaesthetic_vitals (ip_no, vitalsreaddate, sbp, dbp, pulse, temperature, spo2, bis) VALUES
 ('IP0001', CURRENT_DATE - 2 + TIME '14:00', 112, 70, 76, 36.4, 99, 45),
 ('IP0001', CURRENT_DATE - 2 + TIME '14:15', 108, 68, 72, 36.2, 99, 42),
 ('IP0001', GREATEST(CURRENT_DATE + TIME '00:00:02', LOCALTIMESTAMP(0) - INTERVAL '30 minutes'), 118, 74, 80, 36.6, 98, 55),
 ('IP0001', GREATEST(CURRENT_DATE + TIME '00:00:03', LOCALTIMESTAMP(0) - INTERVAL '20 minutes'), 120, 76, 78, 36.7, 98, 60);

INSERT INTO ip_nursing_notes (ip_no, ntd_date, nursing_note, planof_action, user_code) VALUES
 ('IP0001', CURRENT_DATE - 2 + TIME '12:00', 'Admitted to ward, febrile, on oxygen 2 L/min', 'Monitor temperature 4-hourly', 'U001'),
 ('IP0001', CURRENT_DATE - 2 + TIME '22:00', 'Slept poorly, <coughing> at night', 'Steam inhalation', 'U001'),
 ('IP0001', CURRENT_DATE - 1 + TIME '07:30', 'Afebrile since morning, oxygen weaned off', 'Encourage oral fluids', 'U001'),
 ('IP0001', CURRENT_DATE - 1 + TIME '15:00', 'Walked in corridor with assistance', NULL, 'U002');

INSERT INTO ip_medicine_requests (opn_key, med_code, dosage, frequency, route, period, periodtype, remarks, adv_status) VALUES
 (1001, 'M003', 1, '1-0-1', 'IV', 5, 'D', 'Skin test first', 2),
 (1001, 'M002', 1, 'SOS', 'Oral', 0, 'T', NULL, 2),
 (1002, 'M003', 1, '1-0-1', 'IV', 5, 'D', NULL, 3),
 (1002, 'M004', 1, '1-0-1', 'Oral', 0, 'T', 'With meals', 2),
 (1002, 'M002', 1, 'SOS', 'Oral', 0, 'T', NULL, 1);

INSERT INTO ip_investigations (opn_key, procname, description, req_date, remarks) VALUES
 (1001, 'LABORATORY', 'COMPLETE BLOOD COUNT', CURRENT_DATE - 2 + TIME '11:10', 'Urgent'),
 (1001, 'RADIOLOGY', 'CHEST X-RAY PA VIEW', CURRENT_DATE - 2 + TIME '11:12', NULL),
 (1002, 'LABORATORY', 'C-REACTIVE PROTEIN', CURRENT_DATE - 1 + TIME '09:10', NULL),
 (1002, 'LABORATORY', 'BLOOD CULTURE', CURRENT_DATE - 1 + TIME '09:05', 'Before next antibiotic dose'),
 (1002, 'PROCEDURE', 'NEBULISATION', CURRENT_DATE - 1 + TIME '09:20', NULL);

INSERT INTO ip_rounds_notes (opn_key, ird_roundsdate, irc_pain, irc_sleep, irc_motion, irc_urine, irc_drainage, irn_drainagevol,
                             irc_dressing, irc_remarks, irc_diet, irn_painscore, irc_nutrition, irc_posted, irc_desired, do_code) VALUES
 (1001, CURRENT_DATE - 2 + TIME '11:00', 'Chest pain on coughing', 'Disturbed', 'Not passed', 'Normal', NULL, NULL,
  NULL, 'Start IV antibiotics', 'Soft diet', 4, 'Oral', NULL, 'Afebrile in 48 hours', 'D001'),
 (1002, CURRENT_DATE - 1 + TIME '09:00', 'No pain', 'Good', 'Passed', 'Normal', 'None', 0,
  'Dry', 'Continue antibiotics, plan discharge', 'Diabetic diet', 0, NULL, NULL, NULL, 'D001'),
 (1002, NULL, 'Mild', 'Fair', NULL, NULL, 'Chest drain', 50,
  NULL, 'Evening review', NULL, 2, 'Oral', 'Chest physiotherapy', 'Discharge in 2 days', 'D001');
