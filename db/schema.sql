DROP TABLE IF EXISTS iptrans, ippackage, admission, patient;

CREATE TABLE patient (
    patientid varchar(20) PRIMARY KEY,
    salutation varchar(10) NOT NULL,
    name varchar(100) NOT NULL,
    address1 varchar(100) NOT NULL DEFAULT '',
    address2 varchar(100) NOT NULL DEFAULT '',
    address3 varchar(100) NOT NULL DEFAULT '',
    address4 varchar(100) NOT NULL DEFAULT '',
    age varchar(10) NOT NULL,
    blockmsg varchar(200) NOT NULL DEFAULT ''
);

CREATE TABLE admission (
    ipno varchar(20) PRIMARY KEY,
    patientid varchar(20) NOT NULL REFERENCES patient,
    admitdate timestamp NOT NULL,
    docadmitted varchar(100) NOT NULL,
    bed varchar(20) NOT NULL,
    roomcategory varchar(50) NOT NULL,
    insslno varchar(20) NOT NULL DEFAULT '',
    copaybased varchar(1) NOT NULL DEFAULT 'N'
);

-- The packages applied to an admission; detcode is the applied package's key.
CREATE TABLE ippackage (
    detcode serial PRIMARY KEY,
    ipno varchar(20) NOT NULL REFERENCES admission,
    pkcode varchar(10) NOT NULL,
    pkname varchar(100) NOT NULL,
    amount numeric(12,2) NOT NULL,
    stdate date NOT NULL,
    duration integer NOT NULL,
    enddate date NOT NULL,
    appamount numeric(12,2) NOT NULL,
    totamount numeric(12,2),
    reason varchar(200)
);

-- The admission's chargeable items; transtype is the section (ROM, SVC, VST, BIL, PHB, SUR),
-- billslno the room serial number for ROM; pkcode the package that covers the item, '' for none.
CREATE TABLE iptrans (
    ipno varchar(20) NOT NULL REFERENCES admission,
    transtype char(3) NOT NULL,
    billslno varchar(20) NOT NULL,
    billcnt varchar(20) NOT NULL DEFAULT '',
    itemcode varchar(20) NOT NULL DEFAULT '',
    doctype varchar(10) NOT NULL DEFAULT '',
    itcslno varchar(20) NOT NULL DEFAULT '',
    itcdocno varchar(20) NOT NULL DEFAULT '',
    occupby varchar(20) NOT NULL DEFAULT '',
    releasedate timestamp,
    releasetype varchar(10) NOT NULL DEFAULT '',
    transdate timestamp NOT NULL,
    descr varchar(200) NOT NULL,
    amount numeric(12,2) NOT NULL,
    pkcode varchar(10) NOT NULL DEFAULT ''
);
