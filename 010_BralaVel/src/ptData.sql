-- The local database of BralaVel (ptData.s3db, SQLite): made once from this file and shipped
-- beside the program. Dates and times are kept as text in the culture's short formats.
CREATE TABLE tblAzienda (
  tblAzienda_ID INTEGER PRIMARY KEY AUTOINCREMENT, tblAzienda_csNome TEXT, tblAzienda_csUser TEXT, tblAzienda_csPwd TEXT,
  tblAzienda_csCell TEXT, tblAzienda_csIdPrimo TEXT, tblAzienda_bCreditoEstero BIT, tblAzienda_bAbilit BIT,
  tblAzienda_csEmail1 TEXT, tblAzienda_csEmail2 TEXT, tblAzienda_csEmPwd TEXT, tblAzienda_csEmUser TEXT,
  tblAzieda_csNameMitt TEXT, tblAzienda_csPorta TEXT, tblAzienda_csSmtp TEXT, tblAzienda_bServerAut BIT,
  tblAzieda_csEmailMitt TEXT, tblAzienda_bUseSSL BIT
);
CREATE TABLE tblInvii (
  tblInvii_ID INTEGER PRIMARY KEY AUTOINCREMENT, tblInvii_csIdSms TEXT, tblInvii_csCodCli TEXT, tblInvii_csCell TEXT,
  tblInvii_nStato INTEGER, tblInvii_nTentativi INTEGER, tblInvii_bPost BIT, tblInvii_csDataInvio TEXT, tblInvii_csOraInvio TEXT,
  tblInvii_csIdAzienda TEXT, tblInvii_csTypeSms TEXT, tblInvii_csDescCli TEXT, tblInvii_csTestoSms TEXT,
  tblInvii_csNomeCampagna TEXT, tblInvii_csDataCreazione TEXT, tblInvii_csOraCreazione TEXT
);
CREATE TABLE tblLog (
  tblLog_ID INTEGER PRIMARY KEY AUTOINCREMENT, tblLog_csMsg TEXT, tblLog_csType TEXT, tblLog_nIdInvii INTEGER
);
CREATE TABLE tblEmail (
  tblEmail_nID INTEGER PRIMARY KEY AUTOINCREMENT, tblEmail_csOggetto TEXT, tblEmail_csBody TEXT, tblEmail_csData TEXT,
  tblEmail_csOra TEXT, tblEmail_csTo TEXT, tblEmail_csCCN TEXT, tblEmail_csAllegato TEXT, tblEmail_csDisplayName TEXT,
  tblEmail_bInviato INTEGER, tblEmail_csCodCliente TEXT, tblEmail_csTipoEmail TEXT, tblEmail_csCodAzienda TEXT,
  tblEmail_csNomeCampagna TEXT
);
