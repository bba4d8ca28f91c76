' Keeps program-wide state as public module fields that other code reads and writes directly;
' nothing here sets starting values or guards access.
Imports System.Web

Module Module1
    ''' <summary>
    ''' Module members are implicitly Shared, so in the web application one copy of each field is
    ''' seen by every request and session in the process.
    ''' </summary>
    Public mdecCobExc, mdecTc, mdecCmsGrl As Decimal
    Public mdatFecOpe As Date
    Public mintBtn, mintTemp, mCtaAut, mPdf, mintMin1, mintMin2, mPunReq As Integer
    Public strPathUrl, strUrl, strLicSie, strTabPagGrl, strVersionSvr, strBDPdv As String
    Public mstrSvrSql, mstrPswSql, modNombreEmpresa, mSisAut, mSisDem, mstrCnnBDPdv As String
    Public mSvrSmtp, mCveSmt, mSegSmtp, mPtoSmtp, mCveSmtp, mDeEmi, mPswEmi, mAsuEmi As String
    Public mCopia, mPac As String
    Public mUsuario, mPswUsuario, mMsgEmi, mTabPag, mExhRep, mMod, mForNot As String
    Public mStaFecVta, mCveLoc, mNomLoc, mCveMot, mNomMot, mCveCli, mPosAut As String
    Public mRemAut, mMetCanjPun, mMetAcumPun, mPathPdf, mImpSvr, mCodSeg, mSuc, mNomSuc As String
    Public mSvrCer, mSvrRec, mSvrRfc, mVecPdv, mVecSup, strPDFname As String
    Public mDavSuc As DataView
    Public bolError, bolAut As Boolean
    Public mPswCap As String
End Module
