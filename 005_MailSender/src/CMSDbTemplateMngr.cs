/*
 * Reads, inserts, updates and deletes rows of the EMAIL_TEMPLATE table, mapping each row to a
 * CMSEmailTemplate. It can use either an OleDb connection or a SqlClient connection; every method
 * without the _SQL suffix uses the OleDb one, and each _SQL twin repeats the same logic on the SQL
 * Server one. A constructor opens one connection, and each data method checks that it is still
 * open. Each method closes the connection after it succeeds, so a second call on the same instance
 * returns false unless OpenConnection or OpenConnection_SQL is called again. Errors are logged,
 * and most are also shown in a message box; they come back as false, not as exceptions.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Data.OleDb;
using System.Data.SqlClient;


namespace MailSender
{
    /// <summary>
    /// Gestiosce le operazioni da compiore sui tamplate Email
    /// </summary>
    public class CMSDbTemplateMngr
    {
        /// <summary>
        /// OleDb connection used by every method without the _SQL suffix; OpenConnection replaces
        /// it with a new object each time it is called.
        /// </summary>
        private OleDbConnection m_cConn;
        /// <summary>
        /// SqlClient connection used by the _SQL methods; OpenConnection_SQL replaces it with a new
        /// object each time it is called.
        /// </summary>
        private SqlConnection m_cConnSQL;

        #region Constructor
        public CMSDbTemplateMngr()
        {
            // Opens only the OleDb connection. On failure the user sees two message boxes: the
            // stack trace from OpenConnection, then this one.
            if (!OpenConnection())
            {
                MessageBox.Show("Impossibile aprire la connessione al db di primo");
            }
        }

        /// <summary>
        /// Con parametro mDbType: 0 -> Access, altrimenti SQL
        /// </summary>
        /// <param name="mDbType"></param>
        public CMSDbTemplateMngr(string mDbType)
        {
            // Only the exact string "0" picks OleDb; any other value, including null or "1", picks
            // SQL Server.
            if (mDbType == "0")
            {
                if (!OpenConnection())
                {
                    MessageBox.Show("Impossibile aprire la connessione al db di primo");
                }
            }
            else
            {
                // Both paths build their connection from the same App.CDocument.CsConnString, so
                // that string must suit whichever provider mDbType selects.
                if (!OpenConnection_SQL())
                {
                    MessageBox.Show("Impossibile aprire la connessione al db di primo");
                }
            }
        }
        #endregion
        //----------------------------
        //              GET
        //----------------------------
        #region GET
        public SqlConnection CConnSQL
        {
            get { return m_cConnSQL; }
            set { m_cConnSQL = value; }
        }

        /// <summary>
        /// The setters let a caller supply its own connection; the data methods only check that it
        /// is not null and that its State is Open.
        /// </summary>
        public OleDbConnection CConn
        {
            get { return m_cConn; }
            set { m_cConn = value; }
        }
        #endregion
        #region Connection MGR
        /// <summary>
        /// Apre la connessione al database
        /// </summary>
        /// <returns></returns>
        public bool OpenConnection()
        {
            bool bRet = false;

            try
            {
                // A new connection object is created on every call, so a caller can reopen after a
                // data method has closed the previous one.
                CConn = new OleDbConnection(App.CDocument.CsConnString);
                CConn.Open();
                bRet = true;
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                // A failure is logged and its stack trace is shown, then the method returns false;
                // no exception leaves this method.
                MessageBox.Show("Errore in fase di connessione al database di primo: " + e.StackTrace);
                bRet = false;
            }

            return bRet;
        }

        /// <summary>
        /// Apre la conessione al datatabase SQL
        /// </summary>
        /// <returns></returns>
        public bool OpenConnection_SQL()
        {
            bool bRet = false;

            try
            {
                // Same connection string as OpenConnection, but given to SqlConnection, which
                // expects SQL Server syntax.
                CConnSQL = new SqlConnection(App.CDocument.CsConnString);
                CConnSQL.Open();
                bRet = true;
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di connessione al database di primo: " + e.StackTrace);
                bRet = false;
            }

            return bRet;
        }
        /// <summary>
        /// Chiude la connessione al database
        /// </summary>
        /// <returns></returns>
        public bool CloseConnection()
        {
            bool bRet = false;

            // Returns false when there is nothing open to close, so false means either "was not
            // open" or "Close threw".
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open)
            {
                return bRet;
            }

            try
            {
                CConn.Close();
                bRet = true;
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + e.StackTrace);
                bRet = false;
            }

            return bRet;
        }
        /// <summary>
        /// Chiude la connessione al database SQL
        /// </summary>
        /// <returns></returns>
        public bool CloseConnection_SQL()
        {
            bool bRet = false;

            // Same rule as CloseConnection, checked on the SQL connection.
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
            {
                return bRet;
            }

            try
            {
                CConnSQL.Close();
                bRet = true;
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show("Errore in fase di rilascio della connessione al database di primo: " + e.StackTrace);
                bRet = false;
            }

            return bRet;
        }

        #endregion
        #region GestioneDati
        /// <summary>
        /// Restituisce la lista di template salvati su db
        /// </summary>
        /// <returns></returns>
        public bool GetListTemplate(ref List<CMSEmailTemplate> cListTempl)
        {
            // The caller's list is replaced with a new empty one before any check, so on every
            // false return the caller gets an empty list, never null or its old contents.
            cListTempl = new List<CMSEmailTemplate>();
            bool bRet = false;
            // Requires an open OleDb connection. A successful earlier call on this instance closes
            // it, so this check then fails at once.
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open) return bRet;

            string csQuery = "SELECT * " +
                            "FROM EMAIL_TEMPLATE";

            OleDbCommand cCmd = new OleDbCommand(csQuery, CConn);
            try
            {
                OleDbDataReader cReader = cCmd.ExecuteReader();
                // An empty table returns false with the empty list, and the connection stays open
                // because CloseConnection is not reached.
                if (!cReader.HasRows) { cReader.Dispose(); return false; }

                while (cReader.Read())
                {
                    CMSEmailTemplate cTempl = new CMSEmailTemplate();
                    // Column mapping shared by all readers in this class: ETSERIAL to NId,
                    // ETNOMTEM to CsName, ETTEMPLA to CsTemplData.
                    cTempl.NId = CMSUtils.ValidateInt(cReader["ETSERIAL"]);
                    cTempl.CsName = CMSUtils.ValidateString(cReader["ETNOMTEM"]);
                    cTempl.CsTemplData = CMSUtils.ValidateString(cReader["ETTEMPLA"]);
                    cListTempl.Add(cTempl);
                }
                bRet = true;
                // Closes the connection only after every row has been read. From here on, each
                // data method on this instance returns false until the connection is reopened.
                CloseConnection();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                // Exceptions from ExecuteReader or from reading rows are logged and shown. The
                // list may already hold the rows read before the failure.
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Restituisce la lista di template salvati su db
        /// </summary>
        /// <returns></returns>
        public bool GetListTemplate_SQL(ref List<CMSEmailTemplate> cListTempl)
        {
            // Same contract as GetListTemplate: the list is reset first, and the method returns
            // false if the SQL connection is not open.
            cListTempl = new List<CMSEmailTemplate>();
            bool bRet = false;
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;

            string csQuery = "SELECT * " +
                            "FROM EMAIL_TEMPLATE";

            SqlCommand cCmd = new SqlCommand(csQuery, CConnSQL);
            try
            {
                SqlDataReader cReader = cCmd.ExecuteReader();
                // Empty table: false, empty list, connection left open.
                if (!cReader.HasRows) { cReader.Dispose(); return false; }

                while (cReader.Read())
                {
                    CMSEmailTemplate cTempl = new CMSEmailTemplate();
                    cTempl.NId = CMSUtils.ValidateInt(cReader["ETSERIAL"]);
                    cTempl.CsName = CMSUtils.ValidateString(cReader["ETNOMTEM"]);
                    cTempl.CsTemplData = CMSUtils.ValidateString(cReader["ETTEMPLA"]);
                    cListTempl.Add(cTempl);
                }
                bRet = true;
                // The reader is disposed before the connection is closed.
                cReader.Dispose();
                CloseConnection_SQL();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Restituisce un template dato un id passato come parametro
        /// </summary>
        /// <returns></returns>
        public bool GetTemplateById(int nId, ref CMSEmailTemplate cTempl)
        {
            // cTempl is replaced first, so on any false return the caller holds a new template
            // whose NId is 0.
            cTempl = new CMSEmailTemplate();
            bool bRet = false;
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open) return bRet;
            // Ids of zero or below are rejected before any query. A valid id is written into the
            // text as a plain integer; for example, 7 gives "WHERE ETSERIAL = 7".
            if (nId <= 0) return bRet;

            string csQuery = "SELECT * " +
                            "FROM EMAIL_TEMPLATE WHERE ETSERIAL = " + nId.ToString();

            OleDbCommand cCmd = new OleDbCommand(csQuery, CConn);
            try
            {
                OleDbDataReader cReader = cCmd.ExecuteReader();
                if (!cReader.HasRows) { cReader.Dispose(); return false; }

                // If several rows match, each one overwrites the fields and the last row read is
                // the one returned.
                while (cReader.Read())
                {
                    cTempl.NId = CMSUtils.ValidateInt(cReader["ETSERIAL"]);
                    cTempl.CsName = CMSUtils.ValidateString(cReader["ETNOMTEM"]);
                    cTempl.CsTemplData = CMSUtils.ValidateString(cReader["ETTEMPLA"]);
                }
                bRet = true;
                CloseConnection();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// Restituisce un template dato un id passato come parametro
        /// </summary>
        /// <returns></returns>
        public bool GetTemplateById_SQL(int nId, ref CMSEmailTemplate cTempl)
        {
            cTempl = new CMSEmailTemplate();
            bool bRet = false;
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;
            // Same id rule as GetTemplateById: nId must be greater than zero.
            if (nId <= 0) return bRet;

            string csQuery = "SELECT * " +
                            "FROM EMAIL_TEMPLATE WHERE ETSERIAL = " + nId.ToString();

            SqlCommand cCmd = new SqlCommand(csQuery, CConnSQL);
            try
            {
                SqlDataReader cReader = cCmd.ExecuteReader();
                if (!cReader.HasRows) { cReader.Dispose(); return false; }

                while (cReader.Read())
                {
                    cTempl.NId = CMSUtils.ValidateInt(cReader["ETSERIAL"]);
                    cTempl.CsName = CMSUtils.ValidateString(cReader["ETNOMTEM"]);
                    cTempl.CsTemplData = CMSUtils.ValidateString(cReader["ETTEMPLA"]);
                }
                bRet = true;
                cReader.Dispose();
                CloseConnection_SQL();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Restituisce un template dato un nome passato come parametro
        /// </summary>
        /// <returns></returns>
        public bool GetTemplateByName(string csName, ref CMSEmailTemplate cTempl)
        {
            cTempl = new CMSEmailTemplate();
            bool bRet = false;
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open) return bRet;
            // A null or empty name returns false without querying.
            if (string.IsNullOrEmpty(csName)) return bRet;

            // OleDb binds "?" placeholders by position, so the "@ETNOMTEM" name given to
            // AddWithValue has no effect; only the order in which parameters are added matters.
            string csQuery = "SELECT * " +
                            "FROM EMAIL_TEMPLATE WHERE ETNOMTEM = ?";

            OleDbCommand cCmd = new OleDbCommand(csQuery, CConn);
            cCmd.Parameters.AddWithValue("@ETNOMTEM", csName);
            try
            {
                OleDbDataReader cReader = cCmd.ExecuteReader();
                if (!cReader.HasRows) { cReader.Dispose(); return false; }

                // When names repeat, the last matching row wins. InsertTemplate depends on this
                // lookup to find the row it has just added.
                while (cReader.Read())
                {
                    cTempl.NId = CMSUtils.ValidateInt(cReader["ETSERIAL"]);
                    cTempl.CsName = CMSUtils.ValidateString(cReader["ETNOMTEM"]);
                    cTempl.CsTemplData = CMSUtils.ValidateString(cReader["ETTEMPLA"]);
                }
                bRet = true;
                CloseConnection();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// Restituisce un template dato un nome passato come parametro
        /// </summary>
        /// <returns></returns>
        public bool GetTemplateByName_SQL(string csName, ref CMSEmailTemplate cTempl)
        {
            cTempl = new CMSEmailTemplate();
            bool bRet = false;
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;
            if (string.IsNullOrEmpty(csName)) return bRet;

            // SqlClient binds by name, so the @ETNOMTEM in this text must match the parameter name
            // added below.
            string csQuery = "SELECT * " +
                            "FROM EMAIL_TEMPLATE WHERE ETNOMTEM = @ETNOMTEM";

            SqlCommand cCmd = new SqlCommand(csQuery, CConnSQL);
            cCmd.Parameters.AddWithValue("@ETNOMTEM", csName);
            try
            {
                SqlDataReader cReader = cCmd.ExecuteReader();
                if (!cReader.HasRows) { cReader.Dispose(); return false; }

                while (cReader.Read())
                {
                    // Same overwrite rule: with duplicate names, the last row read wins.
                    cTempl.NId = CMSUtils.ValidateInt(cReader["ETSERIAL"]);
                    cTempl.CsName = CMSUtils.ValidateString(cReader["ETNOMTEM"]);
                    cTempl.CsTemplData = CMSUtils.ValidateString(cReader["ETTEMPLA"]);
                }
                bRet = true;
                cReader.Dispose();
                CloseConnection_SQL();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Aggiorna un template
        /// </summary>
        /// <param name="nId"></param>
        /// <param name="csNome"></param>
        /// <param name="csBody"></param>
        /// <returns></returns>
        public bool UpdateTemplateById(int nId, string csNome, string csBody)
        {
            bool bRet = false;
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open) return bRet;
            if (nId <= 0) return bRet;

            // The body stored is whatever CMSUtils.ValidateHtmlBody leaves in csBody after this
            // call.
            CMSUtils.ValidateHtmlBody(ref csBody);

            // The two "?" placeholders are filled in the order the parameters are added: first the
            // name, then the body. Swapping those two calls would store the name in ETTEMPLA. The
            // id is written into the text as an integer.
            string csQuery = "Update EMAIL_TEMPLATE " +
                             "SET ETNOMTEM = ?, ETTEMPLA = ? " +
                             "WHERE ETSERIAL = " + nId.ToString();

            OleDbCommand cCmd = new OleDbCommand(csQuery, CConn);
            // A null name or body is stored as an empty string rather than as a database null.
            cCmd.Parameters.AddWithValue("@ETNOMTEM", csNome ?? string.Empty);
            cCmd.Parameters.AddWithValue("@ETTEMPLA", csBody ?? string.Empty);
            try
            {
                int nQueryResult = cCmd.ExecuteNonQuery();

                // Any count other than 1 returns false; a missing id gives 0. This early return
                // skips CloseConnection, so the connection stays open.
                if (nQueryResult != 1) return false;

                bRet = true;
                CloseConnection();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Aggiorna un template
        /// </summary>
        /// <param name="nId"></param>
        /// <param name="csNome"></param>
        /// <param name="csBody"></param>
        /// <returns></returns>
        public bool UpdateTemplateById_SQL(int nId, string csNome, string csBody)
        {
            bool bRet = false;
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;
            if (nId <= 0) return bRet;

            // As in UpdateTemplateById, the stored body is the value left by ValidateHtmlBody.
            CMSUtils.ValidateHtmlBody(ref csBody);

            string csQuery = "Update EMAIL_TEMPLATE " +
                             "SET ETNOMTEM = @ETNOMTEM, ETTEMPLA = @ETTEMPLA " +
                             "WHERE ETSERIAL = " + nId.ToString();

            SqlCommand cCmd = new SqlCommand(csQuery, CConnSQL);
            cCmd.Parameters.AddWithValue("@ETNOMTEM", csNome ?? string.Empty);
            cCmd.Parameters.AddWithValue("@ETTEMPLA", csBody ?? string.Empty);
            try
            {
                int nQueryResult = cCmd.ExecuteNonQuery();

                // A count other than 1 returns false and leaves the SQL connection open.
                if (nQueryResult != 1) return false;

                bRet = true;
                CloseConnection_SQL();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Inserisce un nuovo template
        /// </summary>
        /// <param name="csNome"></param>
        /// <param name="csBody"></param>
        /// <param name="cTemplate"></param>
        /// <returns></returns>
        public bool InsertTemplate(string csName, string csBody, ref CMSEmailTemplate cTemplate)
        {
            bool bRet = false;
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open) return bRet;

            CMSUtils.ValidateHtmlBody(ref csBody);

            // ETSERIAL is not supplied here. The new row's id is learned afterwards by looking the
            // row up by name.
            string csQuery = "Insert into EMAIL_TEMPLATE " +
                             "( ETNOMTEM, ETTEMPLA ) " +
                             "Values ( ?, ? )";

            OleDbCommand cCmd = new OleDbCommand(csQuery, CConn);
            // Positional binding: the name must be added before the body, matching the order of
            // the two "?" placeholders.
            cCmd.Parameters.AddWithValue("@ETNOMTEM", csName ?? string.Empty);
            cCmd.Parameters.AddWithValue("@ETTEMPLA", csBody ?? string.Empty);
            try
            {
                int nQueryResult = cCmd.ExecuteNonQuery();

                if (nQueryResult != 1) return false;

                // Fills cTemplate, including its database id, by reading the row back by name. If
                // another row has the same name, the last one read is returned. On success,
                // GetTemplateByName itself closes the connection.
                if (!GetTemplateByName(csName, ref cTemplate)) return false;

                bRet = true;
                // The connection was already closed by GetTemplateByName, so this call returns
                // false at once; its result is not used.
                CloseConnection();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }

        /// <summary>
        /// Inserisce un nuovo template
        /// </summary>
        /// <param name="csNome"></param>
        /// <param name="csBody"></param>
        /// <param name="cTemplate"></param>
        /// <returns></returns>
        public bool InsertTemplate_SQL(string csName, string csBody, ref CMSEmailTemplate cTemplate)
        {
            bool bRet = false;
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;

            CMSUtils.ValidateHtmlBody(ref csBody);

            string csQuery = "Insert into EMAIL_TEMPLATE " +
                             "( ETNOMTEM, ETTEMPLA ) " +
                             "Values ( @ETNOMTEM, @ETTEMPLA )";

            SqlCommand cCmd = new SqlCommand(csQuery, CConnSQL);
            cCmd.Parameters.AddWithValue("@ETNOMTEM", csName ?? string.Empty);
            cCmd.Parameters.AddWithValue("@ETTEMPLA", csBody ?? string.Empty);
            try
            {
                int nQueryResult = cCmd.ExecuteNonQuery();

                // If the insert affects a number of rows other than 1, the method returns false
                // before the read-back and leaves the connection open.
                if (nQueryResult != 1) return false;

                // Reads the row back by name to fill cTemplate; GetTemplateByName_SQL closes the
                // SQL connection on success.
                if (!GetTemplateByName_SQL(csName, ref cTemplate)) return false;

                bRet = true;
                // Already closed by the read-back above, so this returns false early and its
                // result is not used.
                CloseConnection_SQL();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                MessageBox.Show(e.StackTrace);
                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// Cancella il template passato
        /// </summary>
        /// <param name="csId"></param>
        /// <returns></returns>
        public bool DeleteTemplateById(string csId)
        {
            bool bRet = false;
            if (CConn == null || CConn.State != System.Data.ConnectionState.Open) return bRet;

            int nId;
            // csId must parse as an int: "abc", "" or null return false without querying. "0"
            // parses, deletes nothing, and fails the row-count check below.
            if (!int.TryParse(csId, out nId)) return bRet;

            string csQuery = "DELETE FROM EMAIL_TEMPLATE WHERE ETSERIAL = ?";

            OleDbCommand cCmd = new OleDbCommand(csQuery, CConn);
            // With OleDb the parameter name is not used; the single value fills the single "?".
            cCmd.Parameters.AddWithValue("@ETSERIAL", nId);
            try
            {
                int nQueryResult = cCmd.ExecuteNonQuery();

                // No matching row, or more than one, returns false and leaves the connection open.
                if (nQueryResult != 1) return bRet;

                bRet = true;
                CloseConnection();
            }
            catch (Exception e)
            {
                // Unlike the other data methods, this one only logs the error and shows no message
                // box.
                Utility.PTLogSupp.WriteLogException(e);
                return bRet;
            }
            return bRet;
        }
        /// <summary>
        /// Cancella il template passato
        /// </summary>
        /// <param name="csId"></param>
        /// <returns></returns>
        public bool DeleteTemplateById_SQL(string csId)
        {
            bool bRet = false;
            if (CConnSQL == null || CConnSQL.State != System.Data.ConnectionState.Open)
                return bRet;

            int nId;
            // Same parsing rule as DeleteTemplateById: text that is not an integer returns false
            // without querying.
            if (!int.TryParse(csId, out nId)) return bRet;

            string csQuery = "DELETE FROM EMAIL_TEMPLATE WHERE ETSERIAL = @ETSERIAL";

            SqlCommand cCmd = new SqlCommand(csQuery, CConnSQL);
            cCmd.Parameters.AddWithValue("@ETSERIAL", nId);
            try
            {
                int nQueryResult = cCmd.ExecuteNonQuery();

                if (nQueryResult != 1) return bRet;

                bRet = true;
                // The command is disposed only on this success path, before the connection is
                // closed.
                cCmd.Dispose();
                CloseConnection_SQL();
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                // Only logged, with no message box, as in DeleteTemplateById.
                return bRet;
            }
            return bRet;
        }

        #endregion
    }
}
