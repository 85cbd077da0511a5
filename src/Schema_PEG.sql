-- PEG database: the table that Check_SQL_Server_Connection reads
CREATE TABLE IF NOT EXISTS a00 (nr01 INT);
