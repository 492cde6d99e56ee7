/*
 * Stores and reads company records in a single table by building SQL text from the field-name
 * constants below and running it through a new CPTDatabase on each call. Every method follows the
 * same order: validate input, InitDb, OpenDbConnection, run the statement, CloseDbConnection, then
 * return an eStato code. Exceptions do not reach the caller: they are logged, shown in a message
 * box and turned into a method-specific error code. Text values are written inside double quotes
 * after EscapeSql, booleans as 1 or 0. The read methods copy each column into a CPTAzienda through
 * the CPTSuppDb helpers, so the SMS code can use the stored credentials and flags.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows;
using System.Diagnostics;

using BralaVel.Utility;
using BralaVel.DbWrapper;
using BralaVel.Support;
using BralaVel.Class;
using BralaVel.Status;


namespace BralaVel.DbMngr
{
    /// <summary>
    /// geston azienda
    /// </summary>
    public static class CPTAziendaMngr
    {
        #region NOMI TABELLA, CAMPI
        /// <summary>
        /// Table and column names are plain public static strings used both to build the SQL text
        /// and to index the DataRow columns returned by SELECT *, so each value must match the real
        /// column name exactly or the row indexer throws and the read methods return their EX_
        /// code.
        /// </summary>
        public static string TABLE_NAME = "tblAzienda";
        public static string FLD_ID = "tblAzienda_ID";
        public static string FLD_CELL = "tblAzienda_csCell" ;
        public static string FLD_NOME = "tblAzienda_csNome" ;
        public static string FLD_USER = "tblAzienda_csUser" ;
        public static string FLD_PWD = "tblAzienda_csPwd" ;
        public static string FLD_ID_PRIMO = "tblAzienda_csIdPrimo" ;
        /// <summary>
        /// Stored as 1 or 0 and read back into BcreditoEstero, which GetCreditiAzienda uses to
        /// choose between counting FOREIGN credits (true) and GOLD_PLUS credits (false).
        /// </summary>
        public static string FLD_CRED_ESTERO = "tblAzienda_bCreditoEstero" ;
        /// <summary>
        /// Read back into BAbilitSendSems; when it is false GetCreditiAzienda returns false with
        /// zero credits without logging in to the SMS service.
        /// </summary>
        public static string FLD_ABILIT_SEND = "tblAzienda_bAbilit";

        //Gestione email
        public static string FLD_EMAIL1 = "tblAzienda_csEmail1";
        public static string FLD_EMAIL2 = "tblAzienda_csEmail2";
        public static string FLD_EMPWD = "tblAzienda_csEmPwd";
        public static string FLD_EMUSER = "tblAzienda_csEmUser";
        public static string FLD_SMTP ="tblAzienda_csSmtp";
        public static string FLD_PORTA = "tblAzienda_csPorta";
        public static string FLD_EMMITT = "tblAzieda_csEmailMitt";
        public static string FLD_NAMEMITT = "tblAzieda_csNameMitt"; 
        /// <summary>
        /// Like the other b-prefixed fields, this column holds the boolean as an integer 1 or 0 and
        /// is read back through CPTSuppDb.ValidateBool.
        /// </summary>
        public static string FLD_SERVERAUT = "tblAzienda_bServerAut";        
        public static string FLD_USESSL = "tblAzienda_bUseSSL";

        #endregion NOMI TABELLA, CAMPI

        #region METODI STATICI
        /// <summary>
        /// Aggiunge un'azienda in tabella
        /// </summary>
        /// <param name="csNome">nome azienda</param>
        /// <param name="csCell">cell azienda da cui riceverà sempre sms informativi</param>
        /// <param name="csUser">user per i crediti</param>
        /// <param name="csPwd">password per i crediti</param>
        /// <param name="csIdPrimo">id visualizzato nella applicazione prodotta dalla stessa azienda</param>
        /// <param name="bCredEstero">credito estero o no da utilizzare per SMS</param>
        /// <param name="bAbilitSendSems">abilitato invio sms in automatico per la stessa azienda</param>
        /// <param name="csEmail1">email1 per la stessa azienda</param>
        /// <param name="csEmail2">email2 per la stessa azienda</param>
        /// <line>======================nuovi campi per email..................</line>
        /// <param name="csEmailPwd">password in caso di server autenticato</param>
        /// <param name="csEmailUser">login in caso di server autenticato</param>
        /// <param name="csSmtp">indirizzo del server</param>
        /// <param name="csPorta">porta</param>
        /// <param name="csNameMitt">il nome del mittente del mail</param>
        /// <param name="csIndEmail">indirizzo del mittente</param>
        /// <param name="bServerAut">il server ha bisogno di autenticazione? true->si false->no</param>
        /// <param name="bUseSSL">spedisce usando sll? true->si false->no</param>
        /// <returns></returns>
        public static eStato InsertAzienda( string csNome, string csCell, string csUser, string csPwd,
                                            string csIdPrimo, bool bCredEstero, bool bAbilitSendSems,
                                            string csEmail1, string csEmail2,
                                            string csEmailPwd, string csEmailUser, string csSmtp, string csPorta, 
                                            string csNameMitt, string csIndEmail, bool bServerAut, bool bUseSSL)
        {
            // Everything from input checking to closing the connection is inside one try, so any
            // failure in the database layer ends in EX_INSERT_AZ instead of an exception.
            try
            {
                //check input
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdPrimo));
                // csIdPrimo is the only required value; Debug.Assert acts only in debug builds, so
                // this check is what stops an empty id in release builds. Other strings may be
                // null: EscapeSql returns null and string concatenation turns it into empty text,
                // giving "" in the statement.
                if (string.IsNullOrEmpty(csIdPrimo)) return eStato.INVALID_PARAMETER;

                // A new database object is created per call, and InitDb has to succeed before
                // OpenDbConnection is attempted.
                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                // A failed InitDb returns before any connection exists, so there is nothing to
                // close.
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                // A failed open is reported as INVALID_CONNECTION, separate from INVALID_DB, so
                // callers can tell the two setup failures apart.
                if (!bRet) return eStato.INVALID_CONNECTION;

                //aggiungo l'azienda
                string csInsert =
                "INSERT INTO " + TABLE_NAME + " (" +
                FLD_NOME + "," + FLD_USER + "," + FLD_PWD + "," + FLD_CELL + "," + FLD_ID_PRIMO + ","
                + FLD_CRED_ESTERO + "," + FLD_ABILIT_SEND
                + "," + FLD_EMAIL1 + "," + FLD_EMAIL2 + ","                
                + FLD_EMPWD + "," + FLD_EMUSER 
                + "," + FLD_NAMEMITT + "," + FLD_PORTA + "," + FLD_SMTP              
                + "," + FLD_SERVERAUT + "," + FLD_EMMITT + "," + FLD_USESSL
                  
                + ")"
                + "  VALUES ( \"" + EscapeSql(csNome) + "\",\"" + EscapeSql(csUser) + "\",\"" + EscapeSql(csPwd) + "\",\"" + EscapeSql(csCell) + "\",\"" + EscapeSql(csIdPrimo) + "\"," + Convert.ToString(Convert.ToInt32(bCredEstero)) + "," + Convert.ToString(Convert.ToInt32(bAbilitSendSems))
                + ",\"" + EscapeSql(csEmail1) + "\",\"" + EscapeSql(csEmail2) + "\"," 
                 + "\"" + EscapeSql(csEmailPwd) + "\",\"" + EscapeSql(csEmailUser)
                + "\",\"" + EscapeSql(csNameMitt) + "\",\"" + EscapeSql(csPorta) + "\",\"" + EscapeSql(csSmtp)
                + "\"," + Convert.ToString(Convert.ToInt32(bServerAut)) + ",\"" + EscapeSql(csIndEmail) 
                + "\"," + Convert.ToString(Convert.ToInt32(bUseSSL)) 

                + ")";
                // The column list and the VALUES list are matched purely by position, and the
                // order differs from the parameter order: FLD_NAMEMITT, FLD_PORTA, FLD_SMTP take
                // csNameMitt, csPorta, csSmtp, and FLD_SERVERAUT, FLD_EMMITT, FLD_USESSL take
                // bServerAut, csIndEmail, bUseSSL. A new column must be added at the same position
                // in both lists. Booleans go through Convert.ToInt32, so true is written as 1 and
                // false as 0.
                cDb.ExecuteNonQuery(csInsert);

                //close connection
                cDb.CloseDbConnection();

                // The result of ExecuteNonQuery is not checked, so SUCCESS means only that no
                // exception was thrown.
                return (eStato.SUCCESS);
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                // The database's exception text is appended to the user message, so the user sees
                // the underlying error.
                MessageBox.Show("Errore in fase inserimento in archivio: " + ex.Message);

                return (eStato.EX_INSERT_AZ);
            }
        }

        /// <summary>
        /// aggiorna le informazioni di un'azienda in tabella
        /// </summary>
        /// <param name="nId">id</param>
        /// <param name="csNome">nome azienda</param>
        /// <param name="csCell">cell azienda da cui riceverà sempre sms informativi</param>
        /// <param name="csUser">user per i crediti</param>
        /// <param name="csPwd">password per i crediti</param>
        /// <param name="csIdPrimo">id visualizzato nella applicazione prodotta dalla stessa azienda</param>
        /// <param name="bCredEstero">credito estero o no da utilizzare per SMS</param>
        /// <param name="bAbilitSendSems">abilitato invio sms in automatico per la stessa azienda</param>
        /// <param name="csEmail1">email1 per la stessa azienda</param>
        /// <param name="csEmail2">email2 per la stessa azienda</param>
        /// <line>======================nuovi campi per email..................</line>
        /// <param name="csEmailPwd">password in caso di server autenticato</param>
        /// <param name="csEmailUser">login in caso di server autenticato</param>
        /// <param name="csSmtp">indirizzo del server</param>
        /// <param name="csPorta">porta</param>
        /// <param name="csNameMitt">il nome del mittente del mail</param>
        /// <param name="csIndEmail">indirizzo del mittente</param>
        /// <param name="bServerAut">il server ha bisogno di autenticazione? true->si false->no</param>
        /// <param name="bUseSSL">spedisce usando sll? true->si false->no</param>
        /// <returns></returns>
        public static eStato UpdateAziendaById(int nId, string csNome, string csCell, string csUser, string csPwd,
                                            string csIdPrimo, bool bCredEstero, bool bAbilitSendSems, 
                                            string csEmail1, string csEmail2, 
                                            string csEmailPwd, string csEmailUser, string csSmtp, string csPorta, 
                                            string csNameMitt, string csIndEmail, bool bServerAut, bool bUseSSL)
        {
            // Same init/open/execute/close sequence as InsertAzienda, with the error code
            // EX_UPDATE_AZ.
            try
            {
                //check input
               System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdPrimo));
                // Both the company id and the primary key are checked before any database work;
                // release builds rely on these ifs, not on the asserts.
                if (string.IsNullOrEmpty(csIdPrimo)) return eStato.INVALID_PARAMETER;
                System.Diagnostics.Debug.Assert(nId > 0);
                // Example: nId = 0 or -3 returns INVALID_PARAMETER at once, because only positive
                // keys are accepted.
                if (nId <= 0) return eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                if (!bRet) return eStato.INVALID_CONNECTION;

                //update azienda           
                string csUpdate = "UPDATE " + TABLE_NAME + " SET " +
                                    FLD_NOME + " = \""              + EscapeSql(csNome)       + "\"" + "," +
                                    FLD_USER + " = \""             +    EscapeSql(csUser)       + "\"" + "," +                                 
                                    FLD_EMAIL1 + " = \""           + EscapeSql(csEmail1)      + "\"" + "," +
                                    FLD_EMAIL2 + " = \""           + EscapeSql(csEmail2)      + "\""+ "," +
                                    FLD_PWD + " = \""           +  EscapeSql(csPwd)       + "\"" + "," +
                                    FLD_CELL + " = \""             +    EscapeSql(csCell)       + "\""  + "," +
                                    FLD_ID_PRIMO + " = \""         + EscapeSql(csIdPrimo)  + "\"" + "," +
                                    FLD_CRED_ESTERO + " = "         + (bCredEstero ? "1" : "0") + "," +
                                    FLD_ABILIT_SEND + " = "     + (bAbilitSendSems ? "1" : "0") + "," +
                                    FLD_USESSL + " = "           + (bUseSSL ? "1" : "0") + "," +
                                    FLD_EMPWD + " = \""           + EscapeSql(csEmailPwd)  + "\"" + ", "+
                                    FLD_EMUSER + " =\""          + EscapeSql(csEmailUser)  + "\"" + "," +
                                    FLD_NAMEMITT + " = \""          + EscapeSql(csNameMitt)  + "\"" + "," +
                                    FLD_PORTA + " = \"" + EscapeSql(csPorta) + "\"" + "," +
                                   FLD_SMTP + "=\"" + EscapeSql(csSmtp) + "\"" + "," +

                                    FLD_SERVERAUT + " = " + (bServerAut ? "1" : "0") + "," +

                                 FLD_EMMITT + " = \""           + EscapeSql(csIndEmail)  + "\""
                                 + " WHERE (" + FLD_ID + " = " + Convert.ToInt32(nId) + ")";               
                       
                       // Every column, including FLD_ID_PRIMO and the passwords, is overwritten by
                       // the single row matching FLD_ID. Callers must therefore pass the full
                       // current record, not only the changed fields, or the omitted ones are
                       // written as empty text. An id that matches no row updates nothing and
                       // still ends in SUCCESS.
                       cDb.ExecuteNonQuery(csUpdate);
  
                    //close connection
                        cDb.CloseDbConnection();
                
                    // As with insert, the affected row count is not read, so SUCCESS does not
                    // prove that a row changed.
                    return (eStato.SUCCESS);
                
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);

                // Any exception, including one from building the statement, lands here after being
                // logged and shown to the user.
                return (eStato.EX_UPDATE_AZ);
            }
        }
        
        /// <summary>
        /// acquisisce le informazioni dell'azienda dato l'id nella tabella
        /// </summary>
        /// <param name="nId">id dell'azienda (PK)</param>
        /// <param name="cAzienda">iIn/Out mappatura dell'azienda</param>
        /// <returns>la funzione ritorna l'errore di acquisizione</returns>
        public static eStato GetAziendaById(int nId, ref CPTAzienda cAzienda)
        {
            // Reads one company by primary key into cAzienda; cAzienda is replaced only when
            // exactly one row is found.
            try
            {
                //check input
                System.Diagnostics.Debug.Assert(nId > 0);
                // Non-positive ids are refused before connecting, leaving cAzienda as the caller
                // passed it.
                if (nId <= 0) return eStato.INVALID_PARAMETER;

                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                // From here on, every normal exit calls CloseDbConnection before returning.
                if (!bRet) return eStato.INVALID_CONNECTION;

                //get azienda
                string csSelect = "SELECT * FROM " + TABLE_NAME +
                    "  WHERE (" + FLD_ID + " = " + Convert.ToString(nId) + ") ORDER BY " + FLD_ID + " ASC";

                // ExecuteQuery returns the whole result as a DataTable, so the connection can be
                // closed right after the row is read.
                DataTable cResult = cDb.ExecuteQuery(csSelect);

                // Exactly one row is required: zero rows, or more than one, both give
                // NO_ITEM_FOUND, and the connection is closed first.
                if (cResult.Rows.Count != 1)
                {
                    cDb.CloseDbConnection();
                    return eStato.NO_ITEM_FOUND;
                }

                DataRow cRow = cResult.Rows[0];

                // A new object is assigned through the ref parameter, so the caller's old instance
                // is never modified, only replaced.
                cAzienda = new CPTAzienda();

                // Each column is converted through a CPTSuppDb helper of the matching type, and
                // this block is repeated in GetAziendaByIdPrimo and GetListAziende, so a new
                // column must be mapped in all three.
                cAzienda.CsNome = CPTSuppDb.ValidateString(cRow[FLD_NOME]);
                cAzienda.NID = CPTSuppDb.ValidateInt(cRow[FLD_ID]);
                cAzienda.CsIdPrimo = CPTSuppDb.ValidateString(cRow[FLD_ID_PRIMO]);
                cAzienda.CsUser = CPTSuppDb.ValidateString(cRow[FLD_USER]);
                cAzienda.CsPwd = CPTSuppDb.ValidateString(cRow[FLD_PWD]);
                cAzienda.CsCell = CPTSuppDb.ValidateString(cRow[FLD_CELL]);
                
                // The flags come back from the 1/0 columns written by insert and update.
                cAzienda.BcreditoEstero = CPTSuppDb.ValidateBool(cRow[FLD_CRED_ESTERO]);
                cAzienda.BAbilitSendSems = CPTSuppDb.ValidateBool(cRow[FLD_ABILIT_SEND]);
                cAzienda.CsEmail1 = CPTSuppDb.ValidateString(cRow[FLD_EMAIL1]);
                cAzienda.CsEmail2 = CPTSuppDb.ValidateString(cRow[FLD_EMAIL2]);
                cAzienda.CsEmailPwd =CPTSuppDb.ValidateString(cRow[FLD_EMPWD]);
                cAzienda.CsEmailUser = CPTSuppDb.ValidateString(cRow[FLD_EMUSER]);


                cAzienda.CsSmtp = CPTSuppDb.ValidateString(cRow[FLD_SMTP]);
                cAzienda.CsPorta = CPTSuppDb.ValidateString(cRow[FLD_PORTA]);
                cAzienda.CsIndEmail = CPTSuppDb.ValidateString(cRow[FLD_EMMITT]);     
                cAzienda.CsNameMitt = CPTSuppDb.ValidateString(cRow[FLD_NAMEMITT]);
                cAzienda.BServerAut = CPTSuppDb.ValidateBool(cRow[FLD_SERVERAUT]);
                cAzienda.BUseSSL = CPTSuppDb.ValidateBool(cRow[FLD_USESSL]);


                // The connection is closed only after all columns are copied from the DataTable.
                cDb.CloseDbConnection();


                return eStato.SUCCESS;
            }            
            catch (Exception ex)
            {             
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                // The exception is logged and shown in an error box titled BralaVel before the
                // code is returned.
                return eStato.EX_GET_AZ_BY_ID;
            }
        }

        /// <summary>
        /// controlla se la tabella contiene un'azienda con l'id inserito (utile per gli inserimenti)
        /// </summary>
        /// <param name="csId">id dell'azienda nella applicazione</param>
        /// <returns>SUCCESS se esiste, NO_ITEM_FOUND se non esiste, altrimenti codice di errore dell'operazione</returns>
        public static eStato ExistAziendaByIdPrimo(string csId)
        {
            // Checks for a company with the given application id without loading it, and returns
            // SUCCESS, NO_ITEM_FOUND or an error code.
            try
            {
                //check input
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csId));
                // An empty id is treated as a bad parameter, not as a missing company.
                if (string.IsNullOrEmpty(csId)) return eStato.INVALID_PARAMETER;

                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                if (!bRet) return eStato.INVALID_CONNECTION;

                //cerco azienda
                string csSelect = "SELECT * FROM " + TABLE_NAME +
                    "  WHERE (" + FLD_ID_PRIMO + " = \"" + EscapeSql(csId) + "\")";

                // The id is compared as a quoted string after EscapeSql, so "12" and "012" count
                // as different ids.
                DataTable cResult = cDb.ExecuteQuery(csSelect);

                // Two or more rows with the same id also give NO_ITEM_FOUND, so a duplicate reads
                // as absent. Example: two matching rows mean Rows.Count = 2, which is != 1, so
                // NO_ITEM_FOUND is returned.
                if (cResult.Rows.Count != 1)
                {
                    cDb.CloseDbConnection();
                    return eStato.NO_ITEM_FOUND;
                }

                cDb.CloseDbConnection();

                // SUCCESS means exactly one matching row exists.
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                // The exception is logged and shown in an error box before EX_EXIST_AZ_BY_ID is
                // returned.
                return eStato.EX_EXIST_AZ_BY_ID;
            }
        }

        /// <summary>
        /// Loads a company by its application id. Uses the same exactly-one-row rule as
        /// ExistAziendaByIdPrimo and the same column mapping as GetAziendaById.
        /// </summary>
        public static eStato GetAziendaByIdPrimo(string csId, out CPTAzienda cAzienda)
        {
            // The out parameter must be assigned on every path, so it starts as null and stays
            // null on every result except SUCCESS.
            cAzienda = null;
            try
            {
                //check input
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csId));
                // An empty id returns INVALID_PARAMETER with cAzienda still null.
                if (string.IsNullOrEmpty(csId)) return eStato.INVALID_PARAMETER;

                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                if (!bRet) return eStato.INVALID_CONNECTION;

                //get azienda
                string csSelect = "SELECT * FROM " + TABLE_NAME +
                    "  WHERE (" + FLD_ID_PRIMO + " = \"" + EscapeSql(csId) + "\") ORDER BY " + FLD_ID_PRIMO + " ASC";

                DataTable cResult = cDb.ExecuteQuery(csSelect);

                // Zero or several matching rows return NO_ITEM_FOUND with cAzienda still null.
                if (cResult.Rows.Count != 1)
                {
                    cDb.CloseDbConnection();
                    return eStato.NO_ITEM_FOUND;
                }

                DataRow cRow = cResult.Rows[0];

                // The object is created only after the single row is confirmed; if a column read
                // throws, the partly filled object stays in the out parameter alongside the error
                // code.
                cAzienda = new CPTAzienda();

                cAzienda.CsNome = CPTSuppDb.ValidateString(cRow[FLD_NOME]);
                cAzienda.NID = CPTSuppDb.ValidateInt(cRow[FLD_ID]);
                cAzienda.CsIdPrimo = CPTSuppDb.ValidateString(cRow[FLD_ID_PRIMO]);
                cAzienda.CsUser = CPTSuppDb.ValidateString(cRow[FLD_USER]);
                cAzienda.CsPwd = CPTSuppDb.ValidateString(cRow[FLD_PWD]);
              
                cAzienda.CsCell = CPTSuppDb.ValidateString(cRow[FLD_CELL]);
                
                cAzienda.BcreditoEstero = CPTSuppDb.ValidateBool(cRow[FLD_CRED_ESTERO]);
                cAzienda.BAbilitSendSems = CPTSuppDb.ValidateBool(cRow[FLD_ABILIT_SEND]);
                cAzienda.CsEmail1 = CPTSuppDb.ValidateString(cRow[FLD_EMAIL1]);
                cAzienda.CsEmail2 = CPTSuppDb.ValidateString(cRow[FLD_EMAIL2]);

                cAzienda.CsEmailPwd =CPTSuppDb.ValidateString(cRow[FLD_EMPWD]);
                cAzienda.CsEmailUser = CPTSuppDb.ValidateString(cRow[FLD_EMUSER]);


                cAzienda.CsSmtp = CPTSuppDb.ValidateString(cRow[FLD_SMTP]);
                cAzienda.CsPorta = CPTSuppDb.ValidateString(cRow[FLD_PORTA]);
                cAzienda.CsIndEmail = CPTSuppDb.ValidateString(cRow[FLD_EMMITT]);
                cAzienda.CsNameMitt = CPTSuppDb.ValidateString(cRow[FLD_NAMEMITT]);
                cAzienda.BServerAut = CPTSuppDb.ValidateBool(cRow[FLD_SERVERAUT]);
                cAzienda.BUseSSL = CPTSuppDb.ValidateBool(cRow[FLD_USESSL]);

                // The connection is closed only after every column is copied.
                cDb.CloseDbConnection();


                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                // Failures here return EX_EXIST_AZ_BY_IDPRIMO, the code tied to this lookup.
                return eStato.EX_EXIST_AZ_BY_IDPRIMO;
            }
        }
        /// <summary>
        /// acquisisce le informazioni di tutte le aziende dalla tabella
        /// </summary>
        /// <param name="cListAziende">la lista in cui verranno salvate (IN/OUT)</param>
        /// <returns></returns>
        public static eStato GetListAziende(ref List<CPTAzienda> cListAziende)
        {
            // Loads every row of the table into cListAziende, replacing whatever list the caller
            // passed.
            try
            {
                // A new database object is created for this call, with the same init/open order as
                // the other methods.
                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                if (!bRet) return eStato.INVALID_CONNECTION;

                //get aziende
                string csSelect = "SELECT * FROM " + TABLE_NAME; 

                // The SELECT has no WHERE or ORDER BY, so all rows come back in whatever order the
                // database returns.
                DataTable cResult = cDb.ExecuteQuery(csSelect);

                // The new list is assigned before the count check, so an empty table still leaves
                // the caller with an empty, non-null list.
                cListAziende = new List<CPTAzienda>();
                // An empty table is reported as INVALID_COUNT, not SUCCESS, so callers must treat
                // that code as "no companies" and not as a failure.
                if (cResult.Rows.Count == 0)//lista vuota
                {
                    cDb.CloseDbConnection();
                    return eStato.INVALID_COUNT;
                }

                // Each row gets its own CPTAzienda, mapped column by column as in GetAziendaById.
                foreach (DataRow cRow in cResult.Rows)
                {
                    CPTAzienda cAzienda = new CPTAzienda();

                    cAzienda.CsNome = CPTSuppDb.ValidateString(cRow[FLD_NOME]);
                    cAzienda.NID = CPTSuppDb.ValidateInt(cRow[FLD_ID]);
                    cAzienda.CsIdPrimo = CPTSuppDb.ValidateString(cRow[FLD_ID_PRIMO]);
                    cAzienda.CsUser = CPTSuppDb.ValidateString(cRow[FLD_USER]);
                    cAzienda.CsPwd = CPTSuppDb.ValidateString(cRow[FLD_PWD]);
                 
                    cAzienda.CsCell = CPTSuppDb.ValidateString(cRow[FLD_CELL]);
                    
                    cAzienda.BcreditoEstero = CPTSuppDb.ValidateBool(cRow[FLD_CRED_ESTERO]);
                    cAzienda.BAbilitSendSems = CPTSuppDb.ValidateBool(cRow[FLD_ABILIT_SEND]);

                    cAzienda.CsEmail1 = CPTSuppDb.ValidateString(cRow[FLD_EMAIL1]);
                    cAzienda.CsEmail2 = CPTSuppDb.ValidateString(cRow[FLD_EMAIL2]);


                    cAzienda.CsEmailPwd =CPTSuppDb.ValidateString(cRow[FLD_EMPWD]);
                    cAzienda.CsEmailUser = CPTSuppDb.ValidateString(cRow[FLD_EMUSER]);
                    

                    cAzienda.CsSmtp = CPTSuppDb.ValidateString(cRow[FLD_SMTP]);
                    cAzienda.CsPorta = CPTSuppDb.ValidateString(cRow[FLD_PORTA]);
                    cAzienda.CsIndEmail = CPTSuppDb.ValidateString(cRow[FLD_EMMITT]);
                    cAzienda.CsNameMitt = CPTSuppDb.ValidateString(cRow[FLD_NAMEMITT]);
                    cAzienda.BServerAut = CPTSuppDb.ValidateBool(cRow[FLD_SERVERAUT]);
                    cAzienda.BUseSSL = CPTSuppDb.ValidateBool(cRow[FLD_USESSL]);
                

                // Rows are appended in result order; if a row throws part way, the rows already
                // added stay in the list while the method returns EX_GET_AZIENDE.
                cListAziende.Add(cAzienda);
                }
                // The connection is closed once, after the whole table is copied.
                cDb.CloseDbConnection();


                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {                     
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                // The exception is logged and shown in an error box before EX_GET_AZIENDE is
                // returned.
                return eStato.EX_GET_AZIENDE;
            }
        }

        /// <summary>
        /// Deletes a company by primary key. A key that matches no row deletes nothing and still
        /// returns SUCCESS, because the affected row count is not read.
        /// </summary>
        public static eStato DeleteAziendaById(int nId)
        {
            try
            {
                //check input
                System.Diagnostics.Debug.Assert(nId > 0);
                // Non-positive ids return INVALID_PARAMETER before any database work.
                if (nId <= 0) return eStato.INVALID_PARAMETER;

                CPTDatabase cDb = new CPTDatabase();

                //set DB connection
                bool bRet = cDb.InitDb();
                if (!bRet) return eStato.INVALID_DB;

                //open connection
                bRet = cDb.OpenDbConnection();
                if (!bRet) return eStato.INVALID_CONNECTION;

                //delete azienda
                string csDelete = "DELETE FROM " + TABLE_NAME
                    + " WHERE " + FLD_ID + " = " + Convert.ToString(nId);

                // The id is numeric and written into the WHERE clause without quotes, unlike the
                // text filters on FLD_ID_PRIMO.
                cDb.ExecuteNonQuery(csDelete);

                //close connection
                cDb.CloseDbConnection();


                // SUCCESS means only that the DELETE ran without an exception.
                return (eStato.SUCCESS);

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                // The exception text is shown to the user before EX_DEL_AZ_BY_ID is returned.
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);

                return (eStato.EX_DEL_AZ_BY_ID);
            }
        }

        /// <summary>
        /// raddoppia i doppi apici di un valore da racchiudere tra doppi apici nella stringa SQL
        /// </summary>
        /// <param name="csValue">valore da inserire</param>
        /// <returns>il valore con i doppi apici raddoppiati</returns>
        private static string EscapeSql(string csValue)
        {
            // Only the double quote is changed: each one is doubled so the value stays a single
            // quoted literal, for example a"b becomes a""b. Null is passed through as null, and
            // concatenation then writes it as empty text.
            return csValue == null ? csValue : csValue.Replace("\"", "\"\"");
        }

        #endregion METODI STATICI
    }
}
