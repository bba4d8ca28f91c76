-- Example branches of SiePdvWeb for a first try, each with its SQL Server at the stand-in.
INSERT INTO Suc (aCve, aDes, aUrl, aPsw) VALUES ('001', 'CENTRO', '127.0.0.1', 'centro');
INSERT INTO Suc (aCve, aDes, aUrl, aPsw) VALUES ('002', 'NORTE', '127.0.0.1', 'norte');
