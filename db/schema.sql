-- Schema and seed of the intake/output chart. Loaded once into a new database by ./start.

CREATE TABLE users (
    us_code  varchar(20) PRIMARY KEY,
    usc_name varchar(100) NOT NULL,
    hocode   varchar(20) NOT NULL
);

CREATE TABLE inpatients (
    ipno           varchar(20) PRIMARY KEY,
    ptno           varchar(20) NOT NULL,
    patientname    varchar(100) NOT NULL,
    sex            char(1) NOT NULL,
    yearage        integer,
    monthage       integer,
    dayage         integer,
    admitdate      timestamp NOT NULL,
    nursingstation varchar(50),
    bedno          varchar(20),
    bedcode        varchar(20),
    doctorname     varchar(100)
);

-- The chart's category headings and their keys: one row.
CREATE TABLE io_master (
    firstincateg   varchar(50) NOT NULL, firstinkey   varchar(10) NOT NULL,
    secondincateg  varchar(50) NOT NULL, secondinkey  varchar(10) NOT NULL,
    thirdincateg   varchar(50) NOT NULL, thirdinkey   varchar(10) NOT NULL,
    firstoutcateg  varchar(50) NOT NULL, firstoutkey  varchar(10) NOT NULL,
    secondoutcateg varchar(50) NOT NULL, secondoutkey varchar(10) NOT NULL,
    thirdoutcateg  varchar(50) NOT NULL, thirdoutkey  varchar(10) NOT NULL,
    fourthoutcateg varchar(50) NOT NULL, fourthoutkey varchar(10) NOT NULL
);

CREATE TABLE io_items (
    itemcode varchar(20) PRIMARY KEY,
    itemname varchar(100) NOT NULL,
    categkey varchar(10) NOT NULL
);

CREATE TABLE io_entries (
    slno               serial PRIMARY KEY,
    ipno               varchar(20) NOT NULL REFERENCES inpatients,
    us_code            varchar(20) NOT NULL REFERENCES users,
    hocode             varchar(20),
    indate             timestamp NOT NULL,
    weight             double precision,
    ora_sum            double precision,
    par_sum            double precision,
    intake_sum         double precision,
    isn_bladder        double precision,
    uri_sum            double precision,
    isn_giloseryantube double precision,
    isn_giloseother    double precision,
    drain_sum          double precision,
    output_sum         double precision,
    balance            double precision
);

CREATE TABLE io_entry_items (
    inslno                serial PRIMARY KEY,
    slno                  integer NOT NULL REFERENCES io_entries ON DELETE CASCADE,
    intime                timestamp NOT NULL,
    item_or               varchar(20) REFERENCES io_items,
    value_ora             double precision,
    item_par              varchar(20) REFERENCES io_items,
    value_par             double precision,
    ion_bladder           double precision,
    out_urine             double precision,
    ion_giloseryantube    double precision,
    ioc_giloseotheritcode varchar(20) REFERENCES io_items,
    ion_giloseother       double precision,
    ioc_gilosestool       varchar(50),
    ion_drain             double precision,
    ioc_remarks           varchar(50)
);

INSERT INTO users VALUES
    ('NURSE1', 'Anna Mathew', 'HO1'),
    ('NURSE2', 'Rahul Nair', 'HO1');

INSERT INTO inpatients VALUES
    ('IP1001', 'PT5001', 'Joseph Thomas', 'M', 54, 3, NULL, '2026-12-10 09:15:00', 'NS 2 - Medical', 'M-204', 'B204', 'Dr. Priya Menon'),
    ('IP1002', 'PT5002', 'Lakshmi Devi', 'F', 0, 7, 12, '2026-12-14 18:40:00', 'NS 4 - Paediatrics', 'P-011', 'B011', 'Dr. Arun Kumar');

INSERT INTO io_master VALUES
    ('By Mouth', 'BYM', 'IV Infusion', 'IVI', 'Total Intake', 'TIN',
     'Urine', 'URI', 'GI Loss', 'GIL', 'Drainage', 'DRN', 'GI Loss Other Item', 'GLO');

INSERT INTO io_items VALUES
    ('BYM01', 'Water', 'BYM'), ('BYM02', 'Milk', 'BYM'), ('BYM03', 'Tea', 'BYM'), ('BYM04', 'Soup', 'BYM'),
    ('IVI01', 'Normal Saline 0.9%', 'IVI'), ('IVI02', 'Ringer Lactate', 'IVI'), ('IVI03', 'Dextrose 5%', 'IVI'),
    ('GLO01', 'Vomitus', 'GLO'), ('GLO02', 'Gastric Lavage', 'GLO'), ('GLO03', 'Bile', 'GLO');
