/*
 * Reads and writes the rows of the tblInvii table and maps them to and from CPTInvii objects. It
 * covers inserting a send, changing its phone number, state and attempt count, loading one send or
 * lists of sends, deleting sends and listing campaign names. Apart from the provider call in
 * DeleteInvioSmsTrendByIdSms, each public method follows the same path: check its arguments where
 * it has any, create its own CPTDatabase, call InitDb and then OpenDbConnection, build a SQL
 * string from the FLD_ constants with text values quoted through EscapeSql, run it and close the
 * connection. Results come back as a Status.eStato code, and loaded objects are handed out through
 * ref parameters. Exceptions are logged through PTLogSupp, shown in a MessageBox and turned into a
 * method-specific error code instead of being rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

using BralaVel.DbWrapper;
using BralaVel.Support;
using BralaVel.Utility;
using BralaVel.Class;
using SMStrend;

namespace BralaVel.DbMngr
{
    /// <summary>
    /// Holds only the column-name constants and static methods, so callers need no instance and no
    /// call order. Each method opens and closes its own connection, and no data is kept between
    /// calls.
    /// </summary>
    public static class CPTInviiMngr
    {
        #region columns of table 'tblInvii'
        /// <summary>
        /// The table name and the column names are pasted straight into every SQL string built
        /// below. Changing one of these values changes the table or column that each of those
        /// queries touches. Every column name repeats the table name as its prefix.
        /// </summary>
        public static string TABLE_NAME = "tblInvii";

        /// <summary>
        /// Primary key. Every UPDATE, GetInvioById and DeleteInvioById select on it, and it is
        /// always written into the query as a bare integer, never quoted.
        /// </summary>
        public static string FLD_ID = "tblInvii_ID";
        /// <summary>
        /// Lookups by this SMS id text require exactly one matching row. Deletes by it remove every
        /// matching row.
        /// </summary>
        public static string FLD_IDSMS = "tblInvii_csIdSms";
        public static string FLD_CODCLI = "tblInvii_csCodCli";
        public static string FLD_CELL = "tblInvii_csCell";
        /// <summary>
        /// Stores the CPTInvii.eStato value as the integer produced by Convert.ToInt32 on the enum.
        /// Queries compare against those integers, so renumbering the enum members changes the
        /// meaning of rows already stored.
        /// </summary>
        public static string FLD_STATO = "tblInvii_nStato";
        /// <summary>
        /// Attempt counter. UpdateStatoAsInAttesa sets it to 0, UpdateStatoAsFallitoNoCred sets it
        /// to CPTSuppDb.NMaxFallimenti, UpdateTentativiFalliti writes the value computed by the
        /// object, and GetListInviiPendenti filters on it with &lt;=.
        /// </summary>
        public static string FLD_TENTATIVI = "tblInvii_nTentativi";
        public static string FLD_POST = "tblInvii_bPost";
        /// <summary>
        /// The scheduled send date and the time column below are kept as text.
        /// UpdateStatoAsInviatoRealmente writes NULL into both, and SetListInviiRealmenteInviati
        /// only picks rows where this date is not NULL.
        /// </summary>
        public static string FLD_DATAINVIO = "tblInvii_csDataInvio";
        public static string FLD_ORAINVIO = "tblInvii_csOraInvio";
        public static string FLD_IDAZIENDA = "tblInvii_csIdAzienda";
        public static string FLD_TYPESMS = "tblInvii_csTypeSms";
        public static string FLD_DESCCLI = "tblInvii_csDescCli";
        public static string FLD_TESTOSMS = "tblInvii_csTestoSms";
        /// <summary>
        /// Campaign name. GetListCampagne lists its distinct values, and GetListInviiByCampagna
        /// filters on it.
        /// </summary>
        public static string FLD_CAMPAGNA = "tblInvii_csNomeCampagna";
        /// <summary>
        /// The creation date and the creation time column below are filled only by InsertInvio,
        /// from the local clock, and no other method here changes them.
        /// </summary>
        public static string FLD_DATA_CREA = "tblInvii_csDataCreazione";
        public static string FLD_ORA_CREA = "tblInvii_csOraCreazione";
        #endregion

        /// <summary>
        /// Raddoppia il delimitatore all'interno di un valore testuale della query
        /// </summary>
        private static string EscapeSql(string csValue, string csQuote)
        {
            // A null value stays null. When the result is concatenated into a query, C# treats
            // null as an empty string, so a null argument is stored as an empty quoted value.
            if (csValue == null)
                return null;
            // Doubling the delimiter is how SQL keeps a quote character inside a quoted literal:
            // with csQuote "'" the value O'Neil becomes O''Neil. Callers must pass the same
            // character that surrounds the value in their query, otherwise the delimiter inside
            // the value is left single.
            return csValue.Replace(csQuote, csQuote + csQuote);
        }

        
        #region db operation
        /// <summary>
        /// Inserisce all'interno del database un invio
        /// </summary>
        public static Status.eStato InsertInvio(string csCell, string csIdSms, string csCodCliente, int nTentativi, string csIdAzienda
        , string csData, string csOra, string csTypeSms, string csDescCli, CPTInvii.eStato kStato, string csTestoSms, string csCampagna)
        {
            // Only csIdSms and csIdAzienda are required. Every other text argument may be null or
            // empty and is then stored as an empty quoted string. The ID column is not in the
            // column list, and the method does not hand back the new row's ID, so a caller that
            // needs it must read the row back, for example through GetInvioByIdSms.
            try
            {
                // Debug.Assert only fires in builds with DEBUG defined. The if below is what
                // guards other builds, returning INVALID_PARAMETER before any database work.
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSms));
                if (string.IsNullOrEmpty(csIdSms))
                    return Status.eStato.INVALID_PARAMETER;

                // The company id is checked before the database is touched, so a missing id never
                // opens a connection.
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdAzienda));
                if (string.IsNullOrEmpty(csIdAzienda))
                    return Status.eStato.INVALID_PARAMETER;


                // A fresh CPTDatabase is created for each call, and InitDb must succeed before
                // OpenDbConnection is tried. The two failures map to INVALID_DB and
                // INVALID_CONNECTION so the caller can tell them apart; the same mapping recurs in
                // most methods below.
                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                // The creation stamp is taken from the local clock when the query is built.
                // ToShortDateString and ToShortTimeString format it with the current culture, so
                // the stored text depends on the machine's regional settings and may differ
                // between machines writing to the same table.
                string csCreaData, csCreaOra;
                csCreaData = DateTime.Now.Date.ToShortDateString();
                csCreaOra = DateTime.Now.ToShortTimeString();

                //chiamata query
                string csQuery = "INSERT INTO " + TABLE_NAME
                + " (" + FLD_IDSMS + "," + FLD_CODCLI + "," + FLD_CELL + "," + FLD_STATO + "," + FLD_TENTATIVI + "," + FLD_DATAINVIO + "," + FLD_ORAINVIO + "," + FLD_IDAZIENDA +
                "," + FLD_TYPESMS + "," + FLD_DESCCLI + "," + FLD_TESTOSMS + "," + FLD_CAMPAGNA + "," + FLD_DATA_CREA + "," + FLD_ORA_CREA
                + ")  VALUES (\""
                + EscapeSql(csIdSms, "\"") + "\",\""
                + EscapeSql(csCodCliente, "\"") + "\",\""
                + EscapeSql(csCell, "\"") + "\","
                + System.Convert.ToString(System.Convert.ToInt32(kStato)) + ","
                + System.Convert.ToInt32(nTentativi) + ",\""
                + EscapeSql(csData, "\"") + "\",\""
                + EscapeSql(csOra, "\"") + "\",\""
                + EscapeSql(csIdAzienda, "\"") + "\",\""
                + EscapeSql(csTypeSms, "\"") + "\",\""
                + EscapeSql(csDescCli, "\"") + "\",\""
                + EscapeSql(csTestoSms, "\"") + "\",\""
                + EscapeSql(csCampagna, "\"") + "\",\""
                + csCreaData + "\",\""
                + csCreaOra
                + "\")";

                // Text values are wrapped in double quotes and escaped with a double quote, while
                // the state and the attempt count are written as bare integers. The values follow
                // the same order as the column list, so a new column must be added at the same
                // position in both lists or the values shift into the wrong columns.
                cDb.ExecuteNonQuery(csQuery);
                // The connection is closed only after the statement has run. SUCCESS below means
                // only that ExecuteNonQuery returned without throwing; the number of affected rows
                // is not looked at.
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                // Any exception from validation onward is logged, shown to the user in a modal
                // MessageBox, and turned into EX_INSERT_INV instead of reaching the caller. The
                // call therefore waits until the user closes the box.
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase inserimento in archivio: " + ex.Message);
                return Status.eStato.EX_INSERT_INV;
            }
        }


        /// <summary>
        /// Aggiorna il cellulare del destinatario di un invio
        /// </summary>
        public static Status.eStato UpdateCellDest(CPTInvii cInvio)
        {
            // Writes cInvio.CsCellCompleti into the phone column of the row whose ID is
            // cInvio.NID. Only that column changes, and the object itself is not modified. An NID
            // that matches no row makes the UPDATE change nothing, and the method still returns
            // SUCCESS.
            try
            {
                System.Diagnostics.Debug.Assert(cInvio != null);
                if (cInvio == null)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "UPDATE " + TABLE_NAME + " SET " 
                + FLD_CELL + " = '" + EscapeSql(cInvio.CsCellCompleti, "'") + "'";

                // The WHERE on the ID limits the update to one row. Here the phone value is
                // single-quoted, so it is escaped with "'", unlike the double-quoted values in
                // InsertInvio.
                csQuery += " WHERE (" + FLD_ID + " = " + System.Convert.ToInt32(cInvio.NID) + ")";

                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                // This method shares the error code EX_UPDATE_TENT_FALL with
                // UpdateTentativiFalliti.
                return Status.eStato.EX_UPDATE_TENT_FALL;
            }
        }


        /// <summary>
        /// Update tentativi falliti
        /// </summary>
        public static Status.eStato UpdateTentativiFalliti(CPTInvii cInvio)
        {
            // Lets the CPTInvii object work out its new attempt count and state through
            // UpdateFallimento, then copies both values into the row with the same NID.
            try
            {
                System.Diagnostics.Debug.Assert(cInvio != null);
                if (cInvio == null)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                // UpdateFallimento runs only after the connection is open, so an InitDb or
                // OpenDbConnection failure leaves the object untouched. The query below reads
                // NTentativi and EStatoInvio after this call, so it writes whatever values
                // UpdateFallimento left. If the query then throws, the object keeps its new values
                // while the row keeps the old ones.
                cInvio.UpdateFallimento();             

                //chiamata query
                string csQuery = "UPDATE " + TABLE_NAME + " SET " + FLD_TENTATIVI + " = "
                + System.Convert.ToInt32(cInvio.NTentativi) + ", "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(cInvio.EStatoInvio))
                + " WHERE (" + FLD_ID + " = " + System.Convert.ToInt32(cInvio.NID) + ")";

                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return Status.eStato.EX_UPDATE_TENT_FALL;
            }
        }


        /// <summary>
        /// Sets the object's state to Inviato and writes that state into the row with the same NID.
        /// The attempt count and the scheduled date and time are left as they are.
        /// </summary>
        public static Status.eStato UpdateStatoAsInviato(CPTInvii cInvio)
        {
            try
            {
                System.Diagnostics.Debug.Assert(cInvio != null);
                if (cInvio == null)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                // The state is set on the object first because the query below reads it back from
                // EStatoInvio. As a result the object is changed even when the UPDATE then fails.
                cInvio.EStatoInvio = CPTInvii.eStato.Inviato;

                //chiamata query
                string csQuery = "UPDATE " + TABLE_NAME + " SET "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(cInvio.EStatoInvio))
                + " WHERE (" + FLD_ID + " = " + System.Convert.ToInt32(cInvio.NID) + ")";

                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return Status.eStato.EX_UPD_STATO;
            }
        }

        /// <summary>
        /// Marks the object and the row Inviato and clears the scheduled send date and time in the
        /// row.
        /// </summary>
        public static Status.eStato UpdateStatoAsInviatoRealmente(CPTInvii cInvio)
        {
            // Clearing the date makes the row fail the date test in SetListInviiRealmenteInviati
            // as well as its state test.
            try
            {
                System.Diagnostics.Debug.Assert(cInvio != null);
                if (cInvio == null)
                    return Status.eStato.INVALID_PARAMETER;

                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                // Only the object's state is changed here; its date and time fields keep the old
                // schedule unless the caller clears them, as SetListInviiRealmenteInviati does
                // before calling.
                cInvio.EStatoInvio = CPTInvii.eStato.Inviato;

                //chiamata query
                string csQuery = "UPDATE " + TABLE_NAME + " SET "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(cInvio.EStatoInvio)) + ", "
                + FLD_DATAINVIO + " = NULL, " + FLD_ORAINVIO + "="  + "NULL"
                + " WHERE (" + FLD_ID + " = " + System.Convert.ToInt32(cInvio.NID) + ")";

                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return Status.eStato.EX_UPD_STATO;
            }
        }


        /// <summary>
        /// Marks the object and the row FallitoNoCredito and sets the row's attempt count to
        /// CPTSuppDb.NMaxFallimenti, read at the moment the query is built. The object's own
        /// NTentativi is not changed.
        /// </summary>
        public static Status.eStato UpdateStatoAsFallitoNoCred(CPTInvii cInvio)
        {
            try
            {
                System.Diagnostics.Debug.Assert(cInvio != null);
                if (cInvio == null)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                // Once the stored state is no longer InAttesa, GetListInviiPendenti and
                // SetListInviiRealmenteInviati both leave the row out, whatever its attempt count.
                cInvio.EStatoInvio = CPTInvii.eStato.FallitoNoCredito;

                //chiamata query
                string csQuery = "UPDATE " + TABLE_NAME + " SET "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(cInvio.EStatoInvio))
                + "," + FLD_TENTATIVI + " = " + CPTSuppDb.NMaxFallimenti
                + " WHERE (" + FLD_ID + " = " + System.Convert.ToInt32(cInvio.NID) + ")";

                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return Status.eStato.EX_UPD_STATO;
            }
        }


        /// <summary>
        /// Puts a send back to InAttesa with its attempt count at 0, then removes its log entries
        /// through CPTLogMngr.DeleteLogByIdInvio. Because 0 is below any positive limit, the row
        /// shows up again in GetListInviiPendenti; for example, a row that had 5 attempts now
        /// qualifies with nMaxTentativi 3.
        /// </summary>
        public static Status.eStato UpdateStatoAsInAttesa(CPTInvii cInvio)
        {
            try
            {
                System.Diagnostics.Debug.Assert(cInvio != null);
                if (cInvio == null)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                // The object is reset to InAttesa before the query, but its NTentativi is left as
                // it was, while the row is written with 0.
                cInvio.EStatoInvio = CPTInvii.eStato.InAttesa;

                //chiamata query
                string csQuery = "UPDATE " + TABLE_NAME + " SET "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(cInvio.EStatoInvio))
                + "," + FLD_TENTATIVI + " = " + 0
                + " WHERE (" + FLD_ID + " = " + System.Convert.ToInt32(cInvio.NID) + ")";

                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                // Reset del log
                Status.eStato kEsito = CPTLogMngr.DeleteLogByIdInvio(cInvio.NID, "S");
                // The log reset runs only after the table update has run and its connection is
                // closed. If the reset fails, its own code is returned, yet the row has already
                // been set back to InAttesa with 0 attempts.
                if (kEsito != Status.eStato.SUCCESS)
                    return kEsito;

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di aggiornamento dell'archivio: " + ex.Message);
                return Status.eStato.EX_UPD_STATO;
            }
        }


        /// <summary>
        /// Recupera un invio
        /// </summary>
        public static Status.eStato GetInvioById(int nId, ref CPTInvii cInvio)
        {
            // Loads the row with ID nId into a new CPTInvii handed out through cInvio. On
            // INVALID_PARAMETER, INVALID_DB, INVALID_CONNECTION and NO_ITEM_FOUND, cInvio is not
            // assigned, so the caller keeps its previous reference, possibly null.
            try
            {
                System.Diagnostics.Debug.Assert(nId > 0); ;
                // Zero or a negative ID is rejected without touching the database.
                if (nId <= 0 )
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME
                + "  WHERE (" + FLD_ID + " = " + Convert.ToString(nId) + ") ORDER BY " + FLD_ID + " ASC";

                DataTable dtData = cDb.ExecuteQuery(csQuery);


                //ci dovrebbe essere un solo risultato perchè l'id è deve essere univoco
                if (dtData.Rows.Count != 1)
                {
                    // Zero rows and several matching rows both close the connection and return
                    // NO_ITEM_FOUND, so the caller cannot tell these two cases apart.
                    cDb.CloseDbConnection();
                    return Status.eStato.NO_ITEM_FOUND;
                }

                DataRow dRow = dtData.Rows[0];

                // The object is created only once exactly one row is known to exist. The
                // CPTSuppDb.ValidateInt and ValidateString helpers convert each column value to
                // the property's type.
                cInvio = new CPTInvii();

                //assegnazione valori ad un oggetto
                cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                // The stored integer is cast straight to the enum. In C# such a cast does not
                // check the range, so a number with no matching member still produces an eStato
                // value.
                cInvio.EStatoInvio = (CPTInvii.eStato)CPTSuppDb.ValidateInt(dRow[FLD_STATO]);
                cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                cInvio.CsDataCreazione = CPTSuppDb.ValidateString(dRow[FLD_DATA_CREA]);
                cInvio.CsOraCreazione = CPTSuppDb.ValidateString(dRow[FLD_ORA_CREA]);
  
                //i destinatari vengono gestiti con il loro nodo
                cInvio.PopulateListDestinatari();

                // PopulateListDestinatari has already run by this point: it is called after every
                // field, NID included, has been set, and while this method's connection is still
                // open.
                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                // Read failures show the raw exception message in an error box titled with the
                // application name and return EX_GET_INV.
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_INV;
            }
        }

        /// <summary>
        /// Recupera un invio a partire dall'Id degli SMS
        /// </summary>
        public static Status.eStato GetInvioByIdSms(string csIdSms, ref CPTInvii cInvio)
        {
            // Follows the same steps as GetInvioById, but finds the row by its SMS id text,
            // escaped for single quotes. An SMS id shared by two rows also gives NO_ITEM_FOUND,
            // because exactly one match is required.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSms)); ;
                if (string.IsNullOrEmpty(csIdSms))
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME
                + "  WHERE (" + FLD_IDSMS + " = '" + EscapeSql(csIdSms, "'") + "') ORDER BY " + FLD_ID + " ASC";

                DataTable dtData = cDb.ExecuteQuery(csQuery);


                //ci dovrebbe essere un solo risultato perchè l'id è deve essere univoco
                if (dtData.Rows.Count != 1)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.NO_ITEM_FOUND;
                }

                DataRow dRow = dtData.Rows[0];

                cInvio = new CPTInvii();

                //assegnazione valori ad un oggetto
                cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                cInvio.CsDataCreazione = CPTSuppDb.ValidateString(dRow[FLD_DATA_CREA]);
                cInvio.CsOraCreazione = CPTSuppDb.ValidateString(dRow[FLD_ORA_CREA]);

                //i destinatari vengono gestiti con il loro nodo
                cInvio.PopulateListDestinatari();

                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_INV;
            }
        }


        /// <summary>
        /// Recupera un invio a partire dall'Id dell'SMS, con stato = inviato
        /// </summary>
        public static Status.eStato GetSmsInviatoByIdSms(string csIdSms, ref CPTInvii cInvio)
        {
            // Adds a second filter requiring the state to equal Inviato. A send with the right SMS
            // id but any other state is therefore reported as NO_ITEM_FOUND, the same as an
            // unknown id.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSms));
                if (string.IsNullOrEmpty(csIdSms))
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME
                + "  WHERE (" + FLD_IDSMS + " = '" + EscapeSql(csIdSms, "'") + "') AND ( "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(CPTInvii.eStato.Inviato)) 
                    + " ) ORDER BY " + FLD_ID + " ASC";

                DataTable dtData = cDb.ExecuteQuery(csQuery);


                //ci dovrebbe essere un solo risultato perchè l'id è deve essere univoco
                if (dtData.Rows.Count != 1)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.NO_ITEM_FOUND;
                }

                DataRow dRow = dtData.Rows[0];

                cInvio = new CPTInvii();

                //assegnazione valori ad un oggetto
                cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                cInvio.CsDataCreazione = CPTSuppDb.ValidateString(dRow[FLD_DATA_CREA]);
                cInvio.CsOraCreazione = CPTSuppDb.ValidateString(dRow[FLD_ORA_CREA]);

                //i destinatari vengono gestiti con il loro nodo
                cInvio.PopulateListDestinatari();

                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_INV;
            }
        }




        /// <summary>
        /// Recupera una lista di invii che non hanno i tentativi oltre la soglia
        /// </summary>
        public static Status.eStato GetListInviiPendenti(int nMaxTentativi, ref ObservableCollection<CPTInvii> cListInvii)
        {
            // Returns every InAttesa row whose attempt count is at most nMaxTentativi, ordered by
            // ID. With nMaxTentativi 3, rows with 0 to 3 attempts qualify and a row with 4 does
            // not.
            try
            {
                // A limit of 0 or below is rejected as INVALID_PARAMETER before any database
                // access, which also rules out a query that could only match rows with zero or
                // negative counts.
                System.Diagnostics.Debug.Assert(nMaxTentativi > 0); ;
                if (nMaxTentativi <= 0)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME
                + " WHERE ( "
                + FLD_TENTATIVI + " <= " + Convert.ToString(nMaxTentativi)
                + ") AND ( "
                + FLD_STATO + " = " + System.Convert.ToString(System.Convert.ToInt32(CPTInvii.eStato.InAttesa))
                + ") ORDER BY "
                + FLD_ID + " ASC";

                // The two conditions are joined with AND. A row that has passed the limit is
                // skipped even while it is still InAttesa, and a row in any other state is skipped
                // whatever its count.
                DataTable dtData = cDb.ExecuteQuery(csQuery);

                // The collection is replaced before the empty check, so on EMPTY_ROWS the caller
                // receives a new, empty collection rather than its old one.
                cListInvii = new ObservableCollection<CPTInvii>();

                if (dtData.Rows.Count == 0)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.EMPTY_ROWS;
                }

                CPTInvii cInvio;
                foreach (DataRow dRow in dtData.Rows)
                {
                    // Each row gets its own object and its own PopulateListDestinatari call, so
                    // the work grows with the number of pending rows.
                    cInvio = new CPTInvii();

                    //assegnazione valori ad un oggetto
                    cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                    cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                    cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                    cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                    cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                    cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                    cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                    cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                    cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                    cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                    cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                    cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                    cInvio.CsDataCreazione = CPTSuppDb.ValidateString(dRow[FLD_DATA_CREA]);
                    cInvio.CsOraCreazione = CPTSuppDb.ValidateString(dRow[FLD_ORA_CREA]);

                    //i destinatari vengono gestiti con il loro nodo
                    cInvio.PopulateListDestinatari();

                    cListInvii.Add(cInvio);
                }

                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_LIST_INV;
            }
        }


        /// <summary>
        /// Recupera la lista di tutti gli invii
        /// </summary>
        public static Status.eStato GetListInvii( ref List<CPTInvii> cListInvii)
        {
            // Loads every row of the table, in ID order, into a fresh list. Here both
            // initialization and connection failures come back as INVALID_PARAMETER.
            try
            {
                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_PARAMETER;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_PARAMETER;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME
                + " ORDER BY "
                + FLD_ID + " ASC";

                DataTable dtData = cDb.ExecuteQuery(csQuery);

                // As in GetListInviiPendenti, the list is replaced before the empty check, so
                // EMPTY_ROWS comes with an empty list.
                cListInvii = new List<CPTInvii>();

                if (dtData.Rows.Count == 0)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.EMPTY_ROWS;
                }

                CPTInvii cInvio;
                foreach (DataRow dRow in dtData.Rows)
                {
                    cInvio = new CPTInvii();

                    //assegnazione valori ad un oggetto
                    cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                    cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                    cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                    cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                    cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                    cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                    cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                    cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                    cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                    cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                    cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                    cInvio.EStatoInvio = (CPTInvii.eStato) CPTSuppDb.ValidateInt(dRow[FLD_STATO]);
                    cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                    cInvio.CsDataCreazione = CPTSuppDb.ValidateString(dRow[FLD_DATA_CREA]);
                    cInvio.CsOraCreazione = CPTSuppDb.ValidateString(dRow[FLD_ORA_CREA]);

                    //i destinatari vengono gestiti con il loro nodo
                    cInvio.PopulateListDestinatari();

                    cListInvii.Add(cInvio);
                }

                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_LIST_INV;
            }
        }

        /// <summary>
        /// cancella un invio per id
        /// </summary>
        public static Status.eStato DeleteInvioById(int nId)
        {
            // Deletes the row whose primary key is nId, and only in the local table; nothing is
            // cancelled with the SMS provider. An ID that matches no row still returns SUCCESS,
            // since the DELETE's row count is not looked at.
            try
            {
                System.Diagnostics.Debug.Assert(nId > 0);
                if (nId <= 0)
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "DELETE FROM " + TABLE_NAME + " WHERE " + FLD_ID + " = " + Convert.ToString(nId);
                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);
                return Status.eStato.EX_DEL_INV_BY_ID;
            }
        }

        /// <summary>
        /// cancella un invio per idSms di presenta anche su sms trend
        /// </summary>
        public static Status.eStato DeleteInvioSmsTrendByIdSms(string csIdSms)
        {
            // Cancels the scheduled SMS with the provider first, through a CPTSmsServiceMngr built
            // from the user and password of the company currently selected in App.g_cDoc and the
            // GOLD_PLUS type. Only after that does it remove every local row carrying that SMS id,
            // so the local rows are never gone before the provider has accepted the cancel.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSms));
                if (string.IsNullOrEmpty(csIdSms))
                    return Status.eStato.INVALID_PARAMETER;

                //Cancella l' SMS anche dal service di sms trend per non farlo spedire
                CPTSmsServiceMngr cSmsService = new CPTSmsServiceMngr(App.g_cDoc.CAziendaCorrente.CsUser, App.g_cDoc.CAziendaCorrente.CsPwd,
                    SMSType.GOLD_PLUS);

                // A failed provider cancel keeps the local rows, as the send may still go out.
                if (!cSmsService.DelInvioPosticipato(csIdSms))
                {
                    // A provider failure is written only to the info log, with no MessageBox. The
                    // distinct code EX_SMS_TREND_ERROR_DELETING_SMS lets the caller tell it apart
                    // from a database failure.
                    PTLogSupp.WriteLogInfo("Errore cancellazione dal service di un SMS posticipato");
                    return Status.eStato.EX_SMS_TREND_ERROR_DELETING_SMS;
                }
                

                // At this point the provider cancel has already succeeded. If InitDb or
                // OpenDbConnection now fails, the local rows stay even though the provider entry
                // is gone.
                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                

                //chiamata query
                string csQuery = "DELETE FROM " + TABLE_NAME + " WHERE " + FLD_IDSMS + " = '" + EscapeSql(csIdSms, "'") + "'";
                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);
                return Status.eStato.EX_DEL_INV_BY_ID;
            }
        }

        /// <summary>
        /// cancella un invio per idSms
        /// </summary>
        public static Status.eStato DeleteInvioSmsByIdSms(string csIdSms)
        {
            // Removes every local row with that SMS id without contacting the provider, unlike
            // DeleteInvioSmsTrendByIdSms. Its failures share EX_DEL_INV_BY_ID with the other two
            // deletes.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSms));
                if (string.IsNullOrEmpty(csIdSms))
                    return Status.eStato.INVALID_PARAMETER;


                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "DELETE FROM " + TABLE_NAME + " WHERE " + FLD_IDSMS + " = '" + EscapeSql(csIdSms, "'") + "'";
                cDb.ExecuteNonQuery(csQuery);
                cDb.CloseDbConnection();

                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase cancellazione dall'archivio: " + ex.Message);
                return Status.eStato.EX_DEL_INV_BY_ID;
            }
        }




        /// <summary>
        /// modifica per i vecchi invii gli stati ed i tentativi
        /// </summary>
        public static Status.eStato SetListInviiRealmenteInviati()
        {
            // Finds InAttesa rows that still have a scheduled date. For each one whose scheduled
            // moment has already passed, it marks the row Inviato and clears its date and time
            // through UpdateStatoAsInviatoRealmente. Rows scheduled for later are left alone, so a
            // later call picks them up once their time has passed.
            try
            {
                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_PARAMETER;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_PARAMETER;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME
                + " WHERE (" + FLD_DATAINVIO + " is NOT NULL AND " + FLD_STATO + " = " 
                + System.Convert.ToString(System.Convert.ToInt32(CPTInvii.eStato.InAttesa)) + ") ORDER BY "
                + FLD_ID + " ASC";

                DataTable dtData = cDb.ExecuteQuery(csQuery);

                // EMPTY_ROWS here only means that no InAttesa row has a scheduled date.
                if (dtData.Rows.Count == 0)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.EMPTY_ROWS;
                }


                string csdata;
                string csOra;
                foreach (DataRow dRow in dtData.Rows)
                {
                    CPTInvii cInvio;
                    cInvio = new CPTInvii();

                    //assegnazione valori ad un oggetto
                    cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                    cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                    cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                    cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                    cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                    cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                    cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                    csdata = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                    csOra = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                    cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                    cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                    cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                    cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                    cInvio.EStatoInvio = (CPTInvii.eStato)CPTSuppDb.ValidateInt(dRow[FLD_STATO]);
                    cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                    
                    // GetData is called after the date and time fields have been set, and its
                    // result is compared with the current local time. DateTime.CompareTo returns
                    // -1 only when the scheduled moment is earlier: scheduled 09:00 with now 09:30
                    // gives -1 and the row is marked, while a moment equal to or after now gives 0
                    // or 1 and the row waits for a later run.
                    DateTime cData = cInvio.GetData();
                    if (cData.CompareTo(DateTime.Now) == -1)
                    {
                        // Clearing the object's fields keeps it in step with the NULLs the update
                        // writes into the row.
                        cInvio.CsDataInvio = null;
                        cInvio.CsOraInvioPrimo = null;
                        // Each update opens its own CPTDatabase while this method's connection is
                        // still open. Its status is not checked, so a failing row, which
                        // UpdateStatoAsInviatoRealmente reports in its own MessageBox, does not
                        // stop the loop.
                        UpdateStatoAsInviatoRealmente(cInvio);
                    }
                }

                // The row's stored state becomes Inviato, which keeps it out of this selection
                // next time.
                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_LIST_INV;
            }
        }



        #region Get per visualizzazione dettagli

        /// <summary>
        /// Recupera la lista degli invii di una campagna
        /// </summary>
        public static Status.eStato GetListInviiByCampagna(string csCampagna, ref List<CPTInvii> cListInvii)
        {
            // Loads all rows of one campaign in ID order for the detail view. Unlike the other
            // loaders here, it does not call PopulateListDestinatari on the objects it returns.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csCampagna));
                if (string.IsNullOrEmpty(csCampagna))
                    return Status.eStato.INVALID_PARAMETER;

                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_PARAMETER;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_PARAMETER;

                //chiamata query
                string csQuery = "SELECT * FROM " + TABLE_NAME + " WHERE (" + FLD_CAMPAGNA
                + " = '" + EscapeSql(csCampagna, "'") + "') ORDER BY " + FLD_ID + " ASC";

                DataTable dtData = cDb.ExecuteQuery(csQuery);


                if (dtData.Rows.Count == 0)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.EMPTY_ROWS;
                }

                string csdata = string.Empty;
                string csOra = string.Empty;
                // The list is created only after the empty check, so on EMPTY_ROWS, and on any
                // earlier return, the caller's list is left as it was.
                cListInvii = new List<CPTInvii>();
                CPTInvii cInvio;
                foreach (DataRow dRow in dtData.Rows)
                {
                    cInvio = new CPTInvii();

                    //assegnazione valori ad un oggetto
                    cInvio.NID = CPTSuppDb.ValidateInt(dRow[FLD_ID]);
                    cInvio.NTentativi = CPTSuppDb.ValidateInt(dRow[FLD_TENTATIVI]);
                    cInvio.CsIdAzienda = CPTSuppDb.ValidateString(dRow[FLD_IDAZIENDA]);
                    cInvio.CsCellCompleti = CPTSuppDb.ValidateString(dRow[FLD_CELL]);
                    cInvio.CsDescCli = CPTSuppDb.ValidateString(dRow[FLD_DESCCLI]);
                    cInvio.CsTypeSms = CPTSuppDb.ValidateString(dRow[FLD_TYPESMS]);
                    cInvio.CsCodCli = CPTSuppDb.ValidateString(dRow[FLD_CODCLI]);
                    csdata = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                    csOra = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                    cInvio.CsIdSMS = CPTSuppDb.ValidateString(dRow[FLD_IDSMS]);
                    cInvio.CsDataInvio = CPTSuppDb.ValidateString(dRow[FLD_DATAINVIO]);
                    cInvio.CsOraInvioPrimo = CPTSuppDb.ValidateString(dRow[FLD_ORAINVIO]);
                    cInvio.CsTesto = CPTSuppDb.ValidateString(dRow[FLD_TESTOSMS]);
                    cInvio.EStatoInvio = (CPTInvii.eStato)CPTSuppDb.ValidateInt(dRow[FLD_STATO]);
                    cInvio.CsCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                    cInvio.CsDataCreazione = CPTSuppDb.ValidateString(dRow[FLD_DATA_CREA]);
                    cInvio.CsOraCreazione = CPTSuppDb.ValidateString(dRow[FLD_ORA_CREA]);
                    cListInvii.Add(cInvio);
                }

                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_LIST_INV;
            }
        }

        /// <summary>
        /// Recupera la lista delle campagne inserite
        /// </summary>
        public static Status.eStato GetListCampagne(ref List<string> cListCampagne)
        {
            // Returns one entry per distinct campaign value in the table. The query has no ORDER
            // BY, so the order is whatever the database produces, and rows whose campaign is NULL
            // form one distinct entry of their own.
            try
            {
                CPTDatabase cDb = new CPTDatabase();

                //inizializzazione db
                bool bSuccess = cDb.InitDb();
                if (!bSuccess)
                    return Status.eStato.INVALID_DB;

                //apertura connessione al db
                bSuccess = cDb.OpenDbConnection();
                if (!bSuccess)
                    return Status.eStato.INVALID_CONNECTION;

                //chiamata query
                string csQuery = "SELECT distinct(" + FLD_CAMPAGNA + ") FROM " + TABLE_NAME;

                DataTable dtData = cDb.ExecuteQuery(csQuery);

                cListCampagne = new List<string>();

                if (dtData.Rows.Count == 0)
                {
                    cDb.CloseDbConnection();
                    return Status.eStato.EMPTY_ROWS;
                }

                string cCampagna;
                foreach (DataRow dRow in dtData.Rows)
                {
                    //assegnazione valori ad un oggetto
                    cCampagna = CPTSuppDb.ValidateString(dRow[FLD_CAMPAGNA]);
                    // Each distinct value is read by the campaign column name and passed through
                    // ValidateString before it is added, so the list follows the query's row
                    // order.
                    cListCampagne.Add(cCampagna);
                }

                cDb.CloseDbConnection();
                return Status.eStato.SUCCESS;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.Message, "BralaVel", MessageBoxButton.OK, MessageBoxImage.Error);
                return Status.eStato.EX_GET_AZIENDE;
            }
        }



        #endregion
        #endregion
    }
}
