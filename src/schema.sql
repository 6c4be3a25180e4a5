-- Tables that DBClass itself names (fingerprint templates and login sessions).
CREATE TABLE IF NOT EXISTS user_acc (
  no INT AUTO_INCREMENT PRIMARY KEY,
  username VARCHAR(50),
  BioDataISO1 BLOB, BioDataISO2 BLOB, BioDataISO3 BLOB, BioDataISO4 BLOB, BioDataISO5 BLOB,
  BioDataANSII1 BLOB, BioDataANSII2 BLOB, BioDataANSII3 BLOB, BioDataANSII4 BLOB, BioDataANSII5 BLOB
);
CREATE TABLE IF NOT EXISTS cust_bio_matric (
  acc_no VARCHAR(30),
  app_code VARCHAR(30),
  BioDataISO1 BLOB, BioDataISO2 BLOB, BioDataISO3 BLOB, BioDataISO4 BLOB, BioDataISO5 BLOB,
  BioDataANSII1 BLOB, BioDataANSII2 BLOB, BioDataANSII3 BLOB, BioDataANSII4 BLOB, BioDataANSII5 BLOB,
  update_dt DATE
);
CREATE TABLE IF NOT EXISTS session (
  username VARCHAR(50),
  datetime DATETIME
);
