-- The tables of the TV display rooms' radiology equipment mapping, with sample rows.
CREATE TABLE hospital (hospitalcode varchar(10) PRIMARY KEY, hospitalname varchar(100) NOT NULL,
  centralhospital boolean NOT NULL);
CREATE TABLE clinic (mh_code varchar(10) PRIMARY KEY, mhc_desc varchar(100) NOT NULL);
CREATE TABLE user_clinic (user_code varchar(20), mh_code varchar(10) REFERENCES clinic,
  PRIMARY KEY (user_code, mh_code));
CREATE TABLE tv_room (trn_slno serial PRIMARY KEY, mh_code varchar(10) NOT NULL,
  trc_displayname varchar(100) NOT NULL, trc_desc varchar(200), trc_type varchar(10) NOT NULL);
CREATE TABLE rad_equipment (eq_code varchar(20) PRIMARY KEY, mh_code varchar(10) NOT NULL,
  eq_name varchar(100) NOT NULL, eq_type varchar(20));
CREATE TABLE tv_room_mapping (tmn_slno serial PRIMARY KEY, mh_code varchar(10) NOT NULL,
  trn_slno int NOT NULL REFERENCES tv_room, eq_code varchar(20) NOT NULL REFERENCES rad_equipment,
  tmn_type varchar(10) NOT NULL, user_code varchar(20), ed_date timestamp);

INSERT INTO hospital VALUES ('CH', 'Central Hospital', true);
INSERT INTO clinic VALUES ('CL1', 'North Clinic'), ('CL2', 'South Clinic');
INSERT INTO user_clinic VALUES ('U1', 'CL1'), ('U1', 'CL2');
INSERT INTO tv_room (mh_code, trc_displayname, trc_desc, trc_type) VALUES
  ('CL1', 'X-Ray Room 1', 'Ground floor', 'RDR'), ('CL1', 'CT Room', 'First floor', 'RDR'),
  ('CL1', 'Consulting Room 1', 'Ground floor', 'CON'), ('CL2', 'MRI Room', 'Basement', 'RDR');
INSERT INTO rad_equipment VALUES ('XR1', 'CL1', 'X-Ray Unit A', 'XRAY'), ('CT1', 'CL1', 'CT Scanner', 'CT'),
  ('MR1', 'CL2', 'MRI Scanner', 'MRI');
