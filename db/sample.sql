INSERT INTO patient (patientid, salutation, name, address1, address2, address3, address4, age, blockmsg) VALUES
('P1001', 'Mr.', 'Ravi Kumar', '12 Lake Road', 'Anna Nagar', 'Chennai', 'Tamil Nadu', '54', ''),
('P1002', 'Mrs.', 'Lata Menon', '4 Hill Street', '', 'Kochi', 'Kerala', '61', 'Patient blocked: last month''s bill unpaid');

INSERT INTO admission VALUES ('IP5001', 'P1001', '2026-12-01 09:30', 'Dr. S. Rao', 'W2-14', 'General Ward', 'INS77', 'N');

INSERT INTO ippackage (ipno, pkcode, pkname, amount, stdate, duration, enddate, appamount) VALUES
('IP5001', 'PK01', 'Knee Replacement', 150000, '2026-12-01', 5, '2026-12-05', 140000),
('IP5001', 'PK02', 'Physiotherapy', 20000, '2026-12-06', 3, '2026-12-08', 18000);

INSERT INTO iptrans (ipno, transtype, billslno, billcnt, itemcode, doctype, itcslno, itcdocno, occupby, releasedate, releasetype, transdate, descr, amount, pkcode) VALUES
('IP5001', 'ROM', '1', '', '', '', '', '', 'PATIENT', '2026-12-04 10:00', 'TRANSFER', '2026-12-01 09:30', 'General Ward W2-14', 6000, 'PK01'),
('IP5001', 'ROM', '2', '', '', '', '', '', 'PATIENT', '2026-12-08 11:00', 'DISCHARGE', '2026-12-04 10:00', 'Semi Private S1-03', 8000, ''),
('IP5001', 'SVC', '11', '', 'SV01', '', '', '', '', NULL, '', '2026-12-02 08:00', 'X-Ray Knee', 800, 'PK01'),
('IP5001', 'SVC', '12', '', 'SV02', '', '', '', '', NULL, '', '2026-12-07 08:00', 'Blood Test', 400, ''),
('IP5001', 'VST', '21', '', '', '', '', '', '', NULL, '', '2026-12-02 18:00', 'Visit Dr. S. Rao', 500, ''),
('IP5001', 'VST', '22', '', '', '', '', '', '', NULL, '', '2026-12-03 18:00', 'Visit Dr. A. Menon (physio)', 600, 'PK02'),
('IP5001', 'BIL', '31', '1', 'BL01', '', '', '', '', NULL, '', '2026-12-02 11:00', 'Knee Implant', 60000, 'PK01'),
('IP5001', 'BIL', '32', '2', 'BL02', '', '', '', '', NULL, '', '2026-12-06 11:00', 'Knee Brace', 2500, ''),
('IP5001', 'PHB', '41', '', 'PH01', 'IS', '1', 'D41', '', NULL, '', '2026-12-03 09:00', 'Paracetamol 500mg', 150, ''),
('IP5001', 'PHB', '42', '', 'PH02', 'IS', '1', 'D42', '', NULL, '', '2026-12-07 09:00', 'Ibuprofen Gel', 250, 'PK02'),
('IP5001', 'SUR', '51', '', '', '', '', '', '', NULL, '', '2026-12-02 10:00', 'Surgeon Fee Dr. S. Rao', 25000, 'PK01'),
('IP5001', 'SUR', '52', '', '', '', '', '', '', NULL, '', '2026-12-07 10:00', 'Assistant Surgeon Fee', 5000, '');
