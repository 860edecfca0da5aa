-- Blood bank bulk sale: schema and seed data (PostgreSQL). Loading it drops and makes the tables afresh.
DROP TABLE IF EXISTS bulk_sale_bag, bulk_sale, bill, blood_bag, supplier, lab_technician, hospital;

CREATE TABLE hospital (ho_code varchar(10) PRIMARY KEY, ho_name varchar(100) NOT NULL);
CREATE TABLE lab_technician (ltc_code varchar(10) PRIMARY KEY, ltc_desc varchar(100) NOT NULL);
CREATE TABLE supplier (su_code varchar(10) PRIMARY KEY, su_name varchar(100) NOT NULL, su_address varchar(200), su_mobile varchar(20));
CREATE TABLE blood_bag (bag_no varchar(20) PRIMARY KEY, bag_type varchar(20) NOT NULL, exp_date date NOT NULL, volume integer NOT NULL);
CREATE TABLE bill (
    bmc_slno serial PRIMARY KEY, bm_no char(6) NOT NULL, bmd_date date NOT NULL, pt_no varchar(20), ptc_name varchar(100) NOT NULL,
    ptn_yearage integer, ptc_sex char(1), bmc_mobileno varchar(20), bmc_loadd1 varchar(200), UNIQUE (bm_no, bmd_date));
CREATE TABLE bulk_sale (
    bsc_slno serial PRIMARY KEY, ho_code varchar(10) NOT NULL REFERENCES hospital, bsd_sdate date NOT NULL,
    bsc_ltcode varchar(10) NOT NULL REFERENCES lab_technician, bsc_suppliercode varchar(10) REFERENCES supplier,
    bm_no char(6), bmc_slno integer REFERENCES bill, bsc_remarks varchar(500) NOT NULL, user_code varchar(20) NOT NULL,
    recorded_on date NOT NULL DEFAULT current_date);
CREATE TABLE bulk_sale_bag (
    bsc_slno integer NOT NULL REFERENCES bulk_sale, bag_no varchar(20) NOT NULL UNIQUE REFERENCES blood_bag, volume integer NOT NULL);

INSERT INTO hospital VALUES ('H01', 'City Hospital');
INSERT INTO lab_technician VALUES ('LT01', 'Anita Joseph'), ('LT02', 'Rahul Menon');
INSERT INTO supplier VALUES ('SU01', 'Lifeline Blood Centre', '12 Park Road', '9847000001'), ('SU02', 'Red Cross Bank', '4 Station Road', '9847000002');
INSERT INTO blood_bag VALUES
    ('BB1001', 'A+', '2027-03-01', 350), ('BB1002', 'B+', '2027-03-05', 350), ('BB1003', 'O-', '2027-04-10', 450),
    ('BB1004', 'AB+', '2027-04-20', 350), ('BB1005', 'O+', '2027-05-01', 450), ('BB1006', 'A-', '2027-05-15', 350),
    ('BB1007', 'B-', '2027-06-01', 450), ('BB1008', 'O+', '2027-06-15', 350), ('BB1009', 'A+', '2027-07-01', 350);
INSERT INTO bill (bm_no, bmd_date, pt_no, ptc_name, ptn_yearage, ptc_sex, bmc_mobileno, bmc_loadd1) VALUES
    ('000101', '2026-12-01', 'P1001', 'Mary Thomas', 54, 'F', '9846000011', 'Rose Villa, Kochi'),
    ('000102', '2026-12-02', 'P1002', 'John Varghese', 61, 'M', NULL, NULL);
INSERT INTO bulk_sale (ho_code, bsd_sdate, bsc_ltcode, bsc_suppliercode, bm_no, bmc_slno, bsc_remarks, user_code, recorded_on) VALUES
    ('H01', current_date - 20, 'LT01', 'SU01', NULL, NULL, 'Monthly transfer', 'admin', current_date - 20),
    ('H01', current_date - 7, 'LT02', NULL, '000101', 1, 'Surgery', 'admin', current_date - 7);
INSERT INTO bulk_sale_bag VALUES (1, 'BB1001', 350), (1, 'BB1002', 350), (2, 'BB1003', 450);
