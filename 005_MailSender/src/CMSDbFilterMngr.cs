/*
 * Reads and writes filter records, each a code, description, SQL text and validity range, in a
 * per-company table named by the current company's CsId followed by FILSPE_CLI. The constructor
 * opens one connection, OleDb when App.CDocument.CsDBType is "0" and SqlClient when it is "1",
 * using the connection string held on App.CDocument. Each data method first checks that its
 * connection is open, runs one statement, copies columns into CMSFilter objects and closes the
 * connection after success, so one instance serves one successful call unless OpenConnection runs
 * again. Failures are logged, shown in a message box and reported as a false return.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using MailSender.Utility;
using System.Windows;

namespace MailSender
{
    /// <summary>
    /// Only GetListFilter_SQL uses the SqlClient connection; every other data method needs the
    /// OleDb connection and returns false when the database type is "1".
    /// </summary>
    public class CMSDbFilterMngr
    {
        #region Private Var

        /// <summary>
        /// Set by OpenConnection when the database type is "0", or through CConn; null otherwise.
        /// </summary>
        OleDbConnection m_cConn = null;

        /// <summary>
        /// Set by OpenConnection when the database type is "1", or through CConnSQL; null
        /// otherwise.
        /// </summary>
        System.Data.SqlClient.SqlConnection m_cConnSQL = null;
        #endregion

        #region Metodi Costruttore
        /// <summary>
        /// A failed open does not throw: the object is still built, and each data method then
        /// returns false at its connection check.
        /// </summary>
        public CMSDbFilterMngr()
        {
            bool bRet = OpenConnection();
            if (!bRet)
            {

                MessageBox.Show("Impossibile aprire la connessione al db di primo");
                return;
            }
        }
        #endregion

        #region Public Prop

        /// <summary>
        /// The setter lets a caller supply or replace the connection; the data methods use whatever
        /// is held here.
        /// </summary>
        public OleDbConnection CConn
        {
            get { return m_cConn; }
            set { m_cConn = value; }
        }
        public System.Data.SqlClient.SqlConnection CConnSQL
        {
            get { return m_cConnSQL; }
            set { m_cConnSQL = value; }
        }
        #endregion
        #region Public Methods

        /// <summary>
        /// apertura della connessione con il db di primo
        /// </summary>
        /// <returns></returns>
        public bool OpenConnection()
        {
            // Returns true after opening the connection that matches CsDBType; exceptions are
            // caught, logged and turned into false.
            bool bRet = false;
            try
            {

                // The type is compared as a string, so "0" and "1" are the only values that open
                // anything.
                if (App.CDocument.CsDBType == "0")
                {
                    /// crea la connessione in base alla stringa di accesso
                    this.CConn = new OleDbConnection(App.CDocument.CsConnString);
                    /// apre la connessione
                    this.CConn.Open();
                }
                else
                    if (App.CDocument.CsDBType == "1")
                    {
                        // Reopening after a data method has closed the connection goes through
                        // here and creates a fresh connection object.
                        this.CConnSQL = new System.Data.SqlClient.SqlConnection(App.CDocument.CsConnString);
                        /// apre la connessione
                        this.CConnSQL.Open();
                   }

                // Also reached when the type is neither "0" nor "1"; true is then returned with no
                // connection created, and the data methods fail their checks.
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                // The user sees the stack trace, not the message; the full exception goes to the
                // log first.
                MessageBox.Show("Errore in fase di connessione al database di primo: " + ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// chiude la connessione
        /// </summary>
        /// <returns></returns>
        public bool CloseConnection()
        {
            bool bRet = false;
            // False here means there was nothing open to close, not that closing failed, so
            // callers cannot tell the two cases apart.
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;
            try
            {
                /// chiude la connessione
                this.CConn.Close();
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Same contract as CloseConnection, applied to the SqlClient connection.
        /// </summary>
        public bool CloseConnection_SQL()
        {
            bool bRet = false;
            if (this.CConnSQL == null || this.CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;
            try
            {
                /// chiude la connessione
                this.CConnSQL.Close();
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// metodo per recuperare la lista dei filtri
        /// </summary>
        /// <param name="cListFilter"></param>
        /// <returns></returns>
        public bool GetListFilter(ref List<CMSFilter> cListFilter)
        {
            // The list is replaced before any check, so on every false return the caller holds an
            // empty list, never null or the list passed in.
            cListFilter = new List<CMSFilter>();
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;
            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            // The table name is the company's CsId with FILSPE_CLI appended, so a CsId of "A1"
            // gives A1FILSPE_CLI; the id goes into the text, while row values in the other methods
            // go through parameters.
            string csQuery = @"SELECT * FROM " + cAzi.CsId + "FILSPE_CLI";// select * from filtro

            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            try
            {
                OleDbDataReader cSqlReader = cSqlCommand.ExecuteReader();
                // An empty table returns false before the close below, so the connection stays
                // open and a later call on this instance still passes the connection check.
                if (!cSqlReader.HasRows)
                    return false;

                while (cSqlReader.Read())
                {
                    // Every column goes through CMSUtils.ValidateString, so the validity dates are
                    // held as strings, in whatever text form that helper produces.
                    CMSFilter cFilter = new CMSFilter();

                    /// aggiorno l'id del filtro 
                    cFilter.CsId = CMSUtils.ValidateString(cSqlReader["FLCODICE"]);

                    // aggiorno il nome del filtro 
                    cFilter.CsFilterName = CMSUtils.ValidateString(cSqlReader["FLDESCRI"]);
                    /// aggiorno la condizione del filtro 
                    cFilter.CsQuery = CMSUtils.ValidateString(cSqlReader["FLFRASQL"]);
                    /// aggiorno la validità del filtro 
                    cFilter.DataDa = CMSUtils.ValidateString(cSqlReader["FLDAT_DA"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataA = CMSUtils.ValidateString(cSqlReader["FLDAT_AL"]);

                    // aggiungo il filtro alla lista
                    cListFilter.Add(cFilter);

                }
                /// rilascia la memoria utilizzata 
                cSqlReader.Dispose();
                // After this the instance has no open connection; a second data call returns false
                // until OpenConnection runs again.
                this.CloseConnection();
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// SqlClient twin of GetListFilter, with the same table name and column mapping, closing
        /// through CloseConnection_SQL instead.
        /// </summary>
        public bool GetListFilter_SQL(ref List<CMSFilter> cListFilter)
        {
            cListFilter = new List<CMSFilter>();
            bool bRet = false;
            /// controllo connessione
            if (this.CConnSQL == null || this.CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;
            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            string csQuery = @"SELECT * FROM " + cAzi.CsId + "FILSPE_CLI";// select * from filtro

            System.Data.SqlClient.SqlCommand cSqlCommand = new System.Data.SqlClient.SqlCommand(csQuery, this.CConnSQL);
            try
            {
                System.Data.SqlClient.SqlDataReader cSqlReader = cSqlCommand.ExecuteReader();
                // The reader and command are disposed before this early return, but the connection
                // still stays open.
                if (!cSqlReader.HasRows)
                {
                    cSqlReader.Dispose();
                    cSqlCommand.Dispose();
                    return false;
                }


                while (cSqlReader.Read())
                {
                    CMSFilter cFilter = new CMSFilter();

                    /// aggiorno l'id del filtro 
                    cFilter.CsId = CMSUtils.ValidateString(cSqlReader["FLCODICE"]);

                    // aggiorno il nome del filtro 
                    cFilter.CsFilterName = CMSUtils.ValidateString(cSqlReader["FLDESCRI"]);
                    /// aggiorno la condizione del filtro 
                    cFilter.CsQuery = CMSUtils.ValidateString(cSqlReader["FLFRASQL"]);
                    /// aggiorno la validità del filtro 
                    cFilter.DataDa = CMSUtils.ValidateString(cSqlReader["FLDAT_DA"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataA = CMSUtils.ValidateString(cSqlReader["FLDAT_AL"]);

                    // aggiungo il filtro alla lista
                    cListFilter.Add(cFilter);

                }
                /// rilascia la memoria utilizzata 
                cSqlReader.Dispose();
                cSqlCommand.Dispose();
                this.CloseConnection_SQL();
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// restituisce la lista dei filtri validi ( in base alla validità )
        /// </summary>
        /// <param name="cListFilter"></param>
        /// <returns></returns>
        public bool GetValidListFilter(ref List<CMSFilter> cListFilter)
        {
            // Keeps only filters whose range includes today: FLDAT_DA on or before today and
            // FLDAT_AL on or after it.
            cListFilter = new List<CMSFilter>();
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;
            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            // Today's date is bound twice as a parameter, in the order of the "?" in the text.
            string csCondizione = "( FLDAT_DA <= ? ) AND ( FLDAT_AL >= ? )";
            string csQuery = @"SELECT * FROM " + cAzi.CsId + "FILSPE_CLI WHERE " + csCondizione;

            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            // OleDb ignores the "?" names and binds by position, so the first value fills the
            // FLDAT_DA test and the second the FLDAT_AL test; a filter running from the first to
            // the last day of the current month matches on every day of that month, one that ended
            // yesterday does not.
            cSqlCommand.Parameters.AddWithValue("?", System.DateTime.Today);
            cSqlCommand.Parameters.AddWithValue("?", System.DateTime.Today);
            try
            {
                OleDbDataReader cSqlReader = cSqlCommand.ExecuteReader();
                // With no valid filters the method returns false with an empty list and leaves the
                // connection open.
                if (!cSqlReader.HasRows)
                    return false;

                while (cSqlReader.Read())
                {
                    CMSFilter cFilter = new CMSFilter();

                    /// aggiorno l'id del filtro 
                    cFilter.CsId = CMSUtils.ValidateString(cSqlReader["FLCODICE"]);
                    // aggiorno il nome del filtro 
                    cFilter.CsFilterName = CMSUtils.ValidateString(cSqlReader["FLDESCRI"]);
                    /// aggiorno la condizione del filtro 
                    cFilter.CsQuery = CMSUtils.ValidateString(cSqlReader["FLFRASQL"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataDa = CMSUtils.ValidateString(cSqlReader["FLDAT_DA"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataA = CMSUtils.ValidateString(cSqlReader["FLDAT_AL"]);

                    // aggiungo il filtro alla lista
                    cListFilter.Add(cFilter);

                }
                /// rilascia la memoria utilizzata 
                this.CloseConnection();
                // True is reached only when the query ran and produced at least one row.
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }


        /// <summary>
        /// restituisce la lista dei filtri non validi ( logicamente in base alla validità )
        /// </summary>
        /// <param name="cListFilter"></param>
        /// <returns></returns>
        public bool GetNotValidListFilter(ref List<CMSFilter> cListFilter)
        {
            cListFilter = new List<CMSFilter>();
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;
            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            // The complement of GetValidListFilter: ranges starting after today or ending before
            // today. A row with both dates NULL appears in neither list, because both comparisons
            // yield unknown under SQL rules.
            string csCondizione = "( FLDAT_DA > ? ) OR ( FLDAT_AL < ? )";
            string csQuery = @"SELECT * FROM " + cAzi.CsId + "FILSPE_CLI WHERE " + csCondizione;

            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            // Same positional binding as GetValidListFilter: the first value fills the FLDAT_DA
            // test, the second the FLDAT_AL test.
            cSqlCommand.Parameters.AddWithValue("?", System.DateTime.Today);
            cSqlCommand.Parameters.AddWithValue("?", System.DateTime.Today);
            try
            {
                OleDbDataReader cSqlReader = cSqlCommand.ExecuteReader();
                if (!cSqlReader.HasRows)
                    return false;

                while (cSqlReader.Read())
                {
                    CMSFilter cFilter = new CMSFilter();

                    /// aggiorno l'id del filtro 
                    cFilter.CsId = CMSUtils.ValidateString(cSqlReader["FLCODICE"]);
                    // aggiorno il nome del filtro 
                    cFilter.CsFilterName = CMSUtils.ValidateString(cSqlReader["FLDESCRI"]);
                    /// aggiorno la condizione del filtro 
                    cFilter.CsQuery = CMSUtils.ValidateString(cSqlReader["FLFRASQL"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataDa = CMSUtils.ValidateString(cSqlReader["FLDAT_DA"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataA = CMSUtils.ValidateString(cSqlReader["FLDAT_AL"]);

                    // aggiungo il filtro alla lista
                    cListFilter.Add(cFilter);

                }
                /// rilascia la memoria utilizzata 
                this.CloseConnection();
                bRet = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Restituisce il filtro in base all'id passato
        /// </summary>
        /// <param name="csId"></param>
        /// <param name="cFilter"></param>
        /// <returns></returns>
        public bool GetFilterById(string csId, ref CMSFilter cFilter)
        {
            // cFilter is replaced with an empty CMSFilter first, so on any false return the caller
            // gets an empty object rather than null or its own.
            cFilter = new CMSFilter();
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;

            /// controllo id
            if (String.IsNullOrEmpty(csId))
                return bRet;

            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            // The code is bound through the single "?" marker; the table name is built as in
            // GetListFilter.
            string csQuery = @"SELECT * FROM " + cAzi.CsId + "FILSPE_CLI WHERE FLCODICE = ?";
            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            cSqlCommand.Parameters.AddWithValue("?", csId);
            try
            {
                OleDbDataReader cSqlReader = cSqlCommand.ExecuteReader();
                // An unknown code returns false with the connection left open.
                if (!cSqlReader.HasRows)
                    return false;

                // Each row overwrites the same object, so if several rows share a code the last
                // one read is returned.
                while (cSqlReader.Read())
                {

                    /// aggiorno l'id del filtro 
                    cFilter.CsId =CMSUtils.ValidateString( cSqlReader["FLCODICE"]);
                    // aggiorno il nome del filtro 
                    cFilter.CsFilterName = CMSUtils.ValidateString(cSqlReader["FLDESCRI"]);
                    /// aggiorno la condizione del filtro 
                    cFilter.CsQuery = CMSUtils.ValidateString(cSqlReader["FLFRASQL"]);
                    /// aggiorno la validità del filtro 
                    cFilter.DataDa = CMSUtils.ValidateString(cSqlReader["FLDAT_DA"]);

                    /// aggiorno la validità del filtro 
                    cFilter.DataA = CMSUtils.ValidateString(cSqlReader["FLDAT_AL"]);

                }
                /// aggiorna
                bRet = true;
                /// rilascia la memoria utilizzata 
                this.CloseConnection();

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// metodo per aggioranre i filtri
        /// </summary>
        /// <param name="csId"></param>
        /// <param name="csNome"></param>
        /// <param name="csFilterContent"></param>
        /// <param name="csDataDa"></param>
        /// <param name="csDataA"></param>
        /// <returns></returns>
        public bool UpdateFilterById(string csId, string csNome, string csFilterContent, string csDataDa, string csDataA)
        {
            // Overwrites description, SQL text and both dates of the row whose FLCODICE equals
            // csId; the code itself is never changed.
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;

            /// controllo id
            if (String.IsNullOrEmpty(csId))
                return bRet;
            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            // OleDb fills the "?" markers by position, so the Add calls below must follow this
            // order: description, SQL text, start date, end date, then the code for the WHERE
            // clause.
            string csQuery = @"Update " + cAzi.CsId + "FILSPE_CLI SET FLDESCRI = ?, FLFRASQL = ?, FLDAT_DA = ?, FLDAT_AL = ? WHERE FLCODICE = ?";
            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            // Null arguments are stored as empty strings rather than DBNull; the dates are
            // likewise passed as strings.
            cSqlCommand.Parameters.AddWithValue("?", csNome ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csFilterContent ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csDataDa ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csDataA ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csId);
            try
            {
                int iRighe = cSqlCommand.ExecuteNonQuery();
                // Zero rows (unknown code) or more than one (shared code) count as failure; that
                // return skips the close, and rows already updated stay updated.
                if (iRighe != 1)
                    return false;

                else
                {
                    bRet = true;
                }

                /// rilascia la memoria utilizzata 
                this.CloseConnection();

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// metodo per l'inserimento del filtro
        /// </summary>
        /// <param name="csName"></param>
        /// <param name="csFilterContent"></param>
        /// <param name="csDataDa"></param>
        /// <param name="csDataA"></param>
        /// <returns></returns>
        public bool InsertFilter(string csName, string csFilterContent, string csDataDa, string csDataA)
        {
            // Adds a filter row; FLCODICE is not in the column list, so the code comes from the
            // table and is not returned to the caller.
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;

            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            string csQuery = @"Insert into " + cAzi.CsId + "FILSPE_CLI ( FLDESCRI, FLFRASQL,FLDAT_DA,FLDAT_AL ) Values ( ?,?,?,? )";
            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            // The four values fill the markers by position, in the order of the column list above;
            // nulls become empty strings.
            cSqlCommand.Parameters.AddWithValue("?", csName ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csFilterContent ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csDataDa ?? string.Empty);
            cSqlCommand.Parameters.AddWithValue("?", csDataA ?? string.Empty);
            try
            {
                int iRighe = cSqlCommand.ExecuteNonQuery();
                // Any count other than one is a failure and returns before the close, so the
                // connection stays open.
                if (iRighe != 1)
                    return false;

                else
                {
                    bRet = true;
                }
                /// rilascia la memoria utilizzata 
                this.CloseConnection();

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// metodo per la cancellazione di un filtro
        /// </summary>
        /// <param name="csId"></param>
        /// <returns></returns>
        public bool DeleteFilterById(string csId)
        {
            // Removes the row whose FLCODICE equals csId and succeeds only when exactly one row is
            // deleted.
            bool bRet = false;
            /// controllo connessione
            if (this.CConn == null || this.CConn.State != System.Data.ConnectionState.Open)
                return bRet;
            CMSAzienda cAzi = App.CDocument.CAziendaCorrente;
            string csQuery = @"DELETE FROM " + cAzi.CsId + "FILSPE_CLI WHERE FLCODICE = ?";
            OleDbCommand cSqlCommand = new OleDbCommand(csQuery, this.CConn);
            // There is no empty-id check here, unlike UpdateFilterById; a null id is sent as an
            // empty string.
            cSqlCommand.Parameters.AddWithValue("?", csId ?? string.Empty);
            try
            {
                // When the count is not one the method returns false with the connection still
                // open; with several matches those rows are already deleted.
                int iRighe = cSqlCommand.ExecuteNonQuery();
                // c'è stato qualche errore la riga non è stata cancellata
                if (iRighe != 1)
                    return bRet;

                bRet = true;
                /// rilascia la memoria utilizzata 
                this.CloseConnection();

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                bRet = false;
                // This return gives the same result as falling through to the end of the method.
                return bRet;
            }
            return bRet;
        }


        #endregion
    }
}
