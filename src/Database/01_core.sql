-- Core tables: hospital, settings, users, doctors, patients, admissions (IP) and OP visits, with sample data.
-- scripts/setup-db.sh loads the files of this folder in name order into a new database.

CREATE TABLE hospital (
    ho_code varchar(10) PRIMARY KEY,
    hospitalname varchar(200) NOT NULL,
    hospitaladdress1 varchar(200),
    hospitaladdress2 varchar(200),
    hospitaladdress3 varchar(200),
    hospitaladdress4 varchar(200),
    hospitalemail varchar(200)
);

CREATE TABLE hospital_settings (
    ho_code varchar(10) PRIMARY KEY REFERENCES hospital,
    defaultunitoftemp char(1) NOT NULL DEFAULT 'C'
);

CREATE TABLE users (
    user_code varchar(20) PRIMARY KEY,
    username varchar(50) NOT NULL,
    realname varchar(100),
    ho_code varchar(10) REFERENCES hospital
);

CREATE TABLE doctors (
    do_code varchar(20) PRIMARY KEY,
    docname varchar(100) NOT NULL,
    docqualification varchar(100),
    speciality varchar(100),
    docregno varchar(50)
);

CREATE TABLE patients (
    pt_no varchar(20) PRIMARY KEY,
    ptc_ptname varchar(100) NOT NULL,
    ptc_sex char(1),
    ptd_dob date,
    marritalstatus varchar(20),
    occupation varchar(50),
    religion varchar(50),
    ptc_mobile varchar(20),
    ptc_email varchar(100),
    ptc_loadd1 varchar(100),
    ptc_loadd2 varchar(100),
    ptc_loadd3 varchar(100),
    ptc_nationality varchar(50),
    ptc_civilcardno varchar(30),
    passportno varchar(30),
    passportissueplace varchar(50),
    passportexpiry date,
    regdate date,
    organisation varchar(100)
);

-- An admission: IP number, ward (nursing station) and room, insurance of the stay.
CREATE TABLE admissions (
    ip_no varchar(20) PRIMARY KEY,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    do_code varchar(20) REFERENCES doctors,
    admitdate timestamp NOT NULL,
    nurstation varchar(50),
    room varchar(20),
    ins_slno integer
);

-- An OP visit: visit number, doctor, appointment (bk_slno) and insurance (ins_slno).
CREATE TABLE op_visits (
    visit_no varchar(20) PRIMARY KEY,
    pt_no varchar(20) NOT NULL REFERENCES patients,
    do_code varchar(20) REFERENCES doctors,
    visit_date timestamp NOT NULL,
    bk_slno integer,
    ins_slno integer
);

INSERT INTO hospital VALUES ('H01', 'City General Hospital', '12 Harbour Road', 'Block B', 'Muscat', 'Oman', 'info@citygeneral.example');
INSERT INTO hospital_settings VALUES ('H01', 'C');
INSERT INTO users VALUES ('U001', 'nurse1', 'Mary Thomas', 'H01'), ('U002', 'doctor1', NULL, 'H01');
INSERT INTO doctors VALUES ('D001', 'Ahmed Said', 'MBBS, MD', 'Internal Medicine', 'REG-4521');

INSERT INTO patients VALUES
 ('P0001', 'john smith', 'M', DATE '1975-03-14', 'Married', 'Engineer', 'Christian', '96890001111', 'john.smith@example.com',
  'House 5', 'Al Khuwair Street', 'Muscat', 'British', '12345678', 'GB998877', 'London', DATE '2030-01-31', DATE '2020-06-01', 'Oman Oil Co'),
 ('P0002', 'fatima ali', 'F', DATE '1990-11-02', 'Single', 'Teacher', 'Muslim', '96890002222', 'fatima.ali@example.com',
  'Flat 12', 'Ruwi High Street', 'Muscat', 'Omani', '87654321', 'OM112233', 'Muscat', DATE '2029-05-20', DATE '2021-02-10', 'Ministry of Education');

INSERT INTO admissions VALUES ('IP0001', 'P0001', 'D001', CURRENT_DATE - 2 + TIME '09:30', 'Ward 3A', '305', 1);
INSERT INTO op_visits VALUES
 ('V0001', 'P0002', 'D001', CURRENT_DATE + TIME '10:15', 1, 2),
 ('V0002', 'P0002', 'D001', CURRENT_DATE - 30 + TIME '11:00', NULL, NULL);
