/*
 * Stores and reads SMS log entries in the tblLog table, and turns SMS delivery statuses and
 * internal outcome codes into Italian messages for the user. Each data method runs the same
 * sequence on a new CPTDatabase: InitDb, OpenDbConnection, build the SQL text by concatenation
 * with EscapeSql on string values, execute it, then CloseDbConnection. Results go back as eStato
 * codes, and rows come back through ref parameters as CPTLog objects. An exception inside a method
 * is written with PTLogSupp.WriteLogException, shown in a MessageBox and mapped to an eStato code
 * specific to that method. The only shared state is the static internal status behind
 * CStatoBralaVel.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using BralaVel.DbWrapper;
using BralaVel.Utility;

namespace BralaVel.DbMngr
{
    using SMStrend;
    using System.Windows;
    using BralaVel.Status;
    using BralaVel.Class;
    using BralaVel.Support;

    /// <summary>
    /// Static, so every caller shares the same column names and internal status; no connection or
    /// instance state is kept between calls.
    /// </summary>
    public static class CPTLogMngr
    {
        /// <summary>
        /// Internal outcome codes for a send; GetCustomMsgByCustomStatus turns each one into user
        /// text.
        /// </summary>
        public enum eStatoInterno
        {
            SMS_SENT_OK,                        // Messaggio inviato
            SMS_SENT_POST_OK,                   // Messaggio programmato o accodato per invio
            SMS_NO_CREDIT,                      // Messaggio fallito in mancanza di credito
            SMS_FAILED_MAX_TENT,                // Messaggio fallito a seguito del massimo numero di tentativi
            UNKNOWN,                            // Sconosciuto
            SMS_MULTIPLE_NOT_COMPLETE           // Invio multiplo non completato

        }

        /// <summary>
        /// Table and column names are concatenated into every SQL string below; they are static but
        /// not readonly, so a change at run time affects every later query.
        /// </summary>
        public static string TABLE_NAME = "tblLog";
        public static string FLD_ID = "tblLog_ID";
        public static string FLD_MSG = "tblLog_csMsg";
        public static string FLD_TYPE = "tblLog_csType";
        public static string FLD_ID_INVII = "tblLog_nIdInvii";
        /// <summary>
        /// Shared by the whole process. It starts as SMS_SENT_OK until something sets
        /// CStatoBralaVel.
        /// </summary>
        private static eStatoInterno m_cStatoBralaVel = eStatoInterno.SMS_SENT_OK;

        //---------------------------------------------------------------------
        //  Raddoppia le virgolette per inserire il valore nella query

        private static string EscapeSql(string csValue)
        {
            // The SQL below wraps string values in double quotes, so each embedded double quote is
            // doubled, turning a"b into a""b. A null input stays null and concatenates as an empty
            // string.
            return csValue == null ? null : csValue.Replace("\"", "\"\"");
        }

         //---------------------------------------------------------------------
    //  Inserimento in tabella Log messaggio da SMS Trend

        public static eStato InsertLog ( string  csMsg,
                                         int     nIdInvio,
                                         string  csType )
        {
            try
            {
                // Each check asserts in debug builds and also returns INVALID_PARAMETER, so
                // release builds reject a send id of zero or less and an empty message before
                // touching the database; csType is not checked.
                Debug.Assert(nIdInvio > 0);
                if (nIdInvio <= 0)
                    return eStato.INVALID_PARAMETER;

                Debug.Assert(!String.IsNullOrEmpty(csMsg));
                if (String.IsNullOrEmpty(csMsg))
                    return eStato.INVALID_PARAMETER;

                // InitDb must succeed before OpenDbConnection, because opening needs the
                // SQLiteBase handle that InitDb creates only when the database file exists.
                CPTDatabase  oDb = new CPTDatabase();
                bool        bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;
                
                //  Apro la connessione al database
                bRes = oDb.OpenDbConnection();
                if (bRes == false)
                    return eStato.INVALID_CONNECTION;

                // creo la stringa del comando
                string csCommand = "INSERT INTO " + TABLE_NAME +
                                    " (" + FLD_MSG + "," +
                                        FLD_ID_INVII + "," +
                                        FLD_TYPE + ")  " +
                                    "VALUES ( \"" + EscapeSql(csMsg) + "\"," +
                                        Convert.ToString(nIdInvio) + ",\"" +
                                        EscapeSql(csType) + "\")";

                // eseguo il comando
                oDb.ExecuteNonQuery(csCommand);
                
                // chiudo la connessione
                oDb.CloseDbConnection();

                // CPTDatabase.ExecuteNonQuery catches and shows its own errors instead of
                // throwing, so reaching this line means the connection opened, not that a row was
                // necessarily added.
                return eStato.SUCCESS;

            }
            catch (Exception ex)
            {
                // Logged first, then shown in a modal box; the return code separates an exception
                // here from the validation and connection codes above.
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase inserimento in archivio: " + ex.Message);
                return eStato.EX_INSERT_LOG;
            }
        }

        //---------------------------------------------------------------------
        //  Aggiorna la voce di Log con l'id nId

        public static eStato UpdateLogById( int     nId,
                                            string  csMsg,
                                            int     nIdInvio,
                                            string csType)
        {
            try
            {

                // nId picks the row, while nIdInvio and csMsg are the new values; all three are
                // checked as in InsertLog before any database work.
                Debug.Assert(nId > 0);
                if (nId <= 0)
                    return eStato.INVALID_PARAMETER;

                Debug.Assert(nIdInvio > 0);
                if (nIdInvio <= 0)
                    return eStato.INVALID_PARAMETER;

                Debug.Assert(!String.IsNullOrEmpty(csMsg));
                if (String.IsNullOrEmpty(csMsg))
                    return eStato.INVALID_PARAMETER;

                CPTDatabase oDb = new CPTDatabase();
                bool bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;

                //  Apro la connessione al database
                bRes = oDb.OpenDbConnection();
                if (bRes == false)
                    return eStato.INVALID_CONNECTION;

                // creo la stringa del comando
                string csCommand = "UPDATE " + TABLE_NAME +
                                    " SET " + FLD_MSG + " = \"" + EscapeSql(csMsg) + "\"," +  
                                    FLD_ID_INVII + " = " + Convert.ToString(nIdInvio) +
                                    " WHERE ( (" + FLD_ID + " = " + Convert.ToInt32(nId) + ") AND ( " +
                                    FLD_TYPE + " = \"" + EscapeSql(csType) + "\" ) )";

                // eseguo il comando
                oDb.ExecuteNonQuery(csCommand);
                

                // chiudo la connessione
                oDb.CloseDbConnection();

                // The WHERE clause matches both the row id and csType, and the type column is not
                // updated, so an id stored under another type leaves the table unchanged; zero
                // matching rows still return SUCCESS.
                return eStato.SUCCESS;

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase inserimento in archivio: " + ex.Message);
                return eStato.EX_UPD_LOG;
            }

        }

        //---------------------------------------------------------------------
        // Restituisci la voce di log con un determinato Id
        public static eStato GetLogById(int         nId,
                                        string      csType,
                                        ref CPTLog  cLog)
        {
            try
            {
                // Only nId is validated; csType goes into the filter as given, so a null type is
                // compared as an empty quoted string.
                Debug.Assert(nId > 0);
                if (nId <= 0)
                    return eStato.INVALID_PARAMETER;

                CPTDatabase oDb = new CPTDatabase();
                bool bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;

                bRes = oDb.OpenDbConnection();

                if (bRes == false)
                    return eStato.INVALID_CONNECTION;

                  // creo la stringa del comando
                string csCommand = "SELECT * FROM " + TABLE_NAME + "   WHERE ( (" + FLD_ID +
                                    " = " +  Convert.ToInt32(nId) + ") AND ( " +
                                    FLD_TYPE + " = \"" + EscapeSql(csType) + "\" ) ) " +
                                    "ORDER BY " + FLD_ID + " DESC";

                // eseguo il comando
                DataTable oTable = oDb.ExecuteQuery(csCommand);

                // verifico che la tabella sia ben definita
                if (oTable.Rows.Count != 1)
                {
                    // Any count but exactly one, whether none or several, ends here as
                    // NO_ITEM_FOUND, so the DESC ordering never chooses among duplicates; cLog
                    // keeps whatever the caller passed.
                    oDb.CloseDbConnection();
                    return eStato.NO_ITEM_FOUND;
                }
                    
                // riempo i dati
                DataRow kRow = oTable.Rows[0];

                // The caller's reference is replaced only on this path; each column is converted
                // through CPTSuppDb before assignment.
                cLog = new CPTLog();
                
                cLog.CsMsg      = CPTSuppDb.ValidateString( kRow[FLD_MSG] );
                cLog.CsType     = CPTSuppDb.ValidateString( kRow[FLD_TYPE] );
                cLog.NID        = CPTSuppDb.ValidateInt( kRow[FLD_ID] );
                cLog.NIDInvio   = CPTSuppDb.ValidateInt( kRow[FLD_ID_INVII] );

                // chiudo la connessione
                oDb.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                // Shows the bare exception text with the BralaVel caption and a stop icon, unlike
                // the insert, update and delete methods, which prefix an Italian description.
                MessageBox.Show(ex.Message,
                                "BralaVel",
                                MessageBoxButton.OK,
                                MessageBoxImage.Hand);
                
                return eStato.EX_GET_LOG_BY_ID;
            }
        }

        //---------------------------------------------------------------------
        //  Restituisci l'intera collection di CPTLog
        
        public static eStato GetListLog(ref List<CPTLog> cListLog)
        {
            try
            {
                // There are no parameters to check, so the method goes straight to the database
                // sequence and reads the whole table in ascending id order.
                CPTDatabase oDb = new CPTDatabase();
                bool bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;

                //  Apro la connessione al database
                bRes = oDb.OpenDbConnection();
                if (bRes == false)
                    return eStato.INVALID_CONNECTION;

                // creo la stringa del comando
                string csCommand = "SELECT * FROM " + TABLE_NAME + " ORDER BY " + FLD_ID + " ASC";

                // eseguo il comando
                DataTable oTable = oDb.ExecuteQuery(csCommand);

                // The list is replaced before the row count is checked, so on EMPTY_ROWS the
                // caller receives an empty list, while INVALID_DB and INVALID_CONNECTION leave the
                // caller's list untouched.
                cListLog = new List<CPTLog>();

                // verifico che la tabella sia ben definita
                if (oTable.Rows.Count == 0)
                {
                    oDb.CloseDbConnection();
                    return eStato.EMPTY_ROWS;
                }

                // riempo i dati
                CPTLog cLog;
                // Rows become CPTLog objects in query order; for stored ids 3, 7 and 12 the list
                // holds them at indexes 0, 1 and 2.
                foreach (DataRow kRow in oTable.Rows)
                {
                    cLog = new CPTLog();
                    cLog.CsMsg      = CPTSuppDb.ValidateString( kRow[FLD_MSG] );
                    cLog.CsType     = CPTSuppDb.ValidateString( kRow[FLD_TYPE] );
                    cLog.NID        = CPTSuppDb.ValidateInt( kRow[FLD_ID] );
                    cLog.NIDInvio   = CPTSuppDb.ValidateInt( kRow[FLD_ID_INVII] );

                    cListLog.Add(cLog);
                }

                // chiudo la connessione
                oDb.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show(ex.Message,
                                "BralaVel",
                                MessageBoxButton.OK,
                                MessageBoxImage.Hand);
                
                return eStato.EX_GET_LIST_LOG;
            }
        }

        //---------------------------------------------------------------------
        //  Restituisci l'intera collection di CPTLog dato un id di invio

        public static eStato GetListLogByIdInvio(ref List<CPTLog> cListLog,
                                                 int              nIdInvio,
                                                 string csType)
        {
            try
            {
                // Unlike InsertLog and DeleteLogByIdInvio, nIdInvio is not range-checked here; it
                // goes straight into the filter together with csType.
                CPTDatabase oDb = new CPTDatabase();
                bool bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;

                //  Apro la connessione al database
                bRes = oDb.OpenDbConnection();
                if (bRes == false)
                    return eStato.INVALID_CONNECTION;

                // creo la stringa del comando
                string csCommand = "SELECT * FROM " + TABLE_NAME + "  WHERE ( (" + FLD_ID_INVII +
                                    " = " +  Convert.ToInt32(nIdInvio) + ") AND ( " +
                                    FLD_TYPE + " = \"" + EscapeSql(csType) + "\" ) ) " +
                                    "ORDER BY " + FLD_ID + " ASC";

                // eseguo il comando
                DataTable oTable = oDb.ExecuteQuery(csCommand);

                // As in GetListLog, the list is replaced before the check for rows, so EMPTY_ROWS
                // hands back an empty list rather than the caller's previous one.
                cListLog = new List<CPTLog>();

                // verifico che la tabella sia ben definita
                if (oTable.Rows.Count == 0)
                {
                    oDb.CloseDbConnection();
                    return eStato.EMPTY_ROWS;
                }

                // riempo i dati
                CPTLog cLog;
                // Each row matching both the send id and the type is copied in ascending id order.
                foreach (DataRow kRow in oTable.Rows)
                {
                    cLog = new CPTLog();
                    cLog.CsMsg = CPTSuppDb.ValidateString(kRow[FLD_MSG]);
                    cLog.CsType = CPTSuppDb.ValidateString(kRow[FLD_TYPE]);
                    cLog.NID = CPTSuppDb.ValidateInt(kRow[FLD_ID]);
                    cLog.NIDInvio = CPTSuppDb.ValidateInt(kRow[FLD_ID_INVII]);

                    cListLog.Add(cLog);
                }

                // chiudo la connessione
                oDb.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show(ex.Message,
                                "BralaVel",
                                MessageBoxButton.OK,
                                MessageBoxImage.Hand);
                
                return eStato.EX_GET_LIST_LOG_BY_ID_INVIO;
            }
        }

        //---------------------------------------------------------------------
        //  Cancella le voci di log con un dato Id di invio
        public static eStato DeleteLogByIdInvio(int nIdInvio, string csType)
        {
            try
            {
                // Rejects a send id of zero or less before opening anything; csType is not
                // checked.
                Debug.Assert(nIdInvio > 0);
                if (nIdInvio <= 0)
                    return eStato.INVALID_PARAMETER;

                CPTDatabase oDb = new CPTDatabase();
                bool bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;

                bRes = oDb.OpenDbConnection();

                if (bRes == false)
                    return eStato.INVALID_CONNECTION;
  
                // creo la stringa del comando
                string csCommand = "DELETE FROM " + TABLE_NAME +
                                    "  WHERE ( (" + FLD_ID_INVII +" = " +
                                    Convert.ToInt32(nIdInvio) + ") AND ( " +
                                    FLD_TYPE + " = \"" + 
                                    EscapeSql(csType) + "\" ) )";

                // Removes every row that has both this send id and this type; rows of the same
                // send under another type stay in the table.
                oDb.ExecuteNonQuery(csCommand);
                
                // chiudo la connessione
                oDb.CloseDbConnection();

                return eStato.SUCCESS;

            }
            catch (Exception ex)
            {
                BralaVel.Utility.PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);
                return eStato.EX_DEL_LOG_BY_INVIO;
            }

        }

        //---------------------------------------------------------------------
        //  Cancella la voce di log con un dato Id

        public static eStato DeleteLogById( int nId)
        {
            try
            {

                // Ids of zero or less return INVALID_PARAMETER. The delete below filters on id
                // alone, not on type, so it removes the row whatever its type, unlike GetLogById
                // and UpdateLogById.
                Debug.Assert(nId > 0);
                if (nId <= 0)
                    return eStato.INVALID_PARAMETER;

                CPTDatabase oDb = new CPTDatabase();
                bool bRes = oDb.InitDb();

                if (bRes == false)
                    return eStato.INVALID_DB;

                //  Apro la connessione al database
                bRes = oDb.OpenDbConnection();
                if (bRes == false)
                    return eStato.INVALID_CONNECTION;

                // creo la stringa del comando
                string csCommand = "DELETE FROM " + TABLE_NAME +
                                   " WHERE " + FLD_ID + " = " + Convert.ToString(nId) ;

                // eseguo il comando
                oDb.ExecuteNonQuery(csCommand);

                // chiudo la connessione
                oDb.CloseDbConnection();

                // A missing id deletes nothing and still returns SUCCESS.
                return eStato.SUCCESS;

            }
            catch (Exception ex)
            {
                BralaVel.Utility.PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);
                return eStato.EX_DEL_LOG_BY_ID;
            }

        }


        //---------------------------------------------------------------------
        // Metodi comuni


        //---------------------------------------------------------------------
        //  Costruzione del messaggio in base al codice di stato
        
        public static string GetMsgByStatus( MessageStatus kStatus)
        {
            // Maps the delivery status in kStatus to an Italian line for the user; Unknown and any
            // value without a case give the same text, so the string alone cannot tell them apart.
            switch (kStatus.Status)
            {
                // Accepted is worded as queued for deferred sending, the same text
                // GetCustomMsgByCustomStatus uses for SMS_SENT_POST_OK.
                case MessageStatus.SMSStatus.Accepted:
                    return "Messaggio accodato per invio posticipato";

                case MessageStatus.SMSStatus.Sent:
                    return "Inviato";

                case MessageStatus.SMSStatus.Delivered:
                    return "Sms correttamente ricevuto";
                
                case MessageStatus.SMSStatus.Failed:
                    return "Errore in fase di invio";

                case MessageStatus.SMSStatus.TooLate:
                    return "Non sono state fornite informazioni sullo stato entro le 48 ore";

                case MessageStatus.SMSStatus.MaxThreadSessionLimitPerABDone:
                    return "Troppi sms per lo stesso destinatario";

                case MessageStatus.SMSStatus.MaxDailyLimitPerNetworkDone:
                    return "Troppi sms inviati nelle ultime 24 ore";

                case MessageStatus.SMSStatus.InvalidCellularNetworkPrefix:
                    return "Prefisso sms non valido o sconosciuto";

                case MessageStatus.SMSStatus.InvalidDestinationPhoneNumber:
                    return "Numero di telefono del destinatario non valido o sconosciuto";

                case MessageStatus.SMSStatus.Pending:
                    return "In attesa, non ancora inviato";

                case MessageStatus.SMSStatus.Unknown:
                    return "Stato sconosciuto";

                default:
                    return "Stato sconosciuto";
            }
        }


        //---------------------------------------------------------------------
        //  Accedi allo stato
        public static eStatoInterno CStatoBralaVel
        {
            // Reads and writes the process-wide status, so the last assignment from any caller is
            // what every later reader sees.
            get { return m_cStatoBralaVel; }
            set { m_cStatoBralaVel = value; }
        }

        //---------------------------------------------------------------------
        //  Restituisci il messaggio corrispondente al codice di stato

        public static string GetCustomMsgByCustomStatus(eStatoInterno eStatoInterno)
        {
            // Every eStatoInterno member has its own case; the default is reached only by values
            // cast from integers outside the enum.
            switch (eStatoInterno)
            {
                case eStatoInterno.SMS_SENT_OK:
                    return "Messaggio inviato";

                case eStatoInterno.SMS_SENT_POST_OK:
                    return "Messaggio accodato per invio posticipato";

                case eStatoInterno.SMS_NO_CREDIT:
                    return "Messaggio fallito per mancanza credito";

                case eStatoInterno.SMS_FAILED_MAX_TENT:
                    return "Messaggio fallito per max tentativi";

                case eStatoInterno.SMS_MULTIPLE_NOT_COMPLETE:
                    return "Messaggio multiplo non inviato completamente per mancanza credito";

                case eStatoInterno.UNKNOWN:
                    return "Stato sconosciuto";

                default:
                    return "Stato sconosciuto";
            }
        }

        /// <summary>
        /// Only SMS_MULTIPLE_NOT_COMPLETE gets specific text here; every other status, SMS_SENT_OK
        /// included, returns the unknown-status text, so this overload suits only incomplete
        /// multiple sends.
        /// </summary>
        public static string GetCustomMsgByCustomStatus(eStatoInterno eStatoInterno, CPTInvii cInvio)
        {
            switch (eStatoInterno)
            {
                case eStatoInterno.SMS_MULTIPLE_NOT_COMPLETE:
                    // cInvio is read only on this path, and its CsCell text is appended unchanged
                    // as the list of recipients reached.
                    string csText = cInvio.CsCell;

                    return "Messaggio multiplo non inviato completamente per mancanza credito. Destinatari Raggiunti: " + csText;

                default:
                    return "Stato sconosciuto";
            }
        }

        /// <summary>
        /// Same mapping as the two-argument overload, but the appended text is
        /// csMessaggiNonRaggiunti, naming the recipients not reached; other statuses again return
        /// the unknown-status text.
        /// </summary>
        public static string GetCustomMsgByCustomStatus(eStatoInterno eStatoInterno, CPTInvii cInvio, string csMessaggiNonRaggiunti)
        {
            switch (eStatoInterno)
            {
                case eStatoInterno.SMS_MULTIPLE_NOT_COMPLETE:

                    return "Messaggio multiplo non inviato completamente per mancanza credito. " +
                           "Destinatari non raggiunti: " + csMessaggiNonRaggiunti;

                default:
                    return "Stato sconosciuto";
            }
        }
    }
}
