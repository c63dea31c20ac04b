-- The tables that the business layer reads. The start script makes App_Data's database from this file.
CREATE TABLE HOSPITAL (HO_CODE TEXT PRIMARY KEY, HospitalName TEXT NOT NULL, HospitalAddress1 TEXT, HospitalAddress2 TEXT,
    HospitalAddress3 TEXT, HospitalAddress4 TEXT, HospitalPhone TEXT, HospitalEmail TEXT, HospitalDecimal INTEGER NOT NULL);
CREATE TABLE USERS (UserCode TEXT PRIMARY KEY, UserName TEXT NOT NULL, HoCode TEXT NOT NULL REFERENCES HOSPITAL);
CREATE TABLE PATIENT (PT_NO TEXT PRIMARY KEY, PTC_TITLE TEXT, PTC_PTNAME TEXT NOT NULL, PTC_LOADD1 TEXT, PTC_LOADD2 TEXT, PTC_LOADD3 TEXT,
    PTC_LOADD4 TEXT, PTC_SEX TEXT, PTD_DOB DATE, PTC_EMAIL TEXT, PTC_MOBILE TEXT);

INSERT INTO HOSPITAL VALUES ('H1', 'General Hospital', '1 Main Street', 'Central District', NULL, NULL, '555-0100', 'info@hospital.example', 2);
INSERT INTO USERS VALUES ('ADMIN', 'Administrator', 'H1');
