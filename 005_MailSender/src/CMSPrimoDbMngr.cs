/*
 * Reads company and customer data and queues outgoing emails, over either an OleDb connection or a
 * SqlConnection, chosen by App.CDocument.CsDBType ("0" for OleDb, "1" for SQL). OpenConnection
 * must run first. Each query method checks that its own connection is open and returns false if it
 * is not. Methods without a suffix use m_cConn, the _SQL twins use m_cConnSQL, and
 * isInternetWorking branches on the type itself. GetCurAzienda supplies the company code that
 * prefixes the customer table read by the recipient list methods, and InsertEmail writes rows into
 * the EMAIL_CODA queue table. Errors are logged through PTLogSupp and shown in a message box
 * instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using MailSender.Utility;
using System.Windows;
using System.Data.SqlClient;
using System.Data;
using System.Runtime.InteropServices;

namespace MailSender
{
    /// <summary>
    /// Holds at most one open connection per back end. Every public method reports success as a
    /// bool, and results come back through ref parameters.
    /// </summary>
    public class CMSPrimoDbMngr
    {
        #region Const

        /// <summary>
        /// Name of the email queue table that InsertEmail and InsertEmail_SQL write to. The CODA_*
        /// names below are its columns, listed in the same order as the INSERT parameters.
        /// </summary>
        private string TABLE_CODA_PRIMO = "EMAIL_CODA";
        private string CODA_IDAZ = "ECCODAZI";
        private string CODA_ITYPE_EMAIL = "ECTIPEMA";
        private string CODA_COD_CLIENTE = "ECCODCLI";
        private string CODA_DESC_CLI = "ECDESCLI";
        private string CODA_IND_EMAIL = "ECINDEMA";
        private string CODA_BODY = "EC_TESTO";
        private string CODA_ALLEGATO = "ECALLEGA";
        private string CODA_SUBJECT = "ECOGGEMA";
        /// <summary>
        /// Single-row settings table. It is read by isInternetWorking and joined to the company
        /// table in GetCurAzienda.
        /// </summary>
        private string TABLE_COM_UNI = "COM_UNICA";
        private string COMUNI_INTERNET = "CUINTERN";

        #endregion

        #region private members

        /// <summary>
        /// OleDb connection, created only when the DB type is "0". The unsuffixed methods require
        /// it to be open.
        /// </summary>
        OleDbConnection m_cConn;
        /// <summary>
        /// SQL Server connection, created only when the DB type is "1". The _SQL methods require it
        /// to be open.
        /// </summary>
        SqlConnection m_cConnSQL;
 
        /// <summary>
        /// Win32 call that reports whether the machine has a network connection. Only
        /// IsConnectedToInternet uses it.
        /// </summary>
        [DllImport("wininet.dll")]
        private extern static bool InternetGetConnectedState(out int Description, int ReservedValue);

    

        #endregion 
	

        /// <summary>
        /// Exposes the OleDb connection so callers can reuse or replace it. Replacing it changes
        /// what every unsuffixed method queries.
        /// </summary>
        public OleDbConnection CConn
        {
            get { return m_cConn; }
            set { m_cConn = value; }
        }

        public SqlConnection CConnSQL
        {
            get { return m_cConnSQL; }
            set { m_cConnSQL = value; }
        }

        /// <summary>
        /// Metodo per l'apertura della connessione
        /// </summary>
        public bool OpenConnection()
        {

            bool bRes = false;

            try
            {
                // A type other than "0" or "1" opens nothing, yet the method still returns true.
                if (App.CDocument.CsDBType=="0")
                {
                    m_cConn = new OleDbConnection(App.CDocument.CsConnString);
                    m_cConn.Open();
                }
                else if (App.CDocument.CsDBType == "1")
                {
                    m_cConnSQL = new SqlConnection(App.CDocument.CsConnString);
                    m_cConnSQL.Open();
                }             
                
                bRes = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                // The message shows the connection string without its first character and without
                // its last ten characters.
                MessageBox.Show("Errore in fase di connessione al database di primo. Nessun db è presente all'indirizzo: " + App.CDocument.CsConnString.Substring(1, App.CDocument.CsConnString.Length - 10));
                bRes = false;
            }

            return bRes;
        }

        /// <summary>
        /// Metodo per la chiusura della connessione al database di primo
        /// </summary>
        public bool CloseConnection()
        {

            bool bRes = false;

            // A missing or already closed connection counts as failure, so a repeated close
            // returns false.
            if (this.CConn == null || this.CConn.State != ConnectionState.Open)
            {
                return bRes;
            }

            try
            {
                this.CConn.Close();
                bRes = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + ex.StackTrace);
                bRes = false;
            }

            return bRes;
        }

        /// <summary>
        /// Metodo per la chiusura della connessione al database di primo
        /// </summary>
        public bool CloseConnection_SQL()
        {

            bool bRes = false;

            // Same guard as CloseConnection, applied to the SQL connection.
            // GetListDestinatariValidi_SQL calls this after a successful read.
            if (this.CConnSQL == null || this.CConnSQL.State != ConnectionState.Open)
            {
                return bRes;
            }

            try
            {
                this.CConnSQL.Close();
                bRes = true;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + ex.StackTrace);
                bRes = false;
            }

            return bRes;
        }


        /// <summary>
        /// Metodo per verificare se l'invio via internet è abilitato
        /// </summary>
        public bool isInternetWorking()
        {

            bool bRes = false;

            String csSql;
            OleDbCommand cComm;
            OleDbDataReader cRead;
            SqlCommand cCommSQL;
            SqlDataReader cReadSQL;
            int nCount;
            bool achkNetworkUp;
            
 
            // Only the branch matching the configured DB type runs. Any other type falls through
            // to the final return false.
            if (App.CDocument.CsDBType == "0")
            {
                if (this.CConn == null || this.CConn.State != ConnectionState.Open)
	            {
		            return false;
	            }

                csSql = "SELECT * FROM " + TABLE_COM_UNI;
                cComm = new OleDbCommand(csSql, CConn);

                try
                {
                    cRead = cComm.ExecuteReader();
                    // An empty settings table means sending over the internet is treated as
                    // disabled.
                    if (!cRead.HasRows)
                    {
                        cRead.Close();
                        return false;
                    }

                    nCount = 0;
                    achkNetworkUp = false;
                    // Every row is read so they can be counted. The flag keeps the value of the
                    // last row.
                    while (cRead.Read())
                    {
                        ++nCount;
                        achkNetworkUp = CMSUtils.ValidateBool(cRead[COMUNI_INTERNET]);
                    }
                    cRead.Close();

                    // Only a table with exactly one row is trusted. Both zero rows and several
                    // rows give false.
                    if (nCount != 1)
                    {
                        return false;
                    }

                    return achkNetworkUp;

                }
                catch (Exception ex)
                {
                    PTLogSupp.WriteLogException(ex);
                    MessageBox.Show(ex.StackTrace);
                    // After an error the method falls through to the final return, which gives
                    // false.
                    bRes = false;
                }


            }
            else if (App.CDocument.CsDBType == "1")
            {
                if (this.CConnSQL == null || this.CConnSQL.State != ConnectionState.Open)
                {
                    return false;
                }

                csSql = "SELECT * FROM " + TABLE_COM_UNI;
                cCommSQL = new SqlCommand(csSql, CConnSQL);

                try
                {
                    cReadSQL = cCommSQL.ExecuteReader();
                    if (!cReadSQL.HasRows)
                    {
                        cReadSQL.Dispose();
                        cCommSQL.Dispose();
                        return false;
                    }

                    nCount = 0;
                    achkNetworkUp = false;
                    while (cReadSQL.Read())
                    {
                        ++nCount;
                        achkNetworkUp = CMSUtils.ValidateBool(cReadSQL[COMUNI_INTERNET]);
                    }
                    cReadSQL.Dispose();
                    cCommSQL.Dispose();

                    // Same single-row rule as the OleDb branch: with two rows the result is false
                    // even if both flags are set.
                    if (nCount != 1)
                    {
                        return false;
                    }

                    return achkNetworkUp;

                }
                catch (Exception ex)
                {
                    PTLogSupp.WriteLogException(ex);
                    MessageBox.Show(ex.StackTrace);
                    bRes = false;
                }
            }

            return bRes;
        }

        /// <summary>
        /// Metodo per recuperare i dati relativi all'azienda
        /// </summary>
        /// <returns>False: se non ci sono dati, true: se ci sono dati </returns>
        public bool GetCurAzienda(ref CMSAzienda cAzienda)
        {
            // On this and every other early false return, cAzienda is left as the caller passed
            // it.
            if (this.CConn == null || this.CConn.State != ConnectionState.Open)
            {
                return false;
            }


            // The inner join keeps only company rows whose code matches the one in COM_UNICA. An
            // unmatched code therefore yields no rows.
            String csSql = "SELECT COM_UNICA.CUCODAZI, ANA_AZIENDE.* FROM (COM_UNICA INNER JOIN ANA_AZIENDE ON COM_UNICA.CUCODAZI = ANA_AZIENDE.AZCODAZI)";

            OleDbCommand cComm = new OleDbCommand(csSql, CConn);

            try	
            {
                OleDbDataReader cRead = cComm.ExecuteReader();

                if (!cRead.HasRows)
                {
                    cRead.Close();
                    cComm.Dispose();

                    return false;
                }

                int nCount = 0;

                // The object is replaced only after rows are known to exist. Each further row
                // overwrites the same fields.
                cAzienda = new CMSAzienda();

                while (cRead.Read())
                {
                    cAzienda.CsId = CMSUtils.ValidateString(cRead["AZCODAZI"]);
                    cAzienda.CsUser = CMSUtils.ValidateString(cRead["AZSMSUSR"]);
                    cAzienda.CsPwd = CMSUtils.ValidateString(cRead["AZSMSPSW"]);
                    cAzienda.CsCell = CMSUtils.ValidateString(cRead["AZSMSMIT"]);
                    cAzienda.CsNome = CMSUtils.ValidateString(cRead["AZRAGAZI"]);
                    cAzienda.BAbilitSendSems = CMSUtils.ValidateBool(cRead["AZSMSABILIT"]);
                    cAzienda.BcreditoEstero = CMSUtils.ValidateBool(cRead["AZSMSCREEST"]);
                    cAzienda.CsEmail1 = CMSUtils.ValidateString(cRead["AZSMSEMAILNOTIF1"]);
                    cAzienda.CsEmail2 = CMSUtils.ValidateString(cRead["AZSMSEMAILNOTIF2"]);
                    cAzienda.CsNameMitt = CMSUtils.ValidateString(cRead["AZMAILMITTEN"]);
                    cAzienda.CsIndEmail = CMSUtils.ValidateString(cRead["AZMAILINDMITT"]);
                    cAzienda.CsSmtp = CMSUtils.ValidateString(cRead["AZMAILSMTP"]);
                    cAzienda.CsPorta = CMSUtils.ValidateString(cRead["AZMAILPORTA"]);
                    cAzienda.BServerAut = CMSUtils.ValidateBool(cRead["AZMAILAUTENT"]);
                    cAzienda.BUseSSL = CMSUtils.ValidateBool(cRead["AZSSL"]);

                    // The SMTP login fields are read only when authentication is enabled.
                    // Otherwise they keep the defaults of a new CMSAzienda.
                    if (cAzienda.BServerAut)
                    {
                        cAzienda.CsEmailUser = CMSUtils.ValidateString(cRead["AZMAILUSRAUT"]);
                        cAzienda.CsEmailPwd = CMSUtils.ValidateString(cRead["AZMAILPSWAUT"]);
                    }

                    ++nCount;
                }

                cRead.Close();
                cComm.Dispose();

                // With more than one matching row the method reports failure, but cAzienda has
                // already been replaced and holds the last row's values.
                if (nCount > 1)
                {
                    return false;
                }


            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                return false;                
            }

            return true;
        }


        /// <summary>
        /// Metodo per recuperare i dati relativi all'azienda
        /// </summary>
        /// <returns>False: se non ci sono dati, true: se ci sono dati </returns>
        public bool GetCurAzienda_SQL(ref CMSAzienda cAzienda)
        {
            if (this.CConnSQL == null || this.CConnSQL.State != ConnectionState.Open)
            {
                return false;
            }


            // Same query as the OleDb version. Its parenthesised join syntax is accepted by both
            // back ends.
            String csSql = "SELECT COM_UNICA.CUCODAZI, ANA_AZIENDE.* FROM (COM_UNICA INNER JOIN ANA_AZIENDE ON COM_UNICA.CUCODAZI = ANA_AZIENDE.AZCODAZI)";

            SqlCommand cCommSQL = new SqlCommand(csSql, CConnSQL);

            try
            {
                SqlDataReader cReadSQL = cCommSQL.ExecuteReader();

                if (!cReadSQL.HasRows)
                {
                    cReadSQL.Close();
                    cCommSQL.Dispose();

                    return false;
                }

                int nCount = 0;

                cAzienda = new CMSAzienda();

                while (cReadSQL.Read())
                {
                    cAzienda.CsId = CMSUtils.ValidateString(cReadSQL["AZCODAZI"]);
                    cAzienda.CsUser = CMSUtils.ValidateString(cReadSQL["AZSMSUSR"]);
                    cAzienda.CsPwd = CMSUtils.ValidateString(cReadSQL["AZSMSPSW"]);
                    cAzienda.CsCell = CMSUtils.ValidateString(cReadSQL["AZSMSMIT"]);
                    cAzienda.CsNome = CMSUtils.ValidateString(cReadSQL["AZRAGAZI"]);
                    cAzienda.BAbilitSendSems = CMSUtils.ValidateBool(cReadSQL["AZSMSABILIT"]);
                    cAzienda.BcreditoEstero = CMSUtils.ValidateBool(cReadSQL["AZSMSCREEST"]);
                    cAzienda.CsEmail1 = CMSUtils.ValidateString(cReadSQL["AZSMSEMAILNOTIF1"]);
                    cAzienda.CsEmail2 = CMSUtils.ValidateString(cReadSQL["AZSMSEMAILNOTIF2"]);
                    cAzienda.CsNameMitt = CMSUtils.ValidateString(cReadSQL["AZMAILMITTEN"]);
                    cAzienda.CsIndEmail = CMSUtils.ValidateString(cReadSQL["AZMAILINDMITT"]);
                    cAzienda.CsSmtp = CMSUtils.ValidateString(cReadSQL["AZMAILSMTP"]);
                    cAzienda.CsPorta = CMSUtils.ValidateString(cReadSQL["AZMAILPORTA"]);
                    cAzienda.BServerAut = CMSUtils.ValidateBool(cReadSQL["AZMAILAUTENT"]);
                    cAzienda.BUseSSL = CMSUtils.ValidateBool(cReadSQL["AZSSL"]);

                    if (cAzienda.BServerAut)
                    {
                        cAzienda.CsEmailUser = CMSUtils.ValidateString(cReadSQL["AZMAILUSRAUT"]);
                        cAzienda.CsEmailPwd = CMSUtils.ValidateString(cReadSQL["AZMAILPSWAUT"]);
                    }

                    ++nCount;
                }

                cReadSQL.Close();
                cCommSQL.Dispose();

                // Same single-row rule as GetCurAzienda: two joined rows give false, with cAzienda
                // already filled from the second.
                if (nCount > 1)
                {
                    return false;
                }


            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show(ex.StackTrace);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Metodo per recuperare la lista delle anagrafiche
        /// </summary>
        /// <param name="cFiltro">filtro da applicare</param>
        public bool GetListDestinatari(CMSFilter cFiltro, ref List<CMSDestinatari> cListDest)
        {

            // The list is replaced before any check, so on every failure the caller receives an
            // empty list.
            cListDest = new List<CMSDestinatari>();
            bool bRet = false;

            if (this.CConn == null || this.CConn.State != ConnectionState.Open)
            {
                return bRet;
            }

            CMSAzienda cAzienda = null;
            // The company code is needed to form the table name. Without a single valid company
            // row the method stops here.
            bRet = GetCurAzienda(ref cAzienda);
            if (!bRet)
            {
                return false;
            }

            // Restricts the query to rows whose ANTIPCON is 'C'. The filter text is then appended
            // as an extra condition inside parentheses.
            string csBaseWhereCondition = "(ANTIPCON  = 'C')";	// SOLO CLIENTI
            if (cFiltro != null)
                csBaseWhereCondition += " AND (" + cFiltro.CsQuery + ")";

            // The table name is the company code followed by CONTI. For example, a code of "01"
            // queries 01CONTI.
            string csExtraWhere = "SELECT * FROM " + cAzienda.CsId + "CONTI WHERE(" + csBaseWhereCondition + ")";
            OleDbCommand cComm = new OleDbCommand(csExtraWhere, CConn);

            try
            {

                OleDbDataReader cRead = cComm.ExecuteReader();

                // No matching rows counts as failure, not as an empty success.
                if (!cRead.HasRows)
                {
                    cRead.Close();
                    return false;
                }

                while (cRead.Read())
                {
                    // Every matching row is added whether or not its email is valid. Sesso is
                    // filled only in this method.
                    CMSDestinatari cRecord = new CMSDestinatari()
                                            {
                                                CsId = CMSUtils.ValidateString(cRead["ANCODICE"]),
                                                CsDescr = CMSUtils.ValidateString(cRead["ANDESCRI"]),
                                                CsDisplayName = CMSUtils.ValidateString(cRead["ANDESCR2"]),   
                                                CsAddress = CMSUtils.ValidateString(cRead["AN_EMAIL"]),
                                                CsSesso = CMSUtils.ValidateString(cRead["AN_SESSO"])
                       
                                            };
                    cListDest.Add(cRecord);
                }

                cRead.Close();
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
        /// Metodo per inserire una mail nella coda
        /// </summary>
        public bool InsertEmail(List<CMSEmailData> cListEmail, 
                                ref int nFailed,
                                ref int nAccodati)
        {

            // Returns false only when the connection is unavailable. Once the loop starts, the
            // result is always true and problems show up only in the counters.
            if (this.CConn == null || this.CConn.State != ConnectionState.Open)
            {
                return false;
            }


            foreach (CMSEmailData cMail in cListEmail)
            {

                // The statement is rebuilt for each mail. The positional "?" markers are bound in
                // the order the parameters are added, not by their names.
                string csSqlStatement = "INSERT INTO " + TABLE_CODA_PRIMO +
                                " (" +
                                CODA_IDAZ + "," +
                                CODA_ITYPE_EMAIL + "," +
                                CODA_COD_CLIENTE + "," +
                                CODA_DESC_CLI + "," +
                                CODA_IND_EMAIL + "," +
                                CODA_BODY + "," +
                                CODA_ALLEGATO + "," +
                                CODA_SUBJECT +
                                ")" + " " + " VALUES (?,?,?,?,?,?,?,?)";


                OleDbCommand cComm = new OleDbCommand(csSqlStatement, CConn);
                // Null fields are stored as empty strings, so no column receives a NULL from this
                // method.
                cComm.Parameters.AddWithValue("@codazi", cMail.CsCodAzienda ?? string.Empty);
                cComm.Parameters.AddWithValue("@tipema", cMail.CsTipoEmail ?? string.Empty);
                cComm.Parameters.AddWithValue("@codcli", cMail.CsCodCliente ?? string.Empty);
                cComm.Parameters.AddWithValue("@descli", cMail.CsDescrCliente ?? string.Empty);
                cComm.Parameters.AddWithValue("@indema", cMail.CsIndEmail ?? string.Empty);
                cComm.Parameters.AddWithValue("@testo", cMail.CsTesto ?? string.Empty);
                cComm.Parameters.AddWithValue("@allega", cMail.CsAllegato ?? string.Empty);
                cComm.Parameters.AddWithValue("@oggema", cMail.CsSubject ?? string.Empty);

                try
                {
                    int nRes = cComm.ExecuteNonQuery();
                    // A row count other than 1 raises nFailed, and nAccodati is still raised as
                    // well. An exception raises only nFailed.
                    if (nRes != 1)
                        ++nFailed;

                    ++nAccodati;
                }
                catch (Exception ex)
                {
                    PTLogSupp.WriteLogException(ex);
                    MessageBox.Show(ex.StackTrace);
                    // A failure on one mail is logged and the loop moves on to the next, so one
                    // mail does not stop the batch.
                    ++nFailed;
                }
            }

            return true;
        }

        /// <summary>
        /// Metodo per inserire una mail nella coda SQL
        /// </summary>
        public bool InsertEmail_SQL(List<CMSEmailData> cListEmail,
                                ref int nFailed,
                                ref int nAccodati)
        {

            // Same contract as InsertEmail: false only when the SQL connection is unavailable,
            // true after the loop.
            if (this.CConnSQL == null || this.CConnSQL.State != ConnectionState.Open)
            {
                return false;
            }


            foreach (CMSEmailData cMail in cListEmail)
            {

                string csSqlStatement = "INSERT INTO " + TABLE_CODA_PRIMO +
                                " (" +
                                CODA_IDAZ + "," +
                                CODA_ITYPE_EMAIL + "," +
                                CODA_COD_CLIENTE + "," +
                                CODA_DESC_CLI + "," +
                                CODA_IND_EMAIL + "," +
                                CODA_BODY + "," +
                                CODA_ALLEGATO + "," +
                                CODA_SUBJECT +
                                ")" + " " + " VALUES (@codazi,@tipema,@codcli,@descli,@indema,@testo,@allega,@oggema)";

                SqlCommand cCommSQL = new SqlCommand(csSqlStatement, CConnSQL);
                cCommSQL.Parameters.AddWithValue("@codazi", cMail.CsCodAzienda ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@tipema", cMail.CsTipoEmail ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@codcli", cMail.CsCodCliente ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@descli", cMail.CsDescrCliente ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@indema", cMail.CsIndEmail ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@testo", cMail.CsTesto ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@allega", cMail.CsAllegato ?? string.Empty);
                cCommSQL.Parameters.AddWithValue("@oggema", cMail.CsSubject ?? string.Empty);

                try
                {
                    int nRes = cCommSQL.ExecuteNonQuery();
                    if (nRes != 1)
                        ++nFailed;

                    // A row count other than 1 increments both counters. Disposal runs only on
                    // this successful path.
                    ++nAccodati;

                    cCommSQL.Dispose();
                }
                catch (Exception ex)
                {
                    PTLogSupp.WriteLogException(ex);
                    MessageBox.Show(ex.StackTrace);
                    ++nFailed;
                }
            }

            return true;
        }

        /// <summary>
        /// Static and independent of any database. It returns only the Win32 connected flag and
        /// discards the state flags written to con.
        /// </summary>
        public static bool IsConnectedToInternet()
        {
            int con;
            return InternetGetConnectedState(out con, 0);
        }


        /// <summary>
        /// Like GetListDestinatari, but it keeps only rows whose AN_EMAIL passes
        /// CMSUtils.IsValidEmail, and it uses the filter differently.
        /// </summary>
        public bool GetListDestinatariValidi(CMSFilter cFiltro, ref List<CMSDestinatari> cListDest)
        {
            cListDest = new List<CMSDestinatari>();
            bool bRet = false;

            if (this.CConn == null || this.CConn.State != ConnectionState.Open)
            {
                return bRet;
            }

            CMSAzienda cAzienda = null;
            bRet = GetCurAzienda(ref cAzienda);
            if (!bRet)
            {
                return false;
            }

            string csBaseWhereCondition = "(ANTIPCON  = 'C')";	// SOLO CLIENTI
            // An empty CsQuery is ignored here, so no empty condition is appended.
            if (cFiltro != null && !string.IsNullOrEmpty(cFiltro.CsQuery))
                csBaseWhereCondition += " AND (" + cFiltro.CsQuery + ")";

            string csExtraWhere = string.Empty;
            // A non-empty CsQuery is executed as the complete SQL statement. Only without a filter
            // does the default query run, sorted by ANDESCRI.
            if (cFiltro != null && !string.IsNullOrEmpty(cFiltro.CsQuery))
            {
               csExtraWhere = cFiltro.CsQuery;
            }
            else
            {
                csExtraWhere = "SELECT * FROM " + cAzienda.CsId + "CONTI WHERE(" + csBaseWhereCondition + ") ORDER BY ANDESCRI ASC";
            }

            OleDbCommand cComm = new OleDbCommand(csExtraWhere, CConn);

            try
            {

                OleDbDataReader cRead = cComm.ExecuteReader();

                if (!cRead.HasRows)
                {
                    cRead.Close();
                    return false;
                }

                while (cRead.Read())
                {
                    string csMail = CMSUtils.ValidateString(cRead["AN_EMAIL"]);
                    // Rows with an empty or malformed address are skipped silently, so a success
                    // can still return an empty list.
                    if (!string.IsNullOrEmpty(csMail) && CMSUtils.IsValidEmail(csMail))
                    {
                        CMSDestinatari cRecord = new CMSDestinatari()
                        {
                            CsId = CMSUtils.ValidateString(cRead["ANCODICE"]),
                            CsDescr = CMSUtils.ValidateString(cRead["ANDESCRI"]),
                            CsDisplayName = CMSUtils.ValidateString(cRead["ANDESCR2"]),
                            CsAddress = CMSUtils.ValidateString(cRead["AN_EMAIL"]),

                        };

                        cListDest.Add(cRecord);
                    }
                }

                cRead.Close();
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
        /// SQL Server twin of GetListDestinatariValidi. Unlike the OleDb version, it closes the SQL
        /// connection after a successful read.
        /// </summary>
        public bool GetListDestinatariValidi_SQL(CMSFilter cFiltro, ref List<CMSDestinatari> cListDest)
        {
            cListDest = new List<CMSDestinatari>();
            bool bRet = false;

            if (this.CConnSQL == null || this.CConnSQL.State != ConnectionState.Open)
            {
                return bRet;
            }

            CMSAzienda cAzienda = null;
            bRet = GetCurAzienda_SQL(ref cAzienda);
            if (!bRet)
            {
                return false;
            }

            string csBaseWhereCondition = "(ANTIPCON  = 'C')";	// SOLO CLIENTI
            if (cFiltro != null && !string.IsNullOrEmpty(cFiltro.CsQuery))
                csBaseWhereCondition += " AND (" + cFiltro.CsQuery + ")";

            string csExtraWhere = string.Empty;
            if (cFiltro != null && !string.IsNullOrEmpty(cFiltro.CsQuery))
            {
                // The filter is run as the whole statement. The prefixed SET dateformat YMD makes
                // date strings parse as year-month-day, and replacing every '#' with a quote turns
                // Access-style #...# date literals into SQL string literals.
                csExtraWhere = "SET dateformat YMD " + cFiltro.CsQuery.Replace("#", "'");
            }
            else
            {
                // The default statement carries the same date-format prefix, so both paths run two
                // statements in one batch.
                csExtraWhere = "SET dateformat YMD SELECT * FROM " + cAzienda.CsId + "CONTI WHERE(" + csBaseWhereCondition + ") ORDER BY ANDESCRI ASC";
            }

            // Repeats the connection check right before building the command.
            if (this.CConnSQL == null || this.CConnSQL.State != ConnectionState.Open)
            {
                return false;
            }

            SqlCommand cCommSQL = new SqlCommand(csExtraWhere, CConnSQL);

            try
            {

                SqlDataReader cReadSQL = cCommSQL.ExecuteReader();

                if (!cReadSQL.HasRows)
                {
                    cReadSQL.Dispose();
                    cCommSQL.Dispose();
                    return false;
                }

                while (cReadSQL.Read())
                {
                    string csMail = CMSUtils.ValidateString(cReadSQL["AN_EMAIL"]);
                    if (!string.IsNullOrEmpty(csMail) && CMSUtils.IsValidEmail(csMail))
                    {
                        CMSDestinatari cRecord = new CMSDestinatari()
                        {
                            CsId = CMSUtils.ValidateString(cReadSQL["ANCODICE"]),
                            CsDescr = CMSUtils.ValidateString(cReadSQL["ANDESCRI"]),
                            CsDisplayName = CMSUtils.ValidateString(cReadSQL["ANDESCR2"]),
                            CsAddress = CMSUtils.ValidateString(cReadSQL["AN_EMAIL"]),
                        };

                        cListDest.Add(cRecord);
                    }
                }

                cReadSQL.Dispose();
                cCommSQL.Dispose();
                // Closes the shared SQL connection, so any later _SQL call fails its open-state
                // check until OpenConnection runs again. The close happens only on this success
                // path.
                CloseConnection_SQL();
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
    }
}
