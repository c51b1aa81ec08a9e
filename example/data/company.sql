INSERT INTO a_1st_info (SITEID, SEL, RUNPG, RUNFOLDER, PGVER, HTTP_PORT, HTTP_FOLDER)
VALUES ('C01', 'ERP', 'APP.EXE', '/opt/zalvevel-example', '2', '8000', 'erp');

INSERT INTO A_1st_UpdateList (site, SEL, ExtFrom, extto, UPFILENAME, upfolder, downfolder) VALUES
('C01', 'ERP', '2', '2', 'app.exe', '', ''),
('C01', 'ERP', '2', '2', 'readme.txt', 'docs', ''),
('C01', 'ERP', '2', '2', 'settings.xml', '', 'config');
