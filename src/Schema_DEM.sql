-- DEM database: the version row that Check_SQL_Server_Connection reads
CREATE TABLE IF NOT EXISTS a0_ver (nr01 INT PRIMARY KEY, cur_ver VARCHAR(20));
INSERT IGNORE INTO a0_ver (nr01, cur_ver) VALUES (1, '1.0');
