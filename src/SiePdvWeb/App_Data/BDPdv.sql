-- BDPdv: the branches (vwSuc, whose aUrl is the branch's own SQL Server) and the point of sale
-- parameters (PdvPrm, row '0001'). Leer_Prm reads PdvPrm by column position, so the columns stand
-- in that order, each of the type that it reads; the PdvPrm_Res columns are not read. It ships
-- without rows: the branches and the parameter row with its authorization are the installation's.
CREATE TABLE Suc (
    aCve NVARCHAR(10) NOT NULL PRIMARY KEY,
    aDes NVARCHAR(60) NOT NULL,
    aUrl NVARCHAR(200) NOT NULL,
    aPsw NVARCHAR(30) NOT NULL
)
GO
CREATE VIEW vwSuc AS SELECT aCve, aDes, aUrl, aPsw FROM Suc
GO
CREATE TABLE PdvPrm (
    PdvPrm_Cve NVARCHAR(4) NOT NULL PRIMARY KEY,
    PdvPrm_Tc DECIMAL(18,4),
    PdvPrm_VecPdv NVARCHAR(250),
    PdvPrm_SvrSmtp NVARCHAR(100),
    PdvPrm_CveSmtp NVARCHAR(100),
    PdvPrm_SegSmtp NVARCHAR(10),
    PdvPrm_PtoSmtp NVARCHAR(10),
    PdvPrm_DeEmi NVARCHAR(100),
    PdvPrm_PswEmi NVARCHAR(100),
    PdvPrm_AsuEmi NVARCHAR(200),
    PdvPrm_MsgEmi NVARCHAR(1000),
    PdvPrm_Copia NVARCHAR(100),
    PdvPrm_Pac INT,
    PdvPrm_Usuario NVARCHAR(100),
    PdvPrm_PswUsuario NVARCHAR(100),
    PdvPrm_TabPagGrl NVARCHAR(250),
    PdvPrm_ForNot NVARCHAR(3),
    PdvPrm_Btn INT,
    PdvPrm_VecSup NVARCHAR(8),
    PdvPrm_Res19 NVARCHAR(50),
    PdvPrm_CobExc DECIMAL(18,2),
    PdvPrm_Res21 NVARCHAR(50),
    PdvPrm_Res22 NVARCHAR(50),
    PdvPrm_Res23 NVARCHAR(50),
    PdvPrm_VersionSvr NVARCHAR(20),
    PdvPrm_ImpSvr NVARCHAR(100),
    PdvPrm_StaFecVta NVARCHAR(1),
    PdvPrm_Min1 INT,
    PdvPrm_Min2 INT,
    PdvPrm_CmsGrl DECIMAL(18,4),
    PdvPrm_Res30 NVARCHAR(50),
    PdvPrm_Res31 NVARCHAR(50),
    PdvPrm_Res32 NVARCHAR(50),
    PdvPrm_Res33 NVARCHAR(50),
    PdvPrm_Suc NVARCHAR(3),
    PdvPrm_SvrCer NVARCHAR(250),
    PdvPrm_SvrRec NVARCHAR(250),
    PdvPrm_CodSeg NVARCHAR(50),
    PdvPrm_PunReq INT,
    PdvPrm_MetCanjPun NVARCHAR(1),
    PdvPrm_MetAcumPun NVARCHAR(1),
    PdvPrm_LicSie NVARCHAR(100),
    PdvPrm_SvrRfc NVARCHAR(250),
    PdvPrm_NombreEmpresa NVARCHAR(100),
    PdvPrm_SisAut NVARCHAR(1),
    PdvPrm_SisDem NVARCHAR(1),
    PdvPrm_FecOpe DATETIME
)
GO
