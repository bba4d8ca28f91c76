-- BDLoc: the branches whose reports the page shows (vwSuc). It ships without rows: the
-- branches, with their report server's URL (aUrl) and password (aPsw), are the installation's.
CREATE TABLE Suc (
    aCve NVARCHAR(10) NOT NULL PRIMARY KEY,
    aDes NVARCHAR(60) NOT NULL,
    aUrl NVARCHAR(200) NOT NULL,
    aPsw NVARCHAR(30) NOT NULL
)
GO
CREATE VIEW vwSuc AS SELECT aCve, aDes, aUrl, aPsw FROM Suc
GO
