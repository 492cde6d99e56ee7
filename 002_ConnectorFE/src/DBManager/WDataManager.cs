/*
 * Creates database connections, reads and updates the company record in ANA_AZIENDE, and builds
 * the SELECT text for document export queries, against either a Jet database over OleDb or SQL
 * Server. The Connect methods only create connection objects and store them in public fields; they
 * never open them. Each read or update method takes a connection as an argument, opens it if it is
 * closed, and closes it after success, so the caller gets it back closed even if it was open
 * before. Each read and update exists once per provider, and the two copies differ only in how
 * parameters are bound. GetSQLQueryString uses no connection and only returns SQL text for the
 * caller to run.
 */
using System;
using System.Data.OleDb;
using System.Data;
using System.Linq;
using System.Data.SqlClient;

using ConnectorFE.Utils.Lib;

namespace ConnectorFE.DBManager
{
    public class WDataManager
    {
        //DATABASE LOCALE
        private string m_nomeFileDbLocal;
        /// <summary>
        /// Created by ConnectData and left closed; the methods below open and close whatever
        /// connection they are given.
        /// </summary>
        public OleDbConnection m_ConnectionLocal;

        //DATABASE SQL  CONFIG
        public SqlConnection m_ConnectionSQL;
        /// <summary>
        /// These keep the values passed to ConnectDataSQL, so they stay empty until that method has
        /// been called.
        /// </summary>
        public string SQLServerName;
        public string SQLDbName;
        public string SQLPsw;

        //DATABASE SQL  IN NAMESPACE
        public SqlConnection m_ConnectionNS;

        //DATABASE TEMPORANEO (PER CONFRONTI STRUTTURA DB)
        private string m_nomeFileDbTemp;
        /// <summary>
        /// Created by ConnectTempData with an empty Jet password, unlike the local connection.
        /// </summary>
        public OleDbConnection m_ConnectTemp;

        /// <summary>
        /// Static, so one value is shared by every WDataManager instance.
        /// </summary>
        public static bool CtrlStruttTable = false;

        /// <summary>
        /// Each call replaces the previous local connection object without closing or disposing it.
        /// </summary>
        public void ConnectData(string nomeFileDb)
        {
            m_nomeFileDbLocal = nomeFileDb;
            // The data source path is placed into the connection string as given; nothing is
            // opened until a caller opens the connection.
            m_ConnectionLocal = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" + "Data Source=" + m_nomeFileDbLocal + ";" + "Jet OLEDB:Database Password=YOUR_DB_PASSWORD;");
        }

        public void ConnectDataSQL(string pServerName, string pDBName, string pSaPsw)
        {
            SQLServerName = pServerName;
            SQLDbName = pDBName;
            SQLPsw = pSaPsw;

            // The login is fixed to the sa account. MultipleActiveResultSets lets several readers
            // stay open on this one connection at the same time.
            m_ConnectionSQL = new SqlConnection("Data Source=" + pServerName + "; Initial Catalog=" + pDBName + "; User id=sa;Password=" + pSaPsw + "; MultipleActiveResultSets=true;");
        }

        public void ConnectTempData(string nomeFileDbTemp)
        {
            m_nomeFileDbTemp = nomeFileDbTemp;
            m_ConnectTemp = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" + "Data Source=" + m_nomeFileDbTemp + ";" + "Jet OLEDB:Database Password=;");
        }

        #region Funzioni DATI AZIENDA
        /// <summary>
        /// Funzione per RECUPERO ID AZIENDA
        /// </summary>
        /// <param name="pConnDb"></param>
        /// <param name="pCodAzienda"></param>
        /// <returns></returns>
        public Azienda ReturnIDAZIENDA(OleDbConnection pConnDb, string pCodAzienda)
        {
            // Filled but only copied into IDAzienda; the Azienda object is what the caller
            // receives.
            string pID_Azienda = "";
            Azienda rObjAZd = new Azienda();

            try
            {
                // The OleDb provider binds parameters by position, so the single ? is filled by
                // the one parameter added below.
                string mSQL0 = "Select AZCODWEB, AZWToken, AZWMachine, AZWSUsr, AZWUPS, AZATTHIDE, AZVERDB, AZFL_APP, AZLENCOD from ANA_AZIENDE where [" + "AZCODAZI" + "]=?";
                OleDbCommand mCmd0 = new OleDbCommand(mSQL0, pConnDb);
                // A null company code is sent as an empty string rather than DBNull, so the query
                // still runs and simply matches rows whose AZCODAZI equals that value.
                mCmd0.Parameters.Add("?", OleDbType.VarChar).Value = (object)pCodAzienda ?? string.Empty;
                // A connection that is already open is used as it is; it is still closed at the
                // end of a successful call.
                if (pConnDb.State == System.Data.ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                using (OleDbDataReader reader = mCmd0.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        // If several rows match, each pass overwrites the fields and the last row
                        // wins. With no match the loop never runs, so no field, MsgToPrimo
                        // included, is set here.
                        while (reader.Read())
                        {
                            pID_Azienda = reader["AZCODWEB"].ToString();

                            rObjAZd.IDAzienda = pID_Azienda;
                            rObjAZd.AZWToken = reader["AZWToken"].ToString();
                            rObjAZd.AZWMachine = reader["AZWMachine"].ToString();
                            rObjAZd.AZWSUsr = reader["AZWSUsr"].ToString();
                            rObjAZd.AZWUPS = reader["AZWUPS"].ToString();
                            rObjAZd.MsgToPrimo = "";
                            // Convert.ToSByte and Convert.ToInt16 throw on DBNull or on values out
                            // of range, so a null AZATTHIDE or AZLENCOD sends the call into the
                            // catch block below.
                            rObjAZd.AZHideEvents = Convert.ToSByte(reader["AZATTHIDE"]);
                            rObjAZd.AZVERDB = reader["AZVERDB"].ToString();
                            rObjAZd.AZSYNCROAPP = reader["AZFL_APP"].ToString();
                            rObjAZd.AZLENCOD = Convert.ToInt16(reader["AZLENCOD"]);
                        }
                    }
                    reader.Close();
                }

                mCmd0.Dispose();
                pConnDb.Close();
            }
            catch (Exception ex)
            {
                var errore = "errore: " + ex.Message;
                // Callers tell failure from success by MsgToPrimo being "errore"; any fields set
                // before the exception are kept in the returned object.
                rObjAZd.MsgToPrimo = "errore";

                // The message text names Return_IDAZIENDA for both the OleDb and the SQL Server
                // version, so the log does not show which provider failed.
                Log.Write(ex, false, true, "ERRORE: (Return_IDAZIENDA) - Accesso Dati Azienda-Primo", "ERRORE");

                return rObjAZd;
            }

            return rObjAZd;
        }

        /// <summary>
        /// Funzione per RECUPERO ID AZIENDA DA SQL SERVER
        /// </summary>
        /// <param name="pConnDb"></param>
        /// <param name="pCodAzienda"></param>
        /// <returns></returns>
        public Azienda ReturnIDAZIENDA_SQL(SqlConnection pConnDb, string pCodAzienda)
        {
            string pID_Azienda = "";
            Azienda rObjAZd = new Azienda();

            try
            {
                // Here the connection is opened before the command is built, which is the reverse
                // of the OleDb version; either order works because nothing runs until
                // ExecuteReader.
                if (pConnDb.State == System.Data.ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                string mSQL0 = "Select AZCODWEB, AZWToken, AZWMachine, AZWSUsr, AZWUPS, AZATTHIDE, AZVERDB, AZFL_APP, AZLENCOD from ANA_AZIENDE where [" + "AZCODAZI" + "]=@AZCODAZI";
                SqlCommand mCmd0 = new SqlCommand(mSQL0, pConnDb);
                // The parameter is matched by its @AZCODAZI name, so its position does not matter
                // with SqlClient.
                mCmd0.Parameters.Add("@AZCODAZI", SqlDbType.VarChar).Value = (object)pCodAzienda ?? string.Empty;

                using (SqlDataReader reader = mCmd0.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            pID_Azienda = reader["AZCODWEB"].ToString();

                            rObjAZd.IDAzienda = pID_Azienda;
                            rObjAZd.AZWToken = reader["AZWToken"].ToString();
                            rObjAZd.AZWMachine = reader["AZWMachine"].ToString();
                            rObjAZd.AZWSUsr = reader["AZWSUsr"].ToString();
                            rObjAZd.AZWUPS = reader["AZWUPS"].ToString();
                            rObjAZd.MsgToPrimo = "";
                            rObjAZd.AZHideEvents = Convert.ToSByte(reader["AZATTHIDE"]);
                            rObjAZd.AZVERDB = reader["AZVERDB"].ToString();
                            rObjAZd.AZSYNCROAPP = reader["AZFL_APP"].ToString();
                            rObjAZd.AZLENCOD = Convert.ToInt16(reader["AZLENCOD"]);
                        }
                    }
                    reader.Close();
                }

                mCmd0.Dispose();
                pConnDb.Close();
            }
            catch (Exception ex)
            {
                var errore = "errore: " + ex.Message;
                // Same failure contract as the OleDb version: MsgToPrimo becomes "errore", the
                // error is logged, and the partly filled object is returned.
                rObjAZd.MsgToPrimo = "errore";

                Log.Write(ex, false, true, "ERRORE: (Return_IDAZIENDA) - Accesso Dati Azienda-Primo", "ERRORE");

                return rObjAZd;
            }

            return rObjAZd;
        }

        /// <summary>
        /// Writes the token, the user account and the password onto one company row. Returns true
        /// whenever the command runs, even if no row matched the code, and false on any exception;
        /// the exception is not logged.
        /// </summary>
        public bool SetDatiAzienda(OleDbConnection pConnDb, string pCodAzienda, string pToken, string pUserAccount, string pUserPsw)
        {
            try
            {
                //APRO LA CONNESSIONE DB
                if (pConnDb.State == System.Data.ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                // The @names in this text are not matched by name under OleDb; the parameters
                // below fill the placeholders in the order they are added.
                string mSQLString = "UPDATE ANA_AZIENDE set AZWToken=@AZWToken, AZWSUsr=@AZWSUsr, AZWUPS=@AZWUPS where [" + "AZCODAZI" + "]=@AZCODAZI";
                OleDbCommand mCmd = new OleDbCommand();
                mCmd.CommandType = CommandType.Text;
                mCmd.Connection = pConnDb;
                mCmd.CommandText = mSQLString;

                //ESEGUO LA QUERY
                mCmd.Parameters.Clear();
                // The order must stay token, account, password, code, which matches the order of
                // the placeholders in the SQL text. Swapping two Add calls would write values into
                // the wrong columns.
                mCmd.Parameters.Add("?", OleDbType.VarChar).Value = pToken;
                mCmd.Parameters.Add("?", OleDbType.VarChar).Value = pUserAccount;
                mCmd.Parameters.Add("?", OleDbType.VarChar).Value = pUserPsw;
                // Only the company code is turned from null into an empty string; the other three
                // values are passed exactly as received.
                mCmd.Parameters.Add("?", OleDbType.VarChar).Value = (object)pCodAzienda ?? string.Empty;
                // The affected-row count is ignored, so a code that matches no row still leads to
                // a true result.
                mCmd.ExecuteNonQuery();
                mCmd.Dispose();
                pConnDb.Close();
                return true;
            }
            catch (Exception ex)
            {
                var errore = "errore in aggiornamento DatiAzienda: " + ex.Message;

                // The caller gets only false; the message built above does not leave this method.
                return false;
            }
        }

        /// <summary>
        /// SqlClient counterpart of SetDatiAzienda, with the same true and false contract,
        /// including true when no row is updated.
        /// </summary>
        public bool SetDatiAzienda_SQL(SqlConnection pConnDb, string pCodAzienda, string pToken, string pUserAccount, string pUserPsw)
        {
            try
            {
                //APRO LA CONNESSIONE DB
                if (pConnDb.State == System.Data.ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                string mSQLString = "UPDATE ANA_AZIENDE set AZWToken=@AZWToken, AZWSUsr=@AZWSUsr, AZWUPS=@AZWUPS where [" + "AZCODAZI" + "]=@AZCODAZI";
                SqlCommand mCmd = new SqlCommand();
                mCmd.CommandType = CommandType.Text;
                mCmd.Connection = pConnDb;
                mCmd.CommandText = mSQLString;

                //ESEGUO LA QUERY
                mCmd.Parameters.Clear();
                // These parameters are bound by name, so unlike the OleDb version their order does
                // not matter.
                mCmd.Parameters.Add("@AZWToken", SqlDbType.VarChar).Value = pToken;
                mCmd.Parameters.Add("@AZWSUsr", SqlDbType.VarChar).Value = pUserAccount;
                mCmd.Parameters.Add("@AZWUPS", SqlDbType.VarChar).Value = pUserPsw;
                mCmd.Parameters.Add("@AZCODAZI", SqlDbType.VarChar).Value = (object)pCodAzienda ?? string.Empty;
                mCmd.ExecuteNonQuery();
                mCmd.Dispose();
                pConnDb.Close();
                return true;
            }
            catch (Exception ex)
            {
                var errore = "errore in aggiornamento DatiAzienda: " + ex.Message;

                return false;
            }
        }
        #endregion

        #region Funzioni GetSQLQuery
        /// <summary>
        /// Funzione per RESTITUIRE la STRINGA DELLA QUERY
        /// </summary>
        /// <param name="pTabella"></param>
        /// <param name="pCodAzienda"></param>
        /// <param name="pDataSyncro"></param>
        /// <returns></returns>
        public string GetSQLQueryString(string pTabella, string pCodAzienda, string pDataSyncro, string mTypeDB, long IDSearch = 0, string IDSearchStr = "")
        {
            // pTabella chooses the query. pCodAzienda is placed directly in front of each table
            // name, so with a code of ABC the table DOC_MAST becomes ABCDOC_MAST. An unknown
            // pTabella value returns an empty string.
            string mSQLQuery = string.Empty;
            string mDateSyncro;

            // A non-empty pDataSyncro must parse as a date, or Convert.ToDateTime throws; nothing
            // in this method catches that exception.
            if (pDataSyncro != "")
            {
                mDateSyncro = Convert.ToDateTime(pDataSyncro).ToString("yyyy-MM-dd");
            }

            // Any mTypeDB other than "0" puts the T-SQL statement SET dateformat YMD in front of
            // the SELECT in the same batch. With "0" no prefix is added.
            mSQLQuery = (mTypeDB == "0" ? "" : "SET dateformat YMD");

            switch (pTabella)
            {
                case "INVOICE":

                    mSQLQuery = mSQLQuery + "  SELECT  ";
                    // Each result row is one document detail line, with the header, customer and
                    // bank columns repeated on every line of the same document.
                    mSQLQuery = mSQLQuery + ("   " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVTIPDOC, " + pCodAzienda + "DOC_MAST.MVCATDOC,  " + pCodAzienda + "TIP_DOC.TDCODMIN AS TipoDocumento, " + pCodAzienda + "DOC_MAST.MVFLVEAC, " + pCodAzienda + "DOC_MAST.MVCODSEZ, " + pCodAzienda + "DOC_MAST.MVPRGSEZ,  " + pCodAzienda + "DOC_MAST.MVCODSEZTRA, " + pCodAzienda + "DOC_MAST.MVPRGSEZTRA, " + pCodAzienda + "DOC_MAST.MVDATSEZ, " + pCodAzienda + "DOC_MAST.MVNUMDOC, " +
                    pCodAzienda + "DOC_MAST.MVALFDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC, " + pCodAzienda + "DOC_MAST.MVANNDOC, " + pCodAzienda + "DOC_MAST.MVCAUCON, " + pCodAzienda + "DOC_MAST.MVTIPCON, " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVCODPAG, " +
                    pCodAzienda + "DOC_MAST.MVCODVAL, " + pCodAzienda + "DOC_MAST.MVIVACON, " + pCodAzienda + "DOC_MAST.MVCODTRA, " + pCodAzienda + "DOC_MAST.MVIVATRA, " +
                    pCodAzienda + "DOC_MAST.MVPERITR, " + pCodAzienda + "DOC_MAST.MVPRETRA, " + pCodAzienda + "DOC_MAST.MVORATRA, " + pCodAzienda + "DOC_MAST.MVDATTRA, " +
                    pCodAzienda + "DOC_MAST.MVQTACOL, " + pCodAzienda + "DOC_MAST.MVASPEST, " + pCodAzienda + "DOC_MAST.MVRIFFAD, " + pCodAzienda + "DOC_MAST.MVRIFTRA, " +
                    pCodAzienda + "DOC_MAST.MVTOTIMP, " + pCodAzienda + "DOC_MAST.MVTOTIVA, " + pCodAzienda + "DOC_MAST.MVCODASP, " + pCodAzienda + "DOC_MAST.MVTIPDOCPRG, " +
                    pCodAzienda + "DOC_MAST.MVCONBAN, " + pCodAzienda + "DOC_MAST.MVSCOVAL, " + pCodAzienda + "DOC_MAST.MVSCODC1, " +
                    pCodAzienda + "DOC_MAST.MVSCODC2, " + pCodAzienda + "DOC_MAST.MVSCODC3, " + pCodAzienda + "DOC_MAST.MVFLIVAT, " + pCodAzienda + "DOC_MAST.MVACCONT, " +
                    pCodAzienda + "DOC_MAST.MVORADOC, " + pCodAzienda + "DOC_DETT.CPROWNUM, " + pCodAzienda + "DOC_DETT.CPROWORD, " + pCodAzienda + "DOC_DETT.MVTIPRIG, " +
                    pCodAzienda + "DOC_DETT.MVCODART, " + pCodAzienda + "DOC_DETT.MVDESART, " + pCodAzienda + "DOC_DETT.MVUNIMIS, " + pCodAzienda + "DOC_DETT.MVPESRIS, " +
                    pCodAzienda + "DOC_DETT.MVPRZNET, " + pCodAzienda + "DOC_DETT.MVCODIVA AS CodIVARiga, " + pCodAzienda + "DOC_DETT.MVVALRIG, " + pCodAzienda + "DOC_DETT.MVIMPSCO, " +
                    pCodAzienda + "DOC_DETT.MVMOVQTA, " + pCodAzienda + "DOC_DETT.MVMOVVAL, " + pCodAzienda + "DOC_DETT.MVNUMCOL, " + pCodAzienda + "DOC_DETT.MVSCORW1, " +
                    pCodAzienda + "DOC_DETT.MVSCORW2, " + pCodAzienda + "DOC_DETT.MVSCORW3, " + pCodAzienda + "DOC_DETT.MVVALRNT, " + pCodAzienda + "DOC_DETT.MVPRZIVA, " +
                    pCodAzienda + "CONTI.ANDESCRI, " + pCodAzienda + "CONTI.ANDESCR2, " + pCodAzienda + "CONTI.ANINDIRI, " + pCodAzienda + "CONTI.AN___CAP, " +
                    pCodAzienda + "CONTI.ANLOCALI, " + pCodAzienda + "CONTI.ANPROVIN, " + pCodAzienda + "CONTI.ANTELEFO, " + pCodAzienda + "CONTI.ANTELFAX, " +
                    pCodAzienda + "CONTI.ANNUMCEL, " + pCodAzienda + "CONTI.ANCODFIS, " + pCodAzienda + "CONTI.ANPARIVA, " + pCodAzienda + "CONTI.ANINDWEB, " +
                    pCodAzienda + "CONTI.AN_EMAIL, " + pCodAzienda + "CONTI.ANNOMEAN, " + pCodAzienda + "CONTI.ANCOGNAN, " + pCodAzienda + "CONTI.ANNAZION AS NazioneCliente, " +
                    pCodAzienda + "CONTI.ANNAZFIS as NazioneFiscaleCliente, " + pCodAzienda + "CONTI.ANCODSDI as CodiceDestinatario, " + pCodAzienda + "CONTI.ANEMAPEC as PECDestinatario, ");

                    // The RigaAliqIVA correlated subquery is added only when mTypeDB is not "0",
                    // so with "0" the result set has no RigaAliqIVA column.
                    if (mTypeDB != "0")
                    {
                        mSQLQuery = mSQLQuery + " (Select TGVALORE FROM " + pCodAzienda + "TAB_GEN WHERE TGCHIAVE = 'CODIVA' AND TGCODICE = " + pCodAzienda + "DOC_DETT.MVCODIVA) AS RigaAliqIVA, ";
                    }
                    mSQLQuery = mSQLQuery + (" " + pCodAzienda + "TAB_GEN.TGTESTO1 AS ABI, " + pCodAzienda + "TAB_GEN.TGTESTO3 AS CAB, " + pCodAzienda + "TAB_GEN.TGTESTO5 AS IBAN, " + pCodAzienda + "TAB_GEN.TGDESCR AS ISTITUTOFINANZIARIO ");
                    // The nested parentheses build the joins from the inside out. Detail rows join
                    // their header on MVSERIAL, then the customer on code and type, then TAB_GEN
                    // by RIGHT JOIN on MVCONBAN, so documents with no bank match are kept and ABI,
                    // CAB, IBAN and the institution come back null, and last the document type on
                    // TDFLVEAC and TDTIPDOC.
                    mSQLQuery = mSQLQuery + " FROM " + pCodAzienda + "TIP_DOC INNER JOIN (" + pCodAzienda + "TAB_GEN RIGHT JOIN (" + pCodAzienda + "CONTI INNER JOIN  (" + pCodAzienda + "DOC_DETT INNER JOIN " + pCodAzienda + "DOC_MAST ON " + pCodAzienda + "DOC_DETT.MVSERIAL = " + pCodAzienda + "DOC_MAST.MVSERIAL)  ON (" + pCodAzienda + "CONTI.ANCODICE = " + pCodAzienda + "DOC_MAST.MVCODCON) AND (" + pCodAzienda + "CONTI.ANTIPCON = " + pCodAzienda + "DOC_MAST.MVTIPCON))  ON " + pCodAzienda + "TAB_GEN.TGCODICE = " + pCodAzienda + "DOC_MAST.MVCONBAN) ON (" + pCodAzienda + "TIP_DOC.TDFLVEAC = " + pCodAzienda + "DOC_MAST.MVFLVEAC)  AND (" + pCodAzienda + "TIP_DOC.TDTIPDOC = " + pCodAzienda + "DOC_MAST.MVTIPDOC) ";

                    // Keeps only documents with MVCATDOC 'FA' or 'NC', MVFLVEAC 'V' and MVTIPCON
                    // 'C'. It drops detail rows with MVTIPRIG 'D', customers whose ANFLESFE is not
                    // 0, and document types whose TDFLFATE is not 1.
                    mSQLQuery = mSQLQuery + "WHERE (" + pCodAzienda + "DOC_MAST.MVCATDOC='FA' Or " + pCodAzienda + "DOC_MAST.MVCATDOC='NC')  AND (" + pCodAzienda + "DOC_MAST.MVFLVEAC='V') AND (" + pCodAzienda + "DOC_MAST.MVTIPCON='C')  AND (" + pCodAzienda + "DOC_DETT.MVTIPRIG <> 'D')  AND (" + pCodAzienda + "CONTI.ANFLESFE = 0) AND (" + pCodAzienda + "TIP_DOC.TDFLFATE = 1) ";

                    // Only documents whose MVSTATFE equals 2 are returned.
                    mSQLQuery = mSQLQuery + " AND (" + pCodAzienda + "DOC_MAST.MVSTATFE = 2) ";

                    // Sorting by customer, then serial, then row number keeps all the lines of one
                    // document next to each other and in row order.
                    mSQLQuery = mSQLQuery + (" Order by " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_DETT.CPROWNUM, " + pCodAzienda + "DOC_DETT.CPROWORD ");

                    break;

                case "VETTORI":
                    // With an empty IDSearchStr no SELECT is appended, so the result is either an
                    // empty string or just the dateformat prefix, depending on mTypeDB.
                    if (IDSearchStr.Length > 0)
                    {
                        // Single quotes in the search code are doubled so that the value stays
                        // inside the SQL string literal. NazioneVettore is always returned as an
                        // empty string.
                        mSQLQuery = mSQLQuery + (" SELECT ANDESCRI as DenominazioneVettore, ANDESCR2 as Denominazione2Vettore , ANINDIRI as IndirizzoVettore, AN___CAP as CAPVettore,  ANLOCALI as CittaVettore, ANPROVIN as ProvinciaVettore, ANTELEFO as TelefonoVettore,  ANCODFIS as CodiceFiscaleVettore, ANPARIVA as ParIVAVettore,  ANNOMEAN as NomeVettore, ANCOGNAN as CognomeVettore, '' as NazioneVettore  FROM " + pCodAzienda + "CONTI WHERE ANTIPCON='T' AND ANCODICE='" + IDSearchStr.Replace("'", "''") + "'");
                    };
                    break;

                case "TOTALI_IVA":
                    // IDSearch is added to the text as a bare number, for example 123 gives
                    // MVSERIAL = 123. Values of 0 or below add no SELECT and leave only the
                    // prefix.
                    if (IDSearch > 0)
                    {
                        // The TGCHIAVE = 'CODIVA' filter restricts the TAB_GEN join to tax-code
                        // rows, and the rows are ordered by rate.
                        mSQLQuery = mSQLQuery + (" SELECT " + pCodAzienda + "DOC_TOTA.MVCODIVA AS CodiceIVA, " + pCodAzienda + "DOC_TOTA.MVVALIVA AS AliquotaIVA, " + pCodAzienda + "DOC_TOTA.MVIMPIMP AS ImponibileIVA, " + pCodAzienda + "DOC_TOTA.MVIMPIVA AS ImpostaIVA, " +
                        pCodAzienda + "TAB_GEN.TGDESCR AS RiferimentoNormativo, " + pCodAzienda + "TAB_GEN.TGTESTO3 AS NaturaOperazioneIVATotale, " + pCodAzienda + "TAB_GEN.TGSPUNTA2 AS ApplicazioneBollo " +
                        " FROM " + pCodAzienda + "TAB_GEN INNER JOIN " + pCodAzienda + "DOC_TOTA ON " + pCodAzienda + "TAB_GEN.TGCODICE = " + pCodAzienda + "DOC_TOTA.MVCODIVA " +
                        " WHERE " + pCodAzienda + "DOC_TOTA.MVSERIAL = " + IDSearch + " AND " + pCodAzienda + "TAB_GEN.TGCHIAVE = 'CODIVA' " +
                        " ORDER BY " + pCodAzienda + "DOC_TOTA.MVVALIVA ");
                    };
                    break;

                case "RATE_PAGAMENTI":
                    if (IDSearch > 0)
                    {
                        // Payment instalments of one document serial, joined to the TAB_GEN rows
                        // whose key is 'PAGAME' and ordered by instalment number; the same
                        // IDSearch > 0 rule applies.
                        mSQLQuery = mSQLQuery + (" SELECT " + pCodAzienda + "DOC_RATE.RTNUMRAT AS NumeroRata, " + pCodAzienda + "DOC_RATE.RTIMPRAT AS ImportoRata, " + pCodAzienda + "DOC_RATE.RTDATRAT AS DataRata, " + pCodAzienda + "DOC_RATE.RTTIPPAG AS TipoPagamentoRata, " +
                        pCodAzienda + "TAB_GEN.TGTESTO3 AS ModalitaPagamento " +
                        " FROM " + pCodAzienda + "TAB_GEN INNER JOIN " + pCodAzienda + "DOC_RATE ON " + pCodAzienda + "TAB_GEN.TGCODICE = " + pCodAzienda + "DOC_RATE.RTTIPPAG " +
                        " WHERE " + pCodAzienda + "DOC_RATE.RTSERIAL = " + IDSearch + " AND " + pCodAzienda + "TAB_GEN.TGCHIAVE = 'PAGAME' " +
                        " ORDER BY " + pCodAzienda + "DOC_RATE.RTNUMRAT ");
                    };
                    break;

                case "DDT":
                    if (IDSearch > 0)
                    {
                        // Finds documents of category 'DT' that have a detail row whose MVSERRIF
                        // equals IDSearch. Because GROUP BY also lists CPROWNUM and CPROWORD, one
                        // group is made per detail row, and DISTINCT then merges these into one
                        // row per document.
                        mSQLQuery = mSQLQuery + (" SELECT DISTINCT " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVTIPDOC, " + pCodAzienda + "DOC_MAST.MVCATDOC,  " +
                        pCodAzienda + "DOC_MAST.MVNUMDOC as NumeroDDT, " + pCodAzienda + "DOC_MAST.MVDATDOC as DataDDT,  " + pCodAzienda + "DOC_DETT.MVSERRIF " +
                        " FROM " + pCodAzienda + "DOC_MAST INNER JOIN " + pCodAzienda + "DOC_DETT ON " + pCodAzienda + "DOC_MAST.MVSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL " +
                        " GROUP BY " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVTIPDOC, " + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVNUMDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC,  " +
                        pCodAzienda + "DOC_DETT.MVSERRIF, " + pCodAzienda + "DOC_DETT.CPROWNUM, " + pCodAzienda + "DOC_DETT.CPROWORD " +
                        " HAVING (" + pCodAzienda + "DOC_MAST.MVCATDOC = 'DT') AND (" + pCodAzienda + "DOC_DETT.MVSERRIF = " + IDSearch + " )");
                    };
                    break;

                case "COMPANY":
                    // This query ignores pCodAzienda: it reads the table ANA_AZIENDE without a
                    // prefix and always the row whose AZCODAZI is 'START'.
                    mSQLQuery = mSQLQuery + ("  SELECT AZRAGAZI as DenominazioneAzienda, AZNOMAZI AS NomeAzienda, AZCOGAZI AS CognomeAzienda,  AZINDAZI as IndirizzoAzienda, AZLOCAZI as ComuneAzienda, AZCAPAZI as CapAzienda, AZPROAZI as ProvinciaAzienda,  AZNAZAZI as NazioneAzienda, AZNAZFIS as NazioneFiscaleAzienda, AZPIVAZI as IDFiscaleIVAAzienda, AZCODFISAZI as CodiceFiscaleAzienda,  AZTELEFO, AZTELFAX, AZINDWEB, AZ_EMAIL, AZRIFERI,  AZREGFIS as RegimeFiscaleAzienda,  AZREAUFF as UfficioREAAzienda, AZREAAZI as NumeroREAAzienda, AZCAPSOC as CapitaleSociale, AZSOCUNI as SocioUnico,  AZSTALIQ as StatoLiquidazione,  AZESIIVA AS EsigibilitaIVA, AZIMPBOL as ImportoBollo, AZMINBOL as ImportoApplicazioneBollo  FROM ANA_AZIENDE WHERE AZCODAZI='START'");
                    break;

                default:
                    // This case also removes the dateformat prefix, so an unknown table name
                    // always gives an empty string.
                    mSQLQuery = "";
                    break;
            }

            return mSQLQuery;
        }
        #endregion
    }
}
