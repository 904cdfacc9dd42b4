-- The tables that the vital-signs page reads (PostgreSQL); applied by start.sh.
CREATE TABLE IF NOT EXISTS Patients (
    PT_NO varchar PRIMARY KEY, PTC_TITLE varchar, PTC_PTNAME varchar, PTC_LOADD1 varchar, PTC_LOADD2 varchar,
    PTC_LOADD3 varchar, PTC_LOADD4 varchar, PTC_SEX varchar, PTD_DOB date, PTC_LOPHONE varchar, PTC_EMAIL varchar,
    PTC_MOBILE varchar, Occupation varchar, MarritalStatus varchar, Religion varchar, PTC_Nationality varchar,
    NextOfKin varchar, KinRelation varchar, SourceOfInformation varchar, PTD_DATE date);
ALTER TABLE Patients ADD COLUMN IF NOT EXISTS PTC_OFPHONE varchar;

CREATE TABLE IF NOT EXISTS Doctors (
    DoCode varchar PRIMARY KEY, DocName varchar, DocQualification varchar, Speciality varchar, DepartmentName varchar);

CREATE TABLE IF NOT EXISTS HospitalSettings (HospitalName varchar, HospitalAddress varchar, DefaultUnitOfTemp varchar);
INSERT INTO HospitalSettings SELECT 'General Hospital', 'Main Road', 'C' WHERE NOT EXISTS (SELECT 1 FROM HospitalSettings);

CREATE TABLE IF NOT EXISTS AnaesMachineVitalSigns (
    Id serial PRIMARY KEY, IpNo varchar NOT NULL, VitalsReadDate timestamp NOT NULL, SBP int, DBP int, Pulse int, SPO2 int,
    Temperature numeric(4, 1), Bis int, EncounterId int);
CREATE INDEX IF NOT EXISTS AnaesMachineVitalSigns_IpNo ON AnaesMachineVitalSigns (IpNo, VitalsReadDate);

CREATE TABLE IF NOT EXISTS WardRegistrations (
    Id serial PRIMARY KEY, IpNo varchar NOT NULL UNIQUE, PT_NO varchar, Ward varchar, Bed varchar, DoCode varchar, RegDate timestamp);

CREATE TABLE IF NOT EXISTS AnaesthesiaRecords (
    Id serial PRIMARY KEY, RegistrationId int NOT NULL REFERENCES WardRegistrations, EncounterId int NOT NULL, OpNo varchar, Shift varchar);
