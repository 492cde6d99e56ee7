/*
 * Moves data from an external database into the application's own stores and writes status flags
 * back to it, over either an OleDb or a SqlClient connection chosen by App.g_cDoc.CsDBType ("0"
 * selects OleDb, any other value SqlClient). ImportComUnica reads the control row of
 * TABLE_COM_UNI. It may shut the application down, imports or refreshes the company named in that
 * row, and makes it App.g_cDoc.CAziendaCorrente. ImportEmail and ImportCodaSmsPrimo call it first,
 * then copy each queued email or SMS row into CPTEmailMngr or CPTInviiMngr and delete a queue row
 * only after its copy succeeds. The Signal, Reset and RefreshCredit methods issue UPDATE
 * statements with no WHERE clause against the control table. The matching Open method must run
 * first, because each database method returns INVALID_CONNECTION or false while its connection is
 * not open.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Data.SqlClient;
using BralaVel.Utility;
using BralaVel.Status;
using System.Windows;
using System.Windows.Controls;
using BralaVel.Class;
using BralaVel.Support;
using BralaVel.CustomControl;
using System.Diagnostics;
using System.Data;

namespace BralaVel.DbMngr
{
    /// <summary>
    /// Holds one OleDb and one SqlClient connection side by side. Most operations exist as an OleDb
    /// method and an _SQL twin with the same steps, and callers pick the pair that matches
    /// App.g_cDoc.CsDBType; ImportEmail and DeleteSmsFromCodaById make that choice internally
    /// instead.
    /// </summary>
    public class CPTDBPrimoMngr
    {
        /// <summary>
        /// OleDb connection used by the methods without the _SQL suffix. OpenMsAccConnection
        /// replaces it with a new object whenever it is not open.
        /// </summary>
        private OleDbConnection m_cConn;
        /// <summary>
        /// SqlClient connection used by the _SQL methods, built by OpenMsSQLConnection from the
        /// same connection string setting as the OleDb one.
        /// </summary>
        private SqlConnection m_cConnSQL;

        /// <summary>
        /// The setters let a caller assign a connection directly. The methods only test that
        /// whichever object is assigned is non-null and open, not where it came from.
        /// </summary>
        public OleDbConnection CConn { get { return m_cConn; } set { m_cConn = value; } }
        public SqlConnection CConnSQL { get { return m_cConnSQL; } set { m_cConnSQL = value; } }

        #region Tabella esposta da primo

        //Tabella di Coda in Primo
        private string TABLE_CODA_PRIMO = "SMS_CODA";
        /// <summary>
        /// Column names of the SMS queue table. ImportCodaSmsPrimo reads each of them per row, and
        /// DeleteSmsFromCodaById matches rows on CODA_IDSMS.
        /// </summary>
        private string CODA_IDSMS = "SC_IDSMS";
        private string CODA_NUMCELL = "SCNUMCEL";
        private string CODA_TIPSMS  = "SCTIPSMS";
        private string CODA_CODCLI  = "SCCODCLI";
        private string CODA_DESCLI  = "SCDESCLI";
        private string CODA_CORASMS = "SCORASMS";
        private string CODA_CDATSMS = "SCDATSMS";
        private string CODA_TESTO = "SC_TESTO";
        private string CODA_IDAZ = "SCCODAZI";
        private string CODA_SCIDINVIO = "SCIDINVIO";

        //Tabella che conseranta la  comunicazione tra bralavel e primo!
        private string TABLE_COM_UNI  = "COM_UNICA";
        /// <summary>
        /// Column names of the control table. ImportComUnica reads every one of them except
        /// COMUNI_CREDITO, which only the credit update methods write.
        /// </summary>
        private string COMUNI_ABILIT  = "CUABILIT";
        private string COMUNI_ESECUZ  = "CUESECUZ";
        private string COMUNI_CODAZ   = "CUCODAZI";
        private string COMUNI_CODUTE  = "CUCODUTE";
        private string COMUNI_REFPAR  = "CUREFPAR";
        private string COMUNI_CLOSE   = "CU_CLOSE";
        private string COMUNI_CREDITO = "CUCREDIT";
        private string COMUNI_INTERNET = "CUINTERN";
        private string COMUNI_TABINI = "CUTABINI";

        //Tabella Email!
        private string TABLE_CODA_EMAIL_PRIMO = "EMAIL_CODA";
        /// <summary>
        /// Column names of the email queue table read by ImportEmail. The delete methods put the
        /// literal ECSERIAL in their statements, which is the same text as CODA_EMAIL_ID.
        /// </summary>
        private string CODA_IDAZIENDA = "ECCODAZI";
        private string CODA_ITYPE_EMAIL = "ECTIPEMA";
        private string CODA_COD_CLIENTE = "ECCODCLI";
        private string CODA_DESC_CLI = "ECDESCLI";
        private string CODA_IND_EMAIL = "ECINDEMA";
        private string CODA_BODY = "EC_TESTO";
        private string CODA_ALLEGATO = "ECALLEGA";
        private string CODA_SUBJECT = "ECOGGEMA";
        private string CODA_EMAIL_ID = "ECSERIAL";
        private string CODA_ECIDINVIO = "ECIDINVIO";


        #endregion
        
        /// <summary>
        /// Leaves both connections null, so an Open method has to succeed before any database call
        /// here does more than return a failure status.
        /// </summary>
        public CPTDBPrimoMngr() { }

        /// <summary>
        /// Maps null and DBNull to 0. Any other value goes through Convert.ToInt32, which throws on
        /// text that is not a number; every caller runs inside a try, so that surfaces as the
        /// caller's exception status.
        /// </summary>
        private int ValidateInt(Object cVal)
        {
            if (cVal == null)                return 0;
            else if (cVal == DBNull.Value) return 0;
            else return Convert.ToInt32(cVal); 
        }
        /// <summary>
        /// Maps null and DBNull to false. A numeric column converts as non-zero to true, so 1 gives
        /// true and 0 gives false, while a string column must hold "True" or "False" or
        /// Convert.ToBoolean throws.
        /// </summary>
        private bool ValidateBool(Object cVal)
        {
            if (cVal == null) return false;
            else if (cVal == DBNull.Value) return false;
            else return Convert.ToBoolean(cVal);
        }
        /// <summary>
        /// Maps null and DBNull to an empty string, so callers can run Replace, Trim or
        /// IsNullOrEmpty on the result without a null test of their own.
        /// </summary>
        private string ValidateString(Object cVal)
        {
            if (cVal == null) return string.Empty;
            else if (cVal == DBNull.Value) return string.Empty;
            else return Convert.ToString(cVal);
        }
        /// <summary>
        /// Reads the control row over OleDb into cTblCom and acts on its flags in a fixed order:
        /// close request, company import, parameter refresh, then setting the current company.
        /// cTblCom is replaced only once rows exist, so on INVALID_CONNECTION or EMPTY_ROWS the
        /// caller's reference stays as it was passed. A SUCCESS return can also mean the
        /// application has just been told to shut down.
        /// </summary>
        public eStato ImportComUnica(ref CPTTblComUnica cTblCom)
        {
            eStato        cStatoRes = eStato.SUCCESS;
            
            // Tested before the command is built because ExecuteReader on a missing or closed
            // OleDb connection throws.
            if (CConn == null || CConn.State != ConnectionState.Open)
                return eStato.INVALID_CONNECTION;
            string csSql = "SELECT * FROM " + TABLE_COM_UNI;

            OleDbCommand cSelectCom = new OleDbCommand(csSql, CConn);
            try
            {
                
                OleDbDataReader cDataReader = cSelectCom.ExecuteReader();
                // An empty table returns before cTblCom is replaced. ImportEmail and
                // ImportCodaSmsPrimo turn this EMPTY_ROWS into IMPORT_FROM_COMUNICA_FAILED.
                if (!cDataReader.HasRows)
                {
                    cDataReader.Close();
                    cSelectCom.Dispose();
                    return eStato.EMPTY_ROWS;
                }

                int nCountRow = 0;
                // A fresh object is created so that fields from an earlier read never carry over
                // into this one.
                cTblCom = new CPTTblComUnica();

                // Each row overwrites the same fields, so with several rows the values of the last
                // one read are the ones acted on.
                while (cDataReader.Read())
                {                    
                    nCountRow++;

                    cTblCom.BAbilit = ValidateBool(cDataReader[COMUNI_ABILIT]);
                    cTblCom.BExecuz = ValidateBool(cDataReader[COMUNI_ESECUZ]);
                    cTblCom.CsIdAzienda = ValidateString(cDataReader[COMUNI_CODAZ]);
                    cTblCom.NIdUtente = ValidateInt(cDataReader[COMUNI_CODUTE]);
                    cTblCom.BRefPar = ValidateBool(cDataReader[COMUNI_REFPAR]);
                    cTblCom.BCuClose = ValidateBool(cDataReader[COMUNI_CLOSE]);
                    cTblCom.NStartTab = ValidateInt(cDataReader[COMUNI_TABINI]);
                    cTblCom.BCuintern = ValidateBool(cDataReader[COMUNI_INTERNET]);
                }
                // The reader is closed before any update below runs, so those commands do not
                // share the connection with an open reader.
                cDataReader.Close();
                cSelectCom.Dispose();

                if (nCountRow != 1)
                    cStatoRes = eStato.INVALID_COUNT;

                // A close request is honoured only while App.g_cDoc.BIsDeleting is false.
                // ResetClose runs before the connection is closed because it needs the open
                // connection to clear the flag; if the flag stayed set, the next read would shut
                // the application down again.
                if (cTblCom.BCuClose)
                {
                    if (!App.g_cDoc.BIsDeleting)
                    {
                        ResetClose();
                        App.g_cDbMngr.CloseMsAccConnection();
                        // After the shutdown request the company steps below are skipped and the
                        // method returns SUCCESS directly.
                        App.Current.Shutdown();
                        cStatoRes = eStato.SUCCESS;
                        return cStatoRes;
                    }
                }

                // NO_ITEM_FOUND means the company named in the control row is not stored yet, so
                // it is imported. After a successful import cStatoRes is SUCCESS and passes the
                // next test; any other status except SUCCESS goes back to the caller unchanged.
                cStatoRes = CPTAziendaMngr.ExistAziendaByIdPrimo(cTblCom.CsIdAzienda);
                if (cStatoRes == eStato.NO_ITEM_FOUND)
                {
                    cStatoRes = ImportAziendaFromPrimo(cTblCom.CsIdAzienda);
                    if (cStatoRes != eStato.SUCCESS)
                        return cStatoRes;
                }

                if (cStatoRes != eStato.NO_ITEM_FOUND && cStatoRes != eStato.SUCCESS)
                    return cStatoRes;


                // With the refresh flag set, the company is imported again even when it already
                // exists, so its stored parameters follow the external row. ResetRefreshParam then
                // clears the flag in the table so the next read does not repeat the refresh.
                if (cTblCom.BRefPar)
                {
                    cStatoRes = ImportAziendaFromPrimo(cTblCom.CsIdAzienda);
                    if (cStatoRes != eStato.SUCCESS)
                        return cStatoRes;

                    ResetRefreshParam();

                    // The internet state is written together with the current App.g_cDoc.NCredito.
                    // BOldInternetState keeps the value that was just written to the table.
                    bool IsConnected = CPTSupport.IsConnectedToInternet();
                    if (IsConnected) SignalBralaVelInternetWorkingAndCredit();
                    else SignalBralaVelInternetNotWorkingAndCredit();

                    App.g_cDoc.BOldInternetState = IsConnected;

                    // SignalBralaVelWorking chooses its OleDb or SqlClient form from CsDBType, not
                    // from the connection this method reads with.
                    SignalBralaVelWorking();
                }

                // The lookup comes after any import, so App.g_cDoc.CAziendaCorrente receives the
                // record as stored. ImportCodaSmsPrimo reads BAbilitSendSems from it right after
                // this method returns.
                CPTAzienda AziendaToSet = null;
                CPTAziendaMngr.GetAziendaByIdPrimo(cTblCom.CsIdAzienda, out AziendaToSet);
                App.g_cDoc.CAziendaCorrente = AziendaToSet;

                // UpdateCredito runs before RefreshCredit, so the credit column receives
                // App.g_cDoc.NCredito as it stands after that call. BRefPar is cleared only on the
                // caller's object; the table flag was already reset above.
                if (cTblCom.BRefPar)
                {
                    AziendaToSet.UpdateCredito();

                    this.RefreshCredit();
                    cTblCom.BRefPar = false;
                }

            }
            catch (Exception e)
            {
                // Any exception, including conversion failures inside the Validate helpers, is
                // logged and its stack trace shown before Ex_ImportComUnica is returned.
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                return eStato.Ex_ImportComUnica;
            }
            return eStato.SUCCESS;
        }
        /// <summary>
        /// Same sequence as ImportComUnica over the SqlClient connection; the comments below note
        /// only where the two differ.
        /// </summary>
        public eStato ImportComUnica_SQL(ref CPTTblComUnica cTblCom)
        {
            eStato cStatoRes = eStato.SUCCESS;

            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return eStato.INVALID_CONNECTION;
            string csSql = "SELECT * FROM " + TABLE_COM_UNI;

            SqlCommand cSelectCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                SqlDataReader cDataReader = cSelectCom.ExecuteReader();

                if (!cDataReader.HasRows)
                {
                    // The reader is disposed rather than closed; either releases the connection
                    // for the commands that follow.
                    cDataReader.Dispose();
                    cSelectCom.Dispose();
                    return eStato.EMPTY_ROWS;
                }

                int nCountRow = 0;
                cTblCom = new CPTTblComUnica();

                while (cDataReader.Read())
                {
                    nCountRow++;

                    cTblCom.BAbilit = ValidateBool(cDataReader[COMUNI_ABILIT]);
                    cTblCom.BExecuz = ValidateBool(cDataReader[COMUNI_ESECUZ]);
                    cTblCom.CsIdAzienda = ValidateString(cDataReader[COMUNI_CODAZ]);
                    cTblCom.NIdUtente = ValidateInt(cDataReader[COMUNI_CODUTE]);
                    cTblCom.BRefPar = ValidateBool(cDataReader[COMUNI_REFPAR]);
                    cTblCom.BCuClose = ValidateBool(cDataReader[COMUNI_CLOSE]);
                    cTblCom.NStartTab = ValidateInt(cDataReader[COMUNI_TABINI]);
                    cTblCom.BCuintern = ValidateBool(cDataReader[COMUNI_INTERNET]);
                }
                // The reader has to be released before ResetClose_SQL and the other updates run,
                // because SqlClient refuses a new command while a reader is open on the same
                // connection unless multiple active result sets are enabled.
                cDataReader.Dispose();
                cSelectCom.Dispose();

                if (nCountRow != 1)
                    cStatoRes = eStato.INVALID_COUNT;

                if (cTblCom.BCuClose)
                {
                    if (!App.g_cDoc.BIsDeleting)
                    {
                        ResetClose_SQL();
                        App.g_cDbMngr.CloseMsSQLConnection();
                        App.Current.Shutdown();
                        cStatoRes = eStato.SUCCESS;
                        return cStatoRes;
                    }
                }

                cStatoRes = CPTAziendaMngr.ExistAziendaByIdPrimo(cTblCom.CsIdAzienda);
                if (cStatoRes == eStato.NO_ITEM_FOUND)
                {
                    // The missing company is imported through the path CsDBType selects, while the
                    // refresh branch below uses ImportAziendaFromPrimo_SQL directly.
                    cStatoRes = App.g_cDoc.CsDBType == "0" ? ImportAziendaFromPrimo(cTblCom.CsIdAzienda) : ImportAziendaFromPrimo_SQL(cTblCom.CsIdAzienda);
                    if (cStatoRes != eStato.SUCCESS)
                        return cStatoRes;
                }

                if (cStatoRes != eStato.NO_ITEM_FOUND && cStatoRes != eStato.SUCCESS)
                    return cStatoRes;


                if (cTblCom.BRefPar)
                {
                    // Re-imports the company over SqlClient whenever the refresh flag is set,
                    // whether or not it was just imported above.
                    cStatoRes = ImportAziendaFromPrimo_SQL(cTblCom.CsIdAzienda);
                    if (cStatoRes != eStato.SUCCESS)
                        return cStatoRes;

                    ResetRefreshParam_SQL();

                    bool IsConnected = CPTSupport.IsConnectedToInternet();
                    if (IsConnected) SignalBralaVelInternetWorkingAndCredit();
                    else SignalBralaVelInternetNotWorkingAndCredit();

                    App.g_cDoc.BOldInternetState = IsConnected;

                    SignalBralaVelWorking();
                }

                CPTAzienda AziendaToSet = null;
                CPTAziendaMngr.GetAziendaByIdPrimo(cTblCom.CsIdAzienda, out AziendaToSet);
                App.g_cDoc.CAziendaCorrente = AziendaToSet;

                if (cTblCom.BRefPar)
                {
                    AziendaToSet.UpdateCredito();

                    // Credit is written through the SqlClient connection here, where
                    // ImportComUnica uses RefreshCredit.
                    this.RefreshCredit_SQL();
                    cTblCom.BRefPar = false;
                }

            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                return eStato.Ex_ImportComUnica;
            }
            return eStato.SUCCESS;
        }

        
        /// <summary>
        /// Writes internet flag 1 together with the current credit through the form CsDBType
        /// selects. false means that connection was missing or closed, or that the update threw.
        /// </summary>
        public bool SignalBralaVelInternetWorkingAndCredit()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelInternetWorkAndRefreshCredit(true) : SignalBralaVelInternetWorkAndRefreshCredit_SQL(true);
            return bResult;

        }

        /// <summary>
        /// Same write as above with internet flag 0; ImportComUnica picks between the two from
        /// CPTSupport.IsConnectedToInternet.
        /// </summary>
        public bool SignalBralaVelInternetNotWorkingAndCredit()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelInternetWorkAndRefreshCredit(false) : SignalBralaVelInternetWorkAndRefreshCredit_SQL(false);
            return bResult;
        }

        /// <summary>
        /// Dispatches by CsDBType to set the COMUNI_ABILIT column to 1; SignalBralaVelNotWorking
        /// below writes 0 the same way.
        /// </summary>
        public bool SignalBralaVelWorking()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelWork(true) : SignalBralaVelWork_SQL(true);
            return bResult;
        }
        public bool SignalBralaVelNotWorking()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelWork(false) : SignalBralaVelWork_SQL(false);
            return bResult;
        }

        /// <summary>
        /// Both import signals dispatch by CsDBType to the same pair of private methods, passing
        /// true for finished and false for started.
        /// </summary>
        public bool SignalBralaVelImportFinished()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelImportFinish(true) : SignalBralaVelImportFinish_SQL(true);
            return bResult;
        }
        public bool SignalBralaVelImportStarted()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelImportFinish(false) : SignalBralaVelImportFinish_SQL(false);
            return bResult;
        }

        /// <summary>
        /// Returns false at once when the OleDb connection is missing or not open. Otherwise it
        /// returns true only if ExecuteNonQuery completes without throwing.
        /// </summary>
        private bool SignalBralaVelImportFinish(bool bFinish)
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;
            string csSql = string.Empty;

            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }

        /// <summary>
        /// SqlClient counterpart with the same return rules as SignalBralaVelImportFinish.
        /// </summary>
        private bool SignalBralaVelImportFinish_SQL(bool bFinish)
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;
            string csSql = string.Empty;

            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        
        /// <summary>
        /// Builds one UPDATE with no WHERE clause, so every row of the control table gets both
        /// values. With bWork true and NCredito 150, the statement reads "Update COM_UNICA SET
        /// CUINTERN = 1,CUCREDIT = 150". Both values are ints, so only their digits enter the text.
        /// </summary>
        private bool SignalBralaVelInternetWorkAndRefreshCredit(bool bWork)
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!

            int iCredito = App.g_cDoc.NCredito;
            int iBool = 0;

            if (bWork)
                iBool = 1;

            string csSql = "Update " + TABLE_COM_UNI + 
                            " SET " + COMUNI_INTERNET + " = " + Convert.ToString(iBool) + 
                            "," + COMUNI_CREDITO + " = " + Convert.ToString(iCredito);


            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                // The connection state is tested again inside the catch, so the log tells a
                // dropped connection apart from other failures.
                if (CConn == null || CConn.State != ConnectionState.Open)
                    PTLogSupp.WriteLogInfo("Errore: la connessione al db chiusa");

                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// SqlClient twin with the same statement text, logging and return values.
        /// </summary>
        private bool SignalBralaVelInternetWorkAndRefreshCredit_SQL(bool bWork)
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!

            int iCredito = App.g_cDoc.NCredito;
            int iBool = 0;

            if (bWork)
                iBool = 1;

            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_INTERNET + " = " + Convert.ToString(iBool) +
                            "," + COMUNI_CREDITO + " = " + Convert.ToString(iCredito);

            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                    PTLogSupp.WriteLogInfo("Errore: la connessione al db chiusa");

                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// Writes only the credit column, taken from App.g_cDoc.NCredito, to every row of the table
        /// and leaves the internet flag alone. ImportComUnica calls it after UpdateCredito during a
        /// refresh.
        /// </summary>
        public bool RefreshCredit()
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!

            int iCredito = App.g_cDoc.NCredito;

            // With NCredito 80, the statement reads "Update COM_UNICA SET CUCREDIT = 80".
            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_CREDITO + " = " + Convert.ToString(iCredito);


            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// SqlClient twin called by ImportComUnica_SQL after UpdateCredito.
        /// </summary>
        public bool RefreshCredit_SQL()
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!

            int iCredito = App.g_cDoc.NCredito;

            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_CREDITO + " = " + Convert.ToString(iCredito);


            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }



        /// <summary>
        /// Sets CUABILIT to 1 or 0. SignalBralaVelWorking raises it after a refresh.
        /// </summary>
        private bool SignalBralaVelWork(bool bWork)
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!
            int iBool = 0;

            if (bWork)
                iBool = 1;

            // No WHERE clause, so each row gets the value; bWork false gives "Update COM_UNICA SET
            // CUABILIT = 0".
            string csSql = "Update " + TABLE_COM_UNI + " SET " + COMUNI_ABILIT + " = " + Convert.ToString(iBool);
            try
            {
                // Here the command is built inside the try, so a failure while creating it is also
                // logged and returns false.
                OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }

        /// <summary>
        /// SqlClient twin of SignalBralaVelWork, reached when CsDBType is not "0".
        /// </summary>
        private bool SignalBralaVelWork_SQL(bool bWork)
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!
            int iBool = 0;

            if (bWork)
                iBool = 1;

            string csSql = "Update " + TABLE_COM_UNI + " SET " + COMUNI_ABILIT + " = " + Convert.ToString(iBool);
            try
            {
                SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }

        /// <summary>
        /// Sets CUESECUZ to 1 or 0. It is reached through SignalBralaVelProcessing and
        /// SignalBralaVelNotProcessing.
        /// </summary>
        private bool SignalBralaVelProc(bool bProcess)
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!
            int iBool = 0;

            if (bProcess)
                iBool = 1;

            // Every row's COMUNI_ESECUZ column becomes the flag; bProcess true gives "Update
            // COM_UNICA SET CUESECUZ = 1".
            string csSql = "Update " + TABLE_COM_UNI + " SET " + COMUNI_ESECUZ + " = " + Convert.ToString(iBool);
            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// SqlClient twin of SignalBralaVelProc with the same statement and return rules.
        /// </summary>
        private bool SignalBralaVelProc_SQL(bool bProcess)
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;
            //Scrivo effettivamente la query!
            int iBool = 0;

            if (bProcess)
                iBool = 1;

            string csSql = "Update " + TABLE_COM_UNI + " SET " + COMUNI_ESECUZ + " = " + Convert.ToString(iBool);
            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// Clears the refresh flag on every row after ImportComUnica has re-imported the company.
        /// That caller ignores the result, so a failed reset leaves the flag set and the next read
        /// repeats the refresh.
        /// </summary>
        private bool ResetRefreshParam()
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;

            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_REFPAR + " = 0";

            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// SqlClient twin called from ImportComUnica_SQL after its re-import succeeds.
        /// </summary>
        private bool ResetRefreshParam_SQL()
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;

            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_REFPAR + " = 0";

            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// Sets COMUNI_TABINI to 0 on every row. ImportComUnica reads that column into NStartTab
        /// but never resets it, so clearing it is left to callers of this public method.
        /// </summary>
        public bool ResetTabIni()
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;

            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_TABINI + " = 0";

            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// SqlClient twin of ResetTabIni with the same statement.
        /// </summary>
        public bool ResetTabIni_SQL()
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;

            string csSql = "Update " + TABLE_COM_UNI +
                            " SET " + COMUNI_TABINI + " = 0";

            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// Clears the close flag. ImportComUnica calls it just before closing the connection and
        /// shutting down, and ignores its result.
        /// </summary>
        private bool ResetClose()
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;
            string csSql = "Update " + TABLE_COM_UNI + " SET " + COMUNI_CLOSE + " = 0";
            OleDbCommand cSignalCom = new OleDbCommand(csSql, CConn);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }

        /// <summary>
        /// SqlClient twin used by ImportComUnica_SQL before CloseMsSQLConnection.
        /// </summary>
        private bool ResetClose_SQL()
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;
            string csSql = "Update " + TABLE_COM_UNI + " SET " + COMUNI_CLOSE + " = 0";
            SqlCommand cSignalCom = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRetu = cSignalCom.ExecuteNonQuery();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }

        #region The ONES REALLY USED By BralaVel
    
        /// <summary>
        /// Sets COMUNI_ESECUZ to 1 over the connection CsDBType selects.
        /// SignalBralaVelNotProcessing writes 0, and the two are meant to bracket a processing run.
        /// </summary>
        public bool SignalBralaVelProcessing()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelProc(true) : SignalBralaVelProc_SQL(true);
            return bResult;
        }

        public bool SignalBralaVelNotProcessing()
        {
            bool bResult = App.g_cDoc.CsDBType == "0" ? SignalBralaVelProc(false) : SignalBralaVelProc_SQL(false);
            return bResult;
        }

   
        /// <summary>
        /// Copies each queued email row into the application through CPTEmailMngr.Insertemail and
        /// deletes every copied row from the queue. Ids whose insert failed go to
        /// cListSmsFailedInsert and stay queued; ids inserted but not deleted go to
        /// cListSmsFailedDelete. Both lists are created first, so they are non-null on every
        /// return, including early ones.
        /// </summary>
        public eStato ImportEmail(out List<string> cListSmsFailedDelete, out List<string> cListSmsFailedInsert)
        {
            cListSmsFailedDelete = new List<string>();
            cListSmsFailedInsert = new List<string>();

            try
            {
                // The connection check uses the same CsDBType test as every branch below: "0"
                // means OleDb, anything else SqlClient.
                if (App.g_cDoc.CsDBType == "0")
                {
                    if (CConn == null || CConn.State != ConnectionState.Open)
                        return eStato.INVALID_CONNECTION;
                }
                else
                {
                    if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                        return eStato.INVALID_CONNECTION;
                }

                eStato cStatoRes = eStato.SUCCESS;
                CPTTblComUnica CComUnica = null;

                if (App.g_cDoc.CsDBType == "0")
                {
                    // ImportComUnica runs first, so the close flag, the company import and the
                    // current company are settled before any queued row is read.
                    cStatoRes = this.ImportComUnica(ref CComUnica);
                }
                else
                {
                    cStatoRes = this.ImportComUnica_SQL(ref CComUnica);
                }

                // INVALID_PARAMETER, which the company import returns for an empty company id,
                // passes through as is. Every other non-success, EMPTY_ROWS included, becomes
                // IMPORT_FROM_COMUNICA_FAILED.
                if (cStatoRes == eStato.INVALID_PARAMETER)
                    return cStatoRes;
                else if (cStatoRes != eStato.SUCCESS)
                    return eStato.IMPORT_FROM_COMUNICA_FAILED;

                string csSql = "SELECT * FROM " + TABLE_CODA_EMAIL_PRIMO;

                //Tutto quello che serve
                string cCsIdAzienda;
                string cCsTipoEmail;
                string cCsCodCliente;
                string cCsDescCliente;
                string cCsEmailTo;
                string cCsBodyEmail;
                string cCsAllegato;
                string cCsOggetto;
                string cCsIdEmail;
                string cCsIdInvio;

                // The OleDb branch streams rows with a reader and deletes each copied row through
                // the same connection while that reader is still open.
                if (App.g_cDoc.CsDBType == "0")
                {
                    OleDbCommand cSelectCom = new OleDbCommand(csSql, CConn);
                    OleDbDataReader cDataReader = cSelectCom.ExecuteReader();

                    if (!cDataReader.HasRows)
                    {
                        cDataReader.Close();
                        cSelectCom.Dispose();
                        return eStato.EMPTY_ROWS;
                    }

                    while (cDataReader.Read())
                    {
                        // Every column goes through ValidateString, so a null column reaches
                        // Insertemail as an empty string rather than null.
                        cCsIdAzienda = ValidateString(cDataReader[CODA_IDAZIENDA]);
                        cCsTipoEmail = ValidateString(cDataReader[CODA_ITYPE_EMAIL]);
                        cCsCodCliente = ValidateString(cDataReader[CODA_COD_CLIENTE]);
                        cCsDescCliente = ValidateString(cDataReader[CODA_DESC_CLI]);
                        cCsEmailTo = ValidateString(cDataReader[CODA_IND_EMAIL]);
                        cCsBodyEmail = ValidateString(cDataReader[CODA_BODY]);
                        cCsAllegato = ValidateString(cDataReader[CODA_ALLEGATO]);
                        cCsOggetto = ValidateString(cDataReader[CODA_SUBJECT]);
                        cCsIdEmail = ValidateString(cDataReader[CODA_EMAIL_ID]);
                        cCsIdInvio = ValidateString(cDataReader[CODA_ECIDINVIO]);



                        //aggiorna data ed ora!
                        DateTime time;
                        // The date uses the current culture's short date pattern with slashes
                        // removed, so its digit order depends on machine settings. The time drops
                        // its colons, so 14:30 becomes 1430.
                        time = DateTime.Now;
                        time = time.Date;
                        string cCsMsgDate = time.ToShortDateString().Replace("/", "");
                        time = DateTime.Now;
                        string cCsMsgTime = time.ToShortTimeString().Replace(":", "");

                        // The empty String.Empty argument is passed the same way for every email
                        // copied from the queue.
                        cStatoRes = CPTEmailMngr.Insertemail(cCsOggetto, cCsBodyEmail, cCsMsgDate, cCsMsgTime, String.Empty, cCsEmailTo, cCsAllegato, cCsDescCliente,
                                                             cCsCodCliente, cCsIdAzienda, cCsTipoEmail, cCsIdInvio);
                        // A queue row is deleted only after its insert succeeds, so a failed
                        // insert leaves the row to be read again on the next call.
                        if (cStatoRes == eStato.SUCCESS)
                        {
                            if (this.DeleteEmailFromCodaById(cCsIdEmail) != eStato.SUCCESS)
                                cListSmsFailedDelete.Add(cCsIdEmail);
                        }
                        else
                            cListSmsFailedInsert.Add(cCsIdEmail);
                    }
                    cDataReader.Close();
                    cSelectCom.Dispose();
                }
                else
                {
                    //SQL
                    DataTable ctblAllSms = new DataTable("AllEmail");
                    // The SqlClient branch loads all rows into a DataTable first. The adapter has
                    // finished reading before any DELETE runs, which SqlClient needs because it
                    // refuses a second command while a reader is open on the connection.
                    SqlDataAdapter sqlAdap = new SqlDataAdapter(csSql, CConnSQL);
                    sqlAdap.Fill(ctblAllSms);
                    sqlAdap.Dispose();

                    // An empty queue returns EMPTY_ROWS, not SUCCESS, so callers can tell that
                    // nothing was copied.
                    if (ctblAllSms.Rows.Count == 0)
                    {
                        ctblAllSms.Dispose();
                        return eStato.EMPTY_ROWS;
                    }
                       
                    foreach (DataRow chSingReco in ctblAllSms.Rows)
                    {
                        cCsIdAzienda = ValidateString(chSingReco[CODA_IDAZIENDA]);
                        cCsTipoEmail = ValidateString(chSingReco[CODA_ITYPE_EMAIL]);
                        cCsCodCliente = ValidateString(chSingReco[CODA_COD_CLIENTE]);
                        cCsDescCliente = ValidateString(chSingReco[CODA_DESC_CLI]);
                        cCsEmailTo = ValidateString(chSingReco[CODA_IND_EMAIL]);
                        cCsBodyEmail = ValidateString(chSingReco[CODA_BODY]);
                        cCsAllegato = ValidateString(chSingReco[CODA_ALLEGATO]);
                        cCsOggetto = ValidateString(chSingReco[CODA_SUBJECT]);
                        cCsIdEmail = ValidateString(chSingReco[CODA_EMAIL_ID]);
                        cCsIdInvio = ValidateString(chSingReco[CODA_ECIDINVIO]);



                        //aggiorna data ed ora!
                        DateTime time;
                        time = DateTime.Now;
                        time = time.Date;
                        string cCsMsgDate = time.ToShortDateString().Replace("/", "");
                        time = DateTime.Now;
                        string cCsMsgTime = time.ToShortTimeString().Replace(":", "");

                        cStatoRes = CPTEmailMngr.Insertemail(cCsOggetto, cCsBodyEmail, cCsMsgDate, cCsMsgTime, String.Empty, cCsEmailTo, cCsAllegato, cCsDescCliente,
                                                             cCsCodCliente, cCsIdAzienda, cCsTipoEmail, cCsIdInvio);
                        if (cStatoRes == eStato.SUCCESS)
                        {
                            if (this.DeleteEmailFromCodaById_SQL(cCsIdEmail) != eStato.SUCCESS)
                                cListSmsFailedDelete.Add(cCsIdEmail);
                        }
                        else
                            cListSmsFailedInsert.Add(cCsIdEmail);
                    }
                    ctblAllSms.Dispose();
                }
                
            }
            catch (Exception e)
            {
                // An exception stops the loop. Rows already copied and deleted stay that way, and
                // the returned lists hold only the ids gathered before the failure.
                PTLogSupp.WriteLogException(e);
                CustomControl.MessageBoxCst.ShowDlgException("BralaVel", e);
                return eStato.Ex_ImportCodaPrimo;
            }
            return eStato.SUCCESS;
        }
    
        /// <summary>
        /// Reads one company row from ANA_AZIENDE over OleDb. It then either inserts that row into
        /// the application's company store or updates the stored record with the same external id.
        /// EMPTY_ROWS means there is no such row, and INVALID_COUNT means more than one; both are
        /// decided before anything is written.
        /// </summary>
        public eStato ImportAziendaFromPrimo(string csIdAzPrimo)
        {
            if (CConn == null || CConn.State != ConnectionState.Open)
                return eStato.INVALID_CONNECTION;

            // The assertion stops debug builds on an empty id; release builds fall through to the
            // INVALID_PARAMETER return.
            Debug.Assert(!String.IsNullOrEmpty(csIdAzPrimo));
            if (String.IsNullOrEmpty(csIdAzPrimo))
                return eStato.INVALID_PARAMETER;

            string csSql = "SELECT * FROM ANA_AZIENDE WHERE ( AZCODAZI = ?)";

            OleDbCommand cSelectAzienda = new OleDbCommand(csSql, CConn);
            // OleDb binds "?" placeholders by position, so the name given here plays no part; only
            // the order of AddWithValue calls matters.
            cSelectAzienda.Parameters.AddWithValue("?", csIdAzPrimo);
            eStato cStatoRes = eStato.SUCCESS;
            try
            {
                OleDbDataReader cDataReader = cSelectAzienda.ExecuteReader();

                if (!cDataReader.HasRows)
                {
                    cDataReader.Close();
                    cSelectAzienda.Dispose();
                    return eStato.EMPTY_ROWS;
                }

                string csIdAz = String.Empty;
                string csUsr = String.Empty;
                string csPsw = String.Empty;
                string csMitten = String.Empty;
                string csRagSoc = String.Empty;

                string csDefNotifyEmail1 = String.Empty;
                string csDefNotifyEmail2 = String.Empty;

                string csMailPswAut = String.Empty;
                string csMailUsrAut = String.Empty;
                string csMailSmtp = String.Empty;
                string csMailPorta = String.Empty;
                string csMailMitten = String.Empty;
                string csMailIndMitt = String.Empty;


                bool bAbilSmtp = false;
                bool bCallVer = false;
                bool bAbilitEmail = false;
                bool bAbilitSSL = false;
                
                int iCount = 0;
                
                // With several rows each one would overwrite the locals, but the count check after
                // the loop rejects that case, so only a single row is ever written.
                while (cDataReader.Read())
                {
                    csIdAz = ValidateString(cDataReader["AZCODAZI"]);
                    csUsr = ValidateString(cDataReader["AZSMSUSR"]);
                    csPsw = ValidateString(cDataReader["AZSMSPSW"]);
                    csMitten = ValidateString(cDataReader["AZSMSMIT"]);
                    csRagSoc = ValidateString(cDataReader["AZRAGAZI"]);

                    bAbilSmtp = ValidateBool(cDataReader["AZSMSABILIT"]);
                    bCallVer = ValidateBool(cDataReader["AZSMSCREEST"]);
                    
                    csDefNotifyEmail1 = ValidateString(cDataReader["AZSMSEMAILNOTIF1"]);
                    csDefNotifyEmail2 = ValidateString(cDataReader["AZSMSEMAILNOTIF2"]);

                    //PARAMETRI EMAIL!
                    csMailMitten = ValidateString(cDataReader["AZMAILMITTEN"]);
                    csMailIndMitt = ValidateString(cDataReader["AZMAILINDMITT"]);
                    csMailSmtp = ValidateString(cDataReader["AZMAILSMTP"]);
                    csMailPorta = ValidateString(cDataReader["AZMAILPORTA"]);
                    bAbilitEmail = ValidateBool(cDataReader["AZMAILAUTENT"]);
                    bAbilitSSL = ValidateBool(cDataReader["AZSSL"]);

                    // The authentication user and password are read only when AZMAILAUTENT is
                    // true. Otherwise they stay empty strings and are stored that way.
                    if (bAbilitEmail)
                    {
                        csMailUsrAut = ValidateString(cDataReader["AZMAILUSRAUT"]);
                        csMailPswAut = ValidateString(cDataReader["AZMAILPSWAUT"]);
                    }

                    iCount++;
                }
                // The reader is closed before the company manager is called, so the connection is
                // free if that call needs it.
                cDataReader.Close();
                cSelectAzienda.Dispose();
                // A count of zero cannot reach this point because HasRows already returned
                // EMPTY_ROWS.
                if (iCount > 1)
                    return eStato.INVALID_COUNT;

                CPTAzienda AziendaIn; 
                // Any status other than SUCCESS from the lookup, not only NO_ITEM_FOUND, leads to
                // an insert.
                cStatoRes = CPTAziendaMngr.GetAziendaByIdPrimo(csIdAzPrimo, out AziendaIn);
                if (cStatoRes != eStato.SUCCESS)
                {
                    cStatoRes = CPTAziendaMngr.InsertAzienda(csRagSoc, csMitten, csUsr,
                                                            csPsw, csIdAz, bCallVer, bAbilSmtp,
                                                            csDefNotifyEmail1, csDefNotifyEmail2, csMailPswAut
                                                            , csMailUsrAut, 
                                                            //parametri email
                                                            csMailSmtp, csMailPorta, csMailMitten, csMailIndMitt,
                                                            bAbilitEmail, bAbilitSSL);

                    // An insert failure is reported as INSERT_AZIENDA_FAILED, while an update
                    // failure below returns the manager's own status.
                    if (cStatoRes != eStato.SUCCESS)
                        return eStato.INSERT_AZIENDA_FAILED;
                }
                else
                {
                    // The update keys on the stored record's NID and rewrites every field read
                    // above, the email settings included.
                    cStatoRes = CPTAziendaMngr.UpdateAziendaById(AziendaIn.NID, csRagSoc, csMitten, csUsr, csPsw,
                                                     csIdAz, bCallVer, bAbilSmtp, csDefNotifyEmail1, csDefNotifyEmail2, csMailPswAut
                                                    , csMailUsrAut, 
                            //parametri email
                                                    csMailSmtp, csMailPorta, csMailMitten, csMailIndMitt,
                                                    bAbilitEmail, bAbilitSSL);
                    if (cStatoRes != eStato.SUCCESS)
                        return cStatoRes;

                }
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                return eStato.Ex_ImportAziendaFromPrimo;
            }
            return eStato.SUCCESS;
        }
        /// <summary>
        /// SqlClient twin of ImportAziendaFromPrimo with a named parameter; its checks, their order
        /// and its return values match.
        /// </summary>
        public eStato ImportAziendaFromPrimo_SQL(string csIdAzPrimo)
        {
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return eStato.INVALID_CONNECTION;

            Debug.Assert(!String.IsNullOrEmpty(csIdAzPrimo));
            if (String.IsNullOrEmpty(csIdAzPrimo))
                return eStato.INVALID_PARAMETER;

            string csSql = "SELECT * FROM ANA_AZIENDE WHERE ( AZCODAZI = @IdAzPrimo)";
            SqlCommand cSelectAzienda = new SqlCommand(csSql, CConnSQL);
            // SqlClient binds by name, so "@IdAzPrimo" must match the placeholder in the query
            // text exactly.
            cSelectAzienda.Parameters.AddWithValue("@IdAzPrimo", csIdAzPrimo);
            eStato cStatoRes = eStato.SUCCESS;
            try
            {
                SqlDataReader cDataReader = cSelectAzienda.ExecuteReader();

                if (!cDataReader.HasRows)
                {
                    cDataReader.Dispose();
                    cSelectAzienda.Dispose();
                    return eStato.EMPTY_ROWS;
                }
                string csIdAz = String.Empty;
                string csUsr = String.Empty;
                string csPsw = String.Empty;
                string csMitten = String.Empty;
                string csRagSoc = String.Empty;

                string csDefNotifyEmail1 = String.Empty;
                string csDefNotifyEmail2 = String.Empty;

                string csMailPswAut = String.Empty;
                string csMailUsrAut = String.Empty;
                string csMailSmtp = String.Empty;
                string csMailPorta = String.Empty;
                string csMailMitten = String.Empty;
                string csMailIndMitt = String.Empty;

                bool bAbilSmtp = false;
                bool bCallVer = false;
                bool bAbilitEmail = false;
                bool bAbilitSSL = false;

                int iCount = 0;

                while (cDataReader.Read())
                {
                    csIdAz = ValidateString(cDataReader["AZCODAZI"]);
                    csUsr = ValidateString(cDataReader["AZSMSUSR"]);
                    csPsw = ValidateString(cDataReader["AZSMSPSW"]);
                    csMitten = ValidateString(cDataReader["AZSMSMIT"]);
                    csRagSoc = ValidateString(cDataReader["AZRAGAZI"]);

                    bAbilSmtp = ValidateBool(cDataReader["AZSMSABILIT"]);
                    bCallVer = ValidateBool(cDataReader["AZSMSCREEST"]);

                    csDefNotifyEmail1 = ValidateString(cDataReader["AZSMSEMAILNOTIF1"]);
                    csDefNotifyEmail2 = ValidateString(cDataReader["AZSMSEMAILNOTIF2"]);

                    //PARAMETRI EMAIL!
                    csMailMitten = ValidateString(cDataReader["AZMAILMITTEN"]);
                    csMailIndMitt = ValidateString(cDataReader["AZMAILINDMITT"]);
                    csMailSmtp = ValidateString(cDataReader["AZMAILSMTP"]);
                    csMailPorta = ValidateString(cDataReader["AZMAILPORTA"]);
                    bAbilitEmail = ValidateBool(cDataReader["AZMAILAUTENT"]);
                    bAbilitSSL = ValidateBool(cDataReader["AZSSL"]);

                    if (bAbilitEmail)
                    {
                        csMailUsrAut = ValidateString(cDataReader["AZMAILUSRAUT"]);
                        csMailPswAut = ValidateString(cDataReader["AZMAILPSWAUT"]);
                    }

                    iCount++;
                }
                cDataReader.Dispose();
                cSelectAzienda.Dispose();

                // As in the OleDb version, more than one row returns INVALID_COUNT before any
                // insert or update.
                if (iCount > 1)
                    return eStato.INVALID_COUNT;

                CPTAzienda AziendaIn;
                cStatoRes = CPTAziendaMngr.GetAziendaByIdPrimo(csIdAzPrimo, out AziendaIn);
                if (cStatoRes != eStato.SUCCESS)
                {
                    cStatoRes = CPTAziendaMngr.InsertAzienda(csRagSoc, csMitten, csUsr,
                                                            csPsw, csIdAz, bCallVer, bAbilSmtp,
                                                            csDefNotifyEmail1, csDefNotifyEmail2, csMailPswAut
                                                            , csMailUsrAut,
                                                            //parametri email
                                                            csMailSmtp, csMailPorta, csMailMitten, csMailIndMitt,
                                                            bAbilitEmail, bAbilitSSL);

                    if (cStatoRes != eStato.SUCCESS)
                        return eStato.INSERT_AZIENDA_FAILED;
                }
                else
                {
                    cStatoRes = CPTAziendaMngr.UpdateAziendaById(AziendaIn.NID, csRagSoc, csMitten, csUsr, csPsw,
                                                     csIdAz, bCallVer, bAbilSmtp, csDefNotifyEmail1, csDefNotifyEmail2, csMailPswAut
                                                    , csMailUsrAut,
                            //parametri email
                                                     csMailSmtp, csMailPorta, csMailMitten, csMailIndMitt,
                                                    bAbilitEmail, bAbilitSSL);
                    if (cStatoRes != eStato.SUCCESS)
                        return cStatoRes;

                }
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                return eStato.Ex_ImportAziendaFromPrimo;
            }
            return eStato.SUCCESS;
        }
        /// <summary>
        /// Copies the SMS queue over OleDb into CPTInviiMngr as waiting entries and deletes each
        /// copied row. Ids whose delete failed come back in cListSmsFailedDelete. ImportComUnica
        /// must succeed first, and the current company it sets must allow sending; otherwise
        /// AZIENDA_NON_ABILITATA_INVIO is returned and nothing is copied.
        /// </summary>
        public eStato ImportCodaSmsPrimo(out List<string> cListSmsFailedDelete)
        {
            cListSmsFailedDelete = new List<string>();

            try
            {
                if (CConn == null || CConn.State != ConnectionState.Open)
                    return eStato.INVALID_CONNECTION;

                eStato cStatoRes = eStato.SUCCESS;
                CPTTblComUnica CComUnica = null;

                cStatoRes = this.ImportComUnica(ref CComUnica);

                if (cStatoRes == eStato.INVALID_PARAMETER)
                    return cStatoRes;
                else if (cStatoRes != eStato.SUCCESS)
                    return eStato.IMPORT_FROM_COMUNICA_FAILED;

                // The sending check applies to the company named in the control row, not to the
                // companies of the individual queue rows.
                if (!App.g_cDoc.CAziendaCorrente.BAbilitSendSems)
                    return eStato.AZIENDA_NON_ABILITATA_INVIO;

                // Ordering by the company column groups the rows per company, so the lookup below
                // runs once per group: ids A, A, B trigger lookups for A and B only.
                string csSql = "SELECT * FROM " + TABLE_CODA_PRIMO + " ORDER BY " + CODA_IDAZ;

                OleDbCommand cSelectCom = new OleDbCommand(csSql, CConn);
                OleDbDataReader cDataReader = cSelectCom.ExecuteReader();

                if (!cDataReader.HasRows)
                {
                    cDataReader.Close();
                    cSelectCom.Dispose();
                    return eStato.EMPTY_ROWS;
                }

                // Starts empty, so a first row with a non-empty company id triggers the lookup,
                // while rows whose id is empty never do.
                string csIdAziendaPrec = String.Empty;
                
                //Tutto quello che serve
                string cCsIdAzienda;

                string cCsIdSmsCoda;
                string cCsNumCell;
                string cCsTipoSms;
                string cCsCodcliente;
                string cCsDesccli;
                string cCsCorasms;
                string cCsTimeStamp;
                string cCsTestoSms;
                string cCsIdInvio;


                while (cDataReader.Read())
                {
                    cCsIdAzienda = ValidateString(cDataReader[CODA_IDAZ]);

                    if (csIdAziendaPrec != cCsIdAzienda)
                    {
                        csIdAziendaPrec = cCsIdAzienda;

                        CPTAzienda cAzienda = null;
                        cStatoRes = CPTAziendaMngr.GetAziendaByIdPrimo(cCsIdAzienda, out cAzienda);
                        // A company that is not stored yet is imported. If that import fails, the
                        // reader is closed and the status returned, leaving any unread rows in the
                        // queue.
                        if (cStatoRes == eStato.NO_ITEM_FOUND)
                        {
                            cStatoRes = this.ImportAziendaFromPrimo(cCsIdAzienda);
                            if (cStatoRes != eStato.SUCCESS)
                            {
                                cDataReader.Close();
                                return cStatoRes;
                            }
                        }

                        if (cStatoRes != eStato.NO_ITEM_FOUND && cStatoRes != eStato.SUCCESS)
                        {
                            cDataReader.Close();
                            return cStatoRes;
                        }
                    }

                    cCsIdSmsCoda = ValidateString(cDataReader[CODA_IDSMS]);
                    cCsNumCell = ValidateString(cDataReader[CODA_NUMCELL]);
                    cCsTipoSms = ValidateString(cDataReader[CODA_TIPSMS]);
                    cCsCodcliente = ValidateString(cDataReader[CODA_CODCLI]);
                    cCsDesccli = ValidateString(cDataReader[CODA_DESCLI]);
                    cCsCorasms = ValidateString(cDataReader[CODA_CORASMS]);
                    cCsTimeStamp = ValidateString(cDataReader[CODA_CDATSMS]);
                    cCsTestoSms = ValidateString(cDataReader[CODA_TESTO]);
                    cCsIdInvio = ValidateString(cDataReader[CODA_SCIDINVIO]);

                    // Double quotes in the text are replaced with single quotes before storage, so
                    // say "hi" becomes say 'hi'.
                    string cCsTestoTrasformato = cCsTestoSms.Replace("\"", "'");
                    // 0 and CPTInvii.eStato.InAttesa are fixed arguments for every new entry; the
                    // remaining arguments come from the row.
                    cStatoRes = CPTInviiMngr.InsertInvio(cCsNumCell, cCsIdSmsCoda, cCsCodcliente, 0, cCsIdAzienda,
                                                            cCsTimeStamp, cCsCorasms, cCsTipoSms, cCsDesccli,
                                                            CPTInvii.eStato.InAttesa, cCsTestoTrasformato, cCsIdInvio);
                    // A failed insert does nothing: the row stays in the queue and its id is not
                    // added to any list.
                    if (cStatoRes != eStato.SUCCESS)
                    {
                    }
                    else
                    {
                        // DeleteSmsFromCodaById picks its connection from App.g_cDoc.CsDBType, not
                        // from the connection this method reads with.
                        cStatoRes = this.DeleteSmsFromCodaById(cCsIdSmsCoda, App.g_cDoc.CsDBType);
                        if (cStatoRes != eStato.SUCCESS)
                            cListSmsFailedDelete.Add(cCsIdSmsCoda);
                    }
                }
                cDataReader.Close();
                cSelectCom.Dispose();

            }
            catch (Exception e)
            {
                // The connection state is logged on its own line, so a dropped connection can be
                // told apart in the log.
                if (CConn == null || CConn.State != ConnectionState.Open)
                    PTLogSupp.WriteLogInfo("Errore: la connessione al db chiusa");

                PTLogSupp.WriteLogException(e);
                CustomControl.MessageBoxCst.ShowDlgException("BralaVel", e);
                return eStato.Ex_ImportCodaPrimo;
            }
            return eStato.SUCCESS;
        }
        /// <summary>
        /// SqlClient version of ImportCodaSmsPrimo. Rows are loaded into a DataTable first, so the
        /// connection is free for the delete commands issued inside the loop.
        /// </summary>
        public eStato ImportCodaSmsPrimo_SQL(out List<string> cListSmsFailedDelete)
        {
            cListSmsFailedDelete = new List<string>();

            try
            {
                if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                    return eStato.INVALID_CONNECTION;

                eStato cStatoRes = eStato.SUCCESS;
                CPTTblComUnica CComUnica = null;

                cStatoRes = this.ImportComUnica_SQL(ref CComUnica);

                if (cStatoRes == eStato.INVALID_PARAMETER)
                    return cStatoRes;
                else if (cStatoRes != eStato.SUCCESS)
                    return eStato.IMPORT_FROM_COMUNICA_FAILED;

                if (!App.g_cDoc.CAziendaCorrente.BAbilitSendSems)
                    return eStato.AZIENDA_NON_ABILITATA_INVIO;

                string csSql = "SELECT * FROM " + TABLE_CODA_PRIMO + " ORDER BY " + CODA_IDAZ;

                SqlCommand cSelectCom = new SqlCommand(csSql, CConnSQL);

                DataTable ctblAllSms = new DataTable("AllSms");
                SqlDataAdapter sqlAdap = new SqlDataAdapter(csSql, CConnSQL);
                // Fill opens and reads the whole queue in one step; later changes to the table
                // during the loop are not seen in this run.
                sqlAdap.Fill(ctblAllSms);
                sqlAdap.Dispose();

                if (ctblAllSms.Rows.Count == 0)
                {
                    cSelectCom.Dispose();
                    return eStato.EMPTY_ROWS;
                }
                    

                string csIdAziendaPrec = String.Empty;

                //Tutto quello che serve
                string cCsIdAzienda;

                string cCsIdSmsCoda;
                string cCsNumCell;
                string cCsTipoSms;
                string cCsCodcliente;
                string cCsDesccli;
                string cCsCorasms;
                string cCsTimeStamp;
                string cCsTestoSms;
                string cCsIdInvio;


                foreach (DataRow chRecord in ctblAllSms.Rows)
                {
                    cCsIdAzienda = ValidateString(chRecord[CODA_IDAZ]);

                    if (csIdAziendaPrec != cCsIdAzienda)
                    {
                        csIdAziendaPrec = cCsIdAzienda;

                        CPTAzienda cAzienda = null;
                        cStatoRes = CPTAziendaMngr.GetAziendaByIdPrimo(cCsIdAzienda, out cAzienda);
                        if (cStatoRes == eStato.NO_ITEM_FOUND)
                        {
                            // An import failure returns at once; rows not yet processed stay in
                            // the queue for the next call.
                            cStatoRes = this.ImportAziendaFromPrimo_SQL(cCsIdAzienda);
                            if (cStatoRes != eStato.SUCCESS)
                                return cStatoRes;
                        }

                        if (cStatoRes != eStato.NO_ITEM_FOUND && cStatoRes != eStato.SUCCESS)
                            return cStatoRes;
                    }

                    cCsIdSmsCoda = ValidateString(chRecord[CODA_IDSMS]);
                    cCsNumCell = ValidateString(chRecord[CODA_NUMCELL]);
                    cCsTipoSms = ValidateString(chRecord[CODA_TIPSMS]);
                    cCsCodcliente = ValidateString(chRecord[CODA_CODCLI]);
                    cCsDesccli = ValidateString(chRecord[CODA_DESCLI]);
                    cCsCorasms = ValidateString(chRecord[CODA_CORASMS]);
                    cCsTimeStamp = ValidateString(chRecord[CODA_CDATSMS]);
                    cCsTestoSms = ValidateString(chRecord[CODA_TESTO]);
                    cCsIdInvio = ValidateString(chRecord[CODA_SCIDINVIO]);

                    // Same quote replacement as the OleDb version, so text stored from either path
                    // matches.
                    string cCsTestoTrasformato = cCsTestoSms.Replace("\"", "'");

                    cSelectCom.Dispose();
                    cStatoRes = CPTInviiMngr.InsertInvio(cCsNumCell, cCsIdSmsCoda, cCsCodcliente, 0, cCsIdAzienda,
                                                            cCsTimeStamp, cCsCorasms, cCsTipoSms, cCsDesccli,
                                                            CPTInvii.eStato.InAttesa, cCsTestoTrasformato, cCsIdInvio);
                    if (cStatoRes != eStato.SUCCESS)
                    {
                    }
                    else
                    {
                        cStatoRes = this.DeleteSmsFromCodaById(cCsIdSmsCoda, App.g_cDoc.CsDBType);
                        if (cStatoRes != eStato.SUCCESS)
                            cListSmsFailedDelete.Add(cCsIdSmsCoda);
                    }
                }
                ctblAllSms.Dispose();
                cSelectCom.Dispose();
            }
            catch (Exception e)
            {
                if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                    PTLogSupp.WriteLogInfo("Errore: la connessione al db chiusa");

                PTLogSupp.WriteLogException(e);
                CustomControl.MessageBoxCst.ShowDlgException("BralaVel", e);
                return eStato.Ex_ImportCodaPrimo;
            }
            return eStato.SUCCESS;
        }
 
        /// <summary>
        /// Returns true without reopening when the OleDb connection is already open. Otherwise it
        /// builds a new OleDbConnection from App.g_cDoc.CsConnString, replacing the old object, and
        /// opens it.
        /// </summary>
        public bool OpenMsAccConnection()
        {
            bool cbRes = false;
            if (CConn != null && CConn.State == ConnectionState.Open)
                return true;

            try
            {
                CConn = new OleDbConnection(App.g_cDoc.CsConnString);
                CConn.Open();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di connessione al database di Primo: " + e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        /// <summary>
        /// Same rule for SqlClient. Both Open methods read the same CsConnString, so its content
        /// must suit whichever provider CsDBType selects.
        /// </summary>
        public bool OpenMsSQLConnection()
        {
            bool cbRes = false;
            if (CConnSQL != null && CConnSQL.State == ConnectionState.Open)
                return true;

            try
            {
                CConnSQL = new SqlConnection(App.g_cDoc.CsConnString);
                CConnSQL.Open();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di connessione al database di Primo: " + e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }
        

        /// <summary>
        /// Returns false both on an error and when the connection is null or not open, so false
        /// alone does not mean the close failed.
        /// </summary>
        public bool CloseMsAccConnection()
        {
            bool cbRes = false;
            if (CConn == null || CConn.State != ConnectionState.Open)
                return cbRes;

            try
            {
                CConn.Close();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + e.StackTrace);
                cbRes = false;
            }
            return cbRes;
        }

        /// <summary>
        /// SqlClient twin with the same return rules; ImportComUnica_SQL reaches it through
        /// App.g_cDbMngr before shutting down.
        /// </summary>
        public bool CloseMsSQLConnection()
        {
            bool cbRes = false;
            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return cbRes;

            try
            {
                CConnSQL.Close();
                cbRes = true;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + e.StackTrace);
                cbRes = false;
            }
            return cbRes;

        }

        /// <summary>
        /// Deletes one SMS queue row by id over the connection csTipo selects ("0" for OleDb,
        /// anything else SqlClient). The connection is checked before the id, so a closed
        /// connection is reported even when the id is also empty.
        /// </summary>
        public eStato DeleteSmsFromCodaById(string csIdSms, string csTipo)
        {
            eStato cStatoRes = eStato.SUCCESS;
            if (csTipo == "0")
            {
                if (CConn == null || CConn.State != ConnectionState.Open)
                    return eStato.INVALID_CONNECTION;
            }
            else
            {
                if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                    return eStato.INVALID_CONNECTION;
            }
            

            if (String.IsNullOrEmpty(csIdSms))
                return eStato.INVALID_PARAMETER;

            // The placeholder is appended per provider: "?" for OleDb, which binds by position,
            // and "@IdSms" for SqlClient, which binds by name.
            string csSql = "DELETE FROM " + TABLE_CODA_PRIMO + " WHERE " + CODA_IDSMS + " = ";

            try
            {
                int iRowsAffected = 0;
                if (csTipo == "0")
                {
                    OleDbCommand cDeleteCommand = new OleDbCommand(csSql + "?", CConn);
                    cDeleteCommand.Parameters.AddWithValue("?", csIdSms);
                    iRowsAffected = cDeleteCommand.ExecuteNonQuery();
                    cDeleteCommand.Dispose();
                }
                else
                {
                    SqlCommand cDeleteCommand = new SqlCommand(csSql + "@IdSms", CConnSQL);
                    cDeleteCommand.Parameters.AddWithValue("@IdSms", csIdSms);
                    iRowsAffected = cDeleteCommand.ExecuteNonQuery();
                    cDeleteCommand.Dispose();
                }
                
                // Exactly one affected row counts as success. No match gives EMPTY_ROWS, and so do
                // several matches, even though those rows are already gone.
                if (iRowsAffected != 1)
                    return eStato.EMPTY_ROWS;

                cStatoRes = eStato.SUCCESS;
            }
            catch (Exception e)
            {
                // Failures are only logged, with no dialog; both import methods then add the id to
                // their failed-delete list.
                PTLogSupp.WriteLogException(e);
                return eStato.EX_SMS_DELETE_FAILED;
            }
            return cStatoRes;
        }

        /// <summary>
        /// Deletes one email queue row by numeric id over OleDb. The id is trimmed and parsed, so "
        /// 42 " deletes the row whose ECSERIAL is 42, and text such as "4a" returns
        /// INVALID_PARAMETER without touching the database.
        /// </summary>
        public eStato DeleteEmailFromCodaById(string csIdEmail)
        {
            eStato cStatoRes = eStato.SUCCESS;

            if (CConn == null || CConn.State != ConnectionState.Open)
                return eStato.INVALID_CONNECTION;

            if (String.IsNullOrEmpty(csIdEmail))
                return eStato.INVALID_PARAMETER;

            long nIdEmail;
            if (!long.TryParse(csIdEmail.Trim(), out nIdEmail))
                return eStato.INVALID_PARAMETER;

            // Only the parsed number is written into the statement text, never the original
            // string.
            string csSql = "DELETE FROM " + TABLE_CODA_EMAIL_PRIMO + " WHERE " +
                                    "ECSERIAL = " + Convert.ToString(nIdEmail);

            OleDbCommand cDeleteCommand = new OleDbCommand(csSql, CConn);
            try
            {
                int iRowsAffected = cDeleteCommand.ExecuteNonQuery();
                // As with SMS deletes, anything other than exactly one affected row returns
                // EMPTY_ROWS, and ImportEmail then lists the id among its failed deletes.
                if (iRowsAffected != 1)
                    return eStato.EMPTY_ROWS;

                cStatoRes = eStato.SUCCESS;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                return eStato.EX_EMAIL_DELETE_FAILED;
            }
            return cStatoRes;
        }
        /// <summary>
        /// SqlClient twin called by ImportEmail when CsDBType is not "0"; its parsing and return
        /// rules match DeleteEmailFromCodaById.
        /// </summary>
        public eStato DeleteEmailFromCodaById_SQL(string csIdEmail)
        {
            eStato cStatoRes = eStato.SUCCESS;

            if (CConnSQL == null || CConnSQL.State != ConnectionState.Open)
                return eStato.INVALID_CONNECTION;

            if (String.IsNullOrEmpty(csIdEmail))
                return eStato.INVALID_PARAMETER;

            long nIdEmail;
            if (!long.TryParse(csIdEmail.Trim(), out nIdEmail))
                return eStato.INVALID_PARAMETER;

            string csSql = "DELETE FROM " + TABLE_CODA_EMAIL_PRIMO + " WHERE " +
                                    "ECSERIAL = " + Convert.ToString(nIdEmail);

            SqlCommand cDeleteCommand = new SqlCommand(csSql, CConnSQL);
            try
            {
                int iRowsAffected = cDeleteCommand.ExecuteNonQuery();
                if (iRowsAffected != 1)
                    return eStato.EMPTY_ROWS;

                cStatoRes = eStato.SUCCESS;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                return eStato.EX_EMAIL_DELETE_FAILED;
            }
            return cStatoRes;
        }
        #endregion



    }
}
