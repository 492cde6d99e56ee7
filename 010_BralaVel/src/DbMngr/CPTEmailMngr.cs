/*
 * Stores and reads email records in the tblEmail table through static methods that each create a
 * fresh CPTDatabase, call InitDb and then OpenDbConnection, run one SQL statement built by string
 * concatenation, and close the connection before returning. No connection or other state is shared
 * between calls; the only shared state is the static table and column names. Results come back as
 * eStato codes rather than exceptions: failed parameter checks return INVALID_PARAMETER, setup
 * failures return INVALID_DB or INVALID_CONNECTION, and an exception inside a method is logged,
 * shown in a message box and turned into a fixed code for that method. The read methods map each
 * row into a CPTEmail with ValidateString and ValidateInt and hand results back through ref
 * parameters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Windows;
using BralaVel.Class;
using BralaVel.DbWrapper;
using BralaVel.Status;
using BralaVel.Support;
using BralaVel.Utility;

namespace BralaVel.DbMngr
{
    /// <summary>
    /// Being static, the class has no instance state, so its methods are independent and can be
    /// called in any order.
    /// </summary>
    public static class CPTEmailMngr
    {
        /// <summary>
        /// Prefix for every column name below. Static initializers run in textual order, so
        /// TABLE_NAME is set before the column fields read it. Assigning TABLE_NAME later at
        /// runtime changes the table named in the SQL but not the column names already built.
        /// </summary>
        public static string TABLE_NAME = "tblEmail";
        #region FLD NAME
        /// <summary>
        /// Each column name is the table name plus a suffix. For example, FLD_ID becomes
        /// "tblEmail_nID".
        /// </summary>
        public static string FLD_ID = TABLE_NAME + "_nID";
        public static string FLD_OGGETTO = TABLE_NAME + "_csOggetto";
        public static string FLD_BODY = TABLE_NAME + "_csBody";
        public static string FLD_DATA = TABLE_NAME + "_csData";
        public static string FLD_ORA = TABLE_NAME + "_csOra";
        public static string FLD_TO = TABLE_NAME + "_csTo";
        public static string FLD_CCN = TABLE_NAME + "_csCCN";
        public static string FLD_ALLEGATO = TABLE_NAME + "_csAllegato";
        public static string FLD_DISP_NAME = TABLE_NAME + "_csDisplayName";
        /// <summary>
        /// Sent-status column, holding the integer value of CPTEmail.eStatus. Insertemail writes 0
        /// here, and the update methods write the enum's integer.
        /// </summary>
        public static string FLD_INVIATO = TABLE_NAME + "_bInviato";
        public static string FLD_CODCLI = TABLE_NAME + "_csCodCliente";
        public static string FLD_TIPO_EMAIL = TABLE_NAME + "_csTipoEmail";
        public static string FLD_COD_AZ = TABLE_NAME + "_csCodAzienda";
        public static string FLD_CAMPAGNA = TABLE_NAME + "_csNomeCampagna";

        #endregion

        /// <summary>
        ///     Raddoppia le virgolette di un valore da inserire in una stringa SQL.
        /// </summary>
        private static string EscapeSql(string csValue)
        {
            // Null is returned unchanged, and C# string concatenation turns it into nothing, so a
            // null argument ends up as an empty quoted literal. Example: He said "hi" becomes He
            // said ""hi"".
            return csValue == null ? csValue : csValue.Replace("\"", "\"\"");
        }

        /// <summary>
        ///     Inserisce un'email in archivio
        /// </summary>
        /// <returns></returns>
        public static eStato Insertemail(string csOggetto, string csBody, string csData, string csOra, string csCCN, string csTo, string csAllegato, string csDispName, string csCodCli, string csCodAz, string csTipoEmail, string csCampagna)
        {
            try
            {
                // Debug.Assert only fires in debug builds. The if that follows is what enforces
                // the rule in every build, returning INVALID_PARAMETER before any database work
                // starts.
                Debug.Assert(String.IsNullOrEmpty(csBody) == false);
                if (String.IsNullOrEmpty(csBody)) return eStato.INVALID_PARAMETER;

                Debug.Assert(String.IsNullOrEmpty(csData) == false);
                if (String.IsNullOrEmpty(csData)) return eStato.INVALID_PARAMETER;

                Debug.Assert(String.IsNullOrEmpty(csOra) == false);
                if (String.IsNullOrEmpty(csOra)) return eStato.INVALID_PARAMETER;

                // At least one recipient field is required: To or CCN may be empty, but not both.
                // The subject is not checked here, unlike in UpdateEmailById.
                Debug.Assert(String.IsNullOrEmpty(csCCN) == false || String.IsNullOrEmpty(csTo) == false);
                if ((String.IsNullOrEmpty(csCCN) && String.IsNullOrEmpty(csTo))) return eStato.INVALID_PARAMETER;

                // A new database object is created on every call; nothing is cached between calls.
                var dbLib = new CPTDatabase();

                // InitDb must succeed before OpenDbConnection is called. Each failure returns its
                // own status, so callers can tell a setup problem from a connection problem.
                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;

                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                // The column list and the VALUES list must stay in the same order: subject, body,
                // CCN, To, date, time, attachment, display name, sent flag, client code, email
                // type, company code, campaign. Every value except the sent flag is written as a
                // double-quoted literal after EscapeSql. The sent flag is the bare literal 0, so a
                // new record always starts with status 0.
                string csSql = "INSERT INTO " + TABLE_NAME + " ("
                               + FLD_OGGETTO + ","
                               + FLD_BODY + ","
                               + FLD_CCN + ","
                               + FLD_TO + ","
                               + FLD_DATA + ","
                               + FLD_ORA + ","
                               + FLD_ALLEGATO + ","
                               + FLD_DISP_NAME + ","
                               + FLD_INVIATO + ","
                               + FLD_CODCLI + ","
                               + FLD_TIPO_EMAIL + ","
                               + FLD_COD_AZ + ","
                               + FLD_CAMPAGNA + ")"

                               + " VALUES ( \"" + EscapeSql(csOggetto) + "\","
                               + "\"" + EscapeSql(csBody) + "\",\""
                               + EscapeSql(csCCN) + "\",\""
                               + EscapeSql(csTo) + "\",\""
                               + EscapeSql(csData) + "\",\""
                               + EscapeSql(csOra) + "\",\""
                               + EscapeSql(csAllegato) + "\",\""
                               + EscapeSql(csDispName) + "\",0,\""
                               + EscapeSql(csCodCli) + "\",\""
                               + EscapeSql(csTipoEmail) + "\",\""
                               + EscapeSql(csCodAz) + "\",\""
                               + EscapeSql(csCampagna)
                               + "\" )";

                // The result of ExecuteNonQuery is not read, so SUCCESS means the statement ran
                // without throwing.
                dbLib.ExecuteNonQuery(csSql);

                dbLib.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                // The exception is logged and shown to the user, then turned into a status code,
                // so callers never receive it as a thrown exception.
                ex.WriteLogException();
                MessageBox.Show("Errore in fase inserimento in archivio: " + ex.Message);
                return eStato.EX_INSERT_AZ;
            }
        }

        /// <summary>
        /// Rewrites every column of the row whose id is nId, including the sent status, so callers
        /// must pass all current values, not just the changed ones. Unlike Insertemail, the subject
        /// must be non-empty, while the date and time are not checked.
        /// </summary>
        public static eStato UpdateEmailById(int nId, string csOggetto, string csBody, string csData, string csOra, string csCCN, string csTo,
                                        string csAllegato, string csDispName, CPTEmail.eStatus eStatus, string csCodCli, string csCodAz, string csTipoEmail, string csCampagna)
        {
            try
            {
                Debug.Assert(String.IsNullOrEmpty(csOggetto) == false);
                if (String.IsNullOrEmpty(csOggetto)) return eStato.INVALID_PARAMETER;
                Debug.Assert(String.IsNullOrEmpty(csBody) == false);
                if (String.IsNullOrEmpty(csBody)) return eStato.INVALID_PARAMETER;
                Debug.Assert(String.IsNullOrEmpty(csCCN) == false || String.IsNullOrEmpty(csTo) == false);
                if ((String.IsNullOrEmpty(csCCN) && String.IsNullOrEmpty(csTo))) return eStato.INVALID_PARAMETER;
                // Ids are expected to be positive. Zero or a negative value returns
                // INVALID_PARAMETER without touching the database.
                Debug.Assert(nId > 0);
                if (nId <= 0) return eStato.INVALID_PARAMETER;

                var dbLib = new CPTDatabase();

                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;

                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                // The status is written unquoted as its enum integer, and nId is written as a
                // number in the WHERE clause. For nId = 12, the statement ends with WHERE
                // (tblEmail_nID = 12).
                string csSql = "UPDATE " + TABLE_NAME + " SET "
                               + FLD_OGGETTO + " = \"" + EscapeSql(csOggetto) + "\","
                               + FLD_BODY + " = \"" + EscapeSql(csBody) + "\","
                               + FLD_CCN + " = \"" + EscapeSql(csCCN) + "\","
                               + FLD_TO + " = \"" + EscapeSql(csTo) + "\","
                               + FLD_CAMPAGNA + " = \"" + EscapeSql(csCampagna) + "\","
                               + FLD_DATA + " = \"" + EscapeSql(csData) + "\","
                               + FLD_ORA + " = \"" + EscapeSql(csOra) + "\","
                               + FLD_INVIATO + " = " + Convert.ToString(Convert.ToInt32(eStatus)) + ","
                               + FLD_ALLEGATO + " = \"" + EscapeSql(csAllegato) + "\","
                               + FLD_DISP_NAME + " = \"" + EscapeSql(csDispName) + "\","
                               + FLD_CODCLI + " = \"" + EscapeSql(csCodCli) + "\","
                               + FLD_TIPO_EMAIL + " = \"" + EscapeSql(csTipoEmail) + "\","
                               + FLD_COD_AZ + " = \"" + EscapeSql(csCodAz) + "\""
                               + " WHERE (" + FLD_ID + " = " + Convert.ToInt32(nId) + ")";

                // The affected-row count is not read, so an id that matches no row does not
                // produce a different status here.
                dbLib.ExecuteNonQuery(csSql);

                dbLib.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return eStato.EX_UPDATE_EMAIL;
            }
        }

        /// <summary>
        /// Changes only the sent-status column and leaves the rest of the record as it is. Use it
        /// instead of UpdateEmailById when only the status moves.
        /// </summary>
        public static eStato UpdateEmailStatusById(int nId, CPTEmail.eStatus kStatus)
        {
            try
            {
                Debug.Assert(nId > 0);
                if (nId <= 0) return eStato.INVALID_PARAMETER;

                var dbLib = new CPTDatabase();

                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;

                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                // Example: for nId = 5, this builds UPDATE tblEmail SET tblEmail_bInviato =
                // <status integer> WHERE (tblEmail_nID = 5).
                string csSql = "UPDATE " + TABLE_NAME + " SET "
                               + FLD_INVIATO + " = " + Convert.ToString(Convert.ToInt32(kStatus))
                               + " WHERE (" + FLD_ID + " = " + Convert.ToInt32(nId) + ")";

                dbLib.ExecuteNonQuery(csSql);

                dbLib.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return eStato.EX_UPDATE_EMAIL;
            }
        }

        /// <summary>
        ///     Cerca la presenza di un'email in archivio in funzione dell'id ricevuto in ingresso.
        /// </summary>
        /// <param name="csId">Stringa contenente l'id da cercare in archivio.</param>
        /// <returns></returns>
        public static eStato ExistEmailById(string csId)
        {
            try
            {
                // The id arrives as a string and is compared as a double-quoted literal rather
                // than as a number. Any non-empty string passes this check.
                Debug.Assert(String.IsNullOrEmpty(csId) == false);
                if (String.IsNullOrEmpty(csId)) return eStato.INVALID_PARAMETER;

                var dbLib = new CPTDatabase();

                // inizializza libreria database
                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;
                // apre connessione con database
                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                string csSql = "SELECT * FROM " + TABLE_NAME + "  WHERE (" + FLD_ID + " = "
                    + "\"" + EscapeSql(csId) + "\")";

                DataTable dtTemp = dbLib.ExecuteQuery(csSql);

                // Exactly one match counts as found. Zero rows and more than one row both give
                // NO_ITEM_FOUND. The connection is closed on both paths before returning.
                if (dtTemp.Rows.Count != 1)
                {
                    dbLib.CloseDbConnection();
                    return eStato.NO_ITEM_FOUND;
                }

                dbLib.CloseDbConnection();
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return eStato.EX_EXIST_EMAIL_BY_ID;
            }
        }

        /// <summary>
        /// cEmail is assigned only on SUCCESS. On any other status, the caller's object is left as
        /// it was passed in.
        /// </summary>
        public static eStato GetEmailById(string csId, ref CPTEmail cEmail)
        {
            try
            {
                Debug.Assert(String.IsNullOrEmpty(csId) == false);
                if (String.IsNullOrEmpty(csId)) return eStato.INVALID_PARAMETER;

                var dbLib = new CPTDatabase();

                // inizializza libreria database
                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;
                // apre connessione con database
                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                string csSql = "SELECT * FROM " + TABLE_NAME + "  WHERE (" + FLD_ID + " = "
                               + "\"" + EscapeSql(csId) + "\") ORDER BY " + FLD_ID + " ASC";

                DataTable dtTemp = dbLib.ExecuteQuery(csSql);

                // As in ExistEmailById, only a single matching row is accepted. Any other count
                // closes the connection and returns NO_ITEM_FOUND.
                if (dtTemp.Rows.Count != 1)
                {
                    dbLib.CloseDbConnection();
                    return eStato.NO_ITEM_FOUND;
                }

                DataRow rowItem = dtTemp.Rows[0];

                // Columns are read by name through the FLD_ constants, so renaming a column means
                // changing only its constant. The sent flag is read as an int and cast to
                // CPTEmail.eStatus; a C# enum cast accepts any integer, including values with no
                // named member.
                cEmail = new CPTEmail
                         {
                             CsOggetto = rowItem[FLD_OGGETTO].ValidateString(),
                             NId = rowItem[FLD_ID].ValidateInt(),
                             CsBody = rowItem[FLD_BODY].ValidateString(),
                             CsCCN = rowItem[FLD_CCN].ValidateString(),
                             CsTo = rowItem[FLD_TO].ValidateString(),
                             CsOra = rowItem[FLD_ORA].ValidateString(),
                             CsData = rowItem[FLD_DATA].ValidateString(),
                             CsCampagna = rowItem[FLD_CAMPAGNA].ValidateString(),
                             CsAllegato = rowItem[FLD_ALLEGATO].ValidateString(),
                             CsDisplayName = rowItem[FLD_DISP_NAME].ValidateString(),
                             Inviato = (CPTEmail.eStatus)rowItem[FLD_INVIATO].ValidateInt(),
                             CsCodCli = rowItem[FLD_CODCLI].ValidateString(),
                             CsTypeEmail = rowItem[FLD_TIPO_EMAIL].ValidateString(),
                             CsCodAz = rowItem[FLD_COD_AZ].ValidateString()
                         };

                dbLib.CloseDbConnection();
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return eStato.EX_EXIST_EMAIL_BY_ID;
            }
        }

        /// <summary>
        /// Loads every record with no filter and no ordering, so the list follows whatever order
        /// the database returns.
        /// </summary>
        public static eStato GetListEmail(ref List<CPTEmail> cListEmail)
        {
            try
            {
                var dbLib = new CPTDatabase();

                // inizializza libreria database
                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;
                // apre connessione con database
                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                string csSql = "SELECT * FROM " + TABLE_NAME;

                DataTable dtTemp = dbLib.ExecuteQuery(csSql);

                // The list is replaced before the row check, so on EMPTY_ROWS the caller gets a
                // new empty list. On INVALID_DB or INVALID_CONNECTION, the caller's list is left
                // untouched.
                cListEmail = new List<CPTEmail>();

                if (dtTemp.Rows.Count == 0)
                {
                    dbLib.CloseDbConnection();
                    return eStato.EMPTY_ROWS;
                }

                // Builds one CPTEmail per row, using the same column-to-property mapping as
                // GetEmailById. Any change to that mapping has to be made in all three places.
                foreach (DataRow rowItem in dtTemp.Rows)
                {
                    var cTemp = new CPTEmail
                                {
                                    CsOggetto = rowItem[FLD_OGGETTO].ValidateString(),
                                    NId = rowItem[FLD_ID].ValidateInt(),
                                    CsBody = rowItem[FLD_BODY].ValidateString(),
                                    CsCCN = rowItem[FLD_CCN].ValidateString(),
                                    CsTo = rowItem[FLD_TO].ValidateString(),
                                    CsOra = rowItem[FLD_ORA].ValidateString(),
                                    CsData = rowItem[FLD_DATA].ValidateString(),
                                    CsCampagna = rowItem[FLD_CAMPAGNA].ValidateString(),
                                    CsAllegato = rowItem[FLD_ALLEGATO].ValidateString(),
                                    CsDisplayName = rowItem[FLD_DISP_NAME].ValidateString(),
                                    Inviato = (CPTEmail.eStatus)rowItem[FLD_INVIATO].ValidateInt(),
                                    CsCodCli = rowItem[FLD_CODCLI].ValidateString(),
                                    CsTypeEmail = rowItem[FLD_TIPO_EMAIL].ValidateString(),
                                    CsCodAz = rowItem[FLD_COD_AZ].ValidateString()
                                };

                    cListEmail.Add(cTemp);
                }

                // The connection is closed only after every row has been copied into the list.
                dbLib.CloseDbConnection();
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return eStato.EX_GET_AZIENDE;
            }
        }

        /// <summary>
        ///     Elimina un'email da archivio.
        /// </summary>
        /// <param name="nId"></param>
        /// <returns></returns>
        public static eStato DeleteEmailById(int nId)
        {
            try
            {
                // Example: nId = 7 gives DELETE FROM tblEmail WHERE tblEmail_nID = 7. An id that
                // matches no row still returns SUCCESS, because the affected-row count is not
                // read.
                Debug.Assert(nId > 0);
                if (nId <= 0) return eStato.INVALID_PARAMETER;

                var dbLib = new CPTDatabase();

                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;

                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                string csSql = "DELETE FROM " + TABLE_NAME +
                               " WHERE " + FLD_ID + " = " + Convert.ToString(nId);

                dbLib.ExecuteNonQuery(csSql);

                dbLib.CloseDbConnection();

                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);
                return eStato.EX_DEL_EMAIL_BY_ID;
            }
        }

        /// <summary>
        /// Works like GetListEmail but returns only the records still waiting to be sent. The
        /// ref-list rules are the same: the list is replaced only once the query has run.
        /// </summary>
        public static eStato GetListEmailInAttesa(ref List<CPTEmail> cListEmail)
        {
            try
            {
                var dbLib = new CPTDatabase();

                // inizializza libreria database
                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;
                // apre connessione con database
                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                // The filter value is the integer of CPTEmail.eStatus.kInAttesa, taken from the
                // enum at runtime, so the query follows the enum's numbering. It is compared
                // unquoted, like the status written by the update methods.
                string csSql = "SELECT * FROM " + TABLE_NAME + " WHERE " + FLD_INVIATO + "=" + Convert.ToString(Convert.ToInt32(CPTEmail.eStatus.kInAttesa));

                DataTable dtTemp = dbLib.ExecuteQuery(csSql);

                // Replaced with an empty list before the rows are checked, so EMPTY_ROWS hands the
                // caller an empty list rather than its old contents.
                cListEmail = new List<CPTEmail>();

                if (dtTemp.Rows.Count == 0)
                {
                    dbLib.CloseDbConnection();
                    return eStato.EMPTY_ROWS;
                }

                // Each pending row is mapped exactly as in GetListEmail, so callers receive full
                // records, not just ids.
                foreach (DataRow rowItem in dtTemp.Rows)
                {
                    var cTemp = new CPTEmail
                                {
                                    CsOggetto = rowItem[FLD_OGGETTO].ValidateString(),
                                    NId = rowItem[FLD_ID].ValidateInt(),
                                    CsBody = rowItem[FLD_BODY].ValidateString(),
                                    CsCCN = rowItem[FLD_CCN].ValidateString(),
                                    CsTo = rowItem[FLD_TO].ValidateString(),
                                    CsOra = rowItem[FLD_ORA].ValidateString(),
                                    CsData = rowItem[FLD_DATA].ValidateString(),
                                    CsCampagna = rowItem[FLD_CAMPAGNA].ValidateString(),
                                    CsAllegato = rowItem[FLD_ALLEGATO].ValidateString(),
                                    CsDisplayName = rowItem[FLD_DISP_NAME].ValidateString(),
                                    Inviato = (CPTEmail.eStatus)rowItem[FLD_INVIATO].ValidateInt(),
                                    CsCodCli = rowItem[FLD_CODCLI].ValidateString(),
                                    CsTypeEmail = rowItem[FLD_TIPO_EMAIL].ValidateString(),
                                    CsCodAz = rowItem[FLD_COD_AZ].ValidateString()
                                };

                    cListEmail.Add(cTemp);
                }

                dbLib.CloseDbConnection();
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return eStato.EX_GET_AZIENDE;
            }
        }

        /// <summary>
        /// Returns the campaign name of every stored email, one entry per row. There is no
        /// DISTINCT, so a campaign shared by many emails appears many times. Blank names are not
        /// filtered out.
        /// </summary>
        public static eStato GetListCampagne(ref List<string> cListCampagne)
        {
            try
            {
                var dbLib = new CPTDatabase();

                // inizializza libreria database
                bool bRes = dbLib.InitDb();
                if (bRes == false) return eStato.INVALID_DB;
                // apre connessione con database
                bRes = dbLib.OpenDbConnection();
                if (bRes == false) return eStato.INVALID_CONNECTION;

                // Selects only the campaign column, so the rows never need mapping into CPTEmail.
                string csSql = "SELECT " + FLD_CAMPAGNA + " FROM " + TABLE_NAME;

                DataTable dtTemp = dbLib.ExecuteQuery(csSql);

                // The ref list is replaced before the row check, so on EMPTY_ROWS the caller
                // receives an empty list. If setup fails earlier, the caller's list keeps its
                // contents.
                cListCampagne = new List<string>();

                if (dtTemp.Rows.Count == 0)
                {
                    dbLib.CloseDbConnection();
                    return eStato.EMPTY_ROWS;
                }

                foreach (DataRow rowItem in dtTemp.Rows)
                {
                    // Each value goes through ValidateString before being added, and it is added
                    // whatever that call returns.
                    string csCampagna = rowItem[FLD_CAMPAGNA].ValidateString();
                    cListCampagne.Add(csCampagna);
                }

                dbLib.CloseDbConnection();
                return eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                ex.WriteLogException();
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return eStato.EX_GET_AZIENDE;
            }
        }
    }
}
