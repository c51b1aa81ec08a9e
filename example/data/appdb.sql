INSERT INTO View_CompanyInfo (CID, CIDPGNAME, remoteip, localip, dbname, dbport, dbid, dbpw)
VALUES ('C01', 'ERP', '127.0.0.1', '127.0.0.1', 'company', '14330', 'erp', 'erp-pw');
