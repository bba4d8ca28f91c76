-- Example branches of SieArgWeb for a first try, each at the report server stand-in.
INSERT INTO Suc (aCve, aDes, aUrl, aPsw) VALUES ('001', 'CENTRO', 'http://127.0.0.1:9151', 'centro');
INSERT INTO Suc (aCve, aDes, aUrl, aPsw) VALUES ('002', 'NORTE', 'http://127.0.0.1:9151', 'norte');
