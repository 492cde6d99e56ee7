/*
 * Reads and writes company records in a Jet (OLE DB) file or a SQL Server database, and builds the
 * SELECT text that picks operators, resources, customers, services, calendar events, billing
 * totals and prepaid packages for syncing. The Connect methods only build connection objects into
 * public fields. The data methods take a connection, open it if it is Closed, run one command and
 * close it again. VerifyCompany reads a licence row and compares its end date, plus a grace
 * period, with a time from a network time server fetched through the nested WWWClass.
 * GetSQLQueryString only returns text; its mTypeDB flag must match the connection the caller later
 * runs that text on.
 */
using System;
using System.Data.OleDb;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using PRIMOGetWeb.DBManager;

namespace PRIMOSync_WebCalendar.DBManager
{
    /// <summary>
    /// Connections are kept in public fields so callers can pass them back into the data methods on
    /// later calls. No method in this class disposes them.
    /// </summary>
    public class WDataManager
    {

        //Primo Db Access
        private string m_nomeFileDbLocal = null;
        /// <summary>
        /// Built by ConnectData and meant for the OLE DB overloads ReturnIDAZIENDA and
        /// SetDatiAzienda; it stays null until ConnectData runs.
        /// </summary>
        public OleDbConnection m_ConnectionLocal = null;
        /// <summary>
        /// Built by ConnectDataSQL and meant for the _SQL overloads; it stays null until that call.
        /// </summary>
        public SqlConnection m_ConnectionSQL = null;
        /// <summary>
        /// Copies of the ConnectDataSQL arguments, kept so callers can read the server, database
        /// and password that were used.
        /// </summary>
        public string SQLServerName;
        public string SQLDbName;
        public string SQLPsw;

        /// <summary>
        /// Set only by ConnectRemoteNSServer; VerifyCompany expects a connection of this kind as
        /// its first argument.
        /// </summary>
        public SqlConnection m_ConnectionNS = null;

        /// <summary>
        /// Path of the second Jet file, recorded by ConnectTempData.
        /// </summary>
        private string m_nomeFileDbTemp = null;
        /// <summary>
        /// Connection to the second Jet file; like the others it is created closed.
        /// </summary>
        public OleDbConnection m_ConnectTemp = null;

        /// <summary>
        /// Static, so one value is shared by all instances; it starts false and nothing in this
        /// class changes it.
        /// </summary>
        public static bool CtrlStruttTable = false;


        //Primo Db Access
        public void ConnectData(string nomeFileDb)
        {
            //controllo connesione al db
            m_nomeFileDbLocal = nomeFileDb;

            // Only creates the connection object; it is opened later by whichever data method
            // finds it Closed. The file path is placed into the connection string exactly as
            // passed.
            m_ConnectionLocal = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" 
                + m_nomeFileDbLocal + ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;");
        }

        //Primo Db SQL Access
        public void ConnectDataSQL(string pServerName, string pDBName, string pSaPsw)
        {
            //controllo connesione al db
            SQLServerName = pServerName;
            SQLDbName = pDBName;
            SQLPsw = pSaPsw;
            // Logs in as the fixed sa user with the given password. MultipleActiveResultSets=true
            // lets more than one data reader be open on this connection at the same time.
            m_ConnectionSQL = new SqlConnection("Data Source=" + pServerName + "; Initial Catalog=" + pDBName + "; User id=sa;Password=" + pSaPsw + "; MultipleActiveResultSets=true;");
        }

        //Primo Temp Db Access
        public void ConnectTempData(string nomeFileDbTemp)
        {
            //controllo connesione al db
            m_nomeFileDbTemp = nomeFileDbTemp;

            // Same provider as the main file, but with an empty database password in the
            // connection string.
            m_ConnectTemp = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
                + m_nomeFileDbTemp + ";Jet OLEDB:Database Password=;");

        }

        //connessione SQL Server remoto
        public void ConnectRemoteNSServer(string pRemoteServer, string pRemoteDb, string pRemoteUid, string pRemotePsw)
        {
            //controllo connesione al db Remoto
            m_ConnectionNS = new SqlConnection("Data Source=" + pRemoteServer + "; Initial Catalog=" + pRemoteDb + "; User id=" + pRemoteUid + ";Password=" + pRemotePsw + "; " );

        }

        //Ritorna lo stato dell azienda- attivo, scaduto, disattivato
        public byte VerifyCompany(SqlConnection pConnNS, string pCodAzienda)
        {
            // Return codes: 2 means the extended end date is not before network time, 1 means it
            // is before, 0 means the option is not "SI" or there is no end date, and 99 means a
            // SqlException was raised.
            byte Azienda_Status = 0;
            // Stays null when no row matches or ANDTSCFC is DBNull; that null is what leads to
            // status 0 below.
            DateTime? _datascadenza = null;
            // Stays null when no row is read, which also ends in status 0, because null never
            // equals "SI".
            string optionDemoVerified = null;

            // Only SqlException is caught here. Other exceptions, such as a failed
            // Convert.ToDateTime on a non-date value, reach the caller.
            try
            {
                // Reads a fixed, unprefixed table keyed by ANCODICE. Of the six columns, only
                // ANDTSCFC and ANOPZ_02 affect the result.
                String mselectSTD = "Select ANDTSCFC, ANDTSC_A, ANDTSC_B, ANDTSC_C, ANOPZ_01, ANOPZ_02  from [STARTCONTI] where [ANCODICE]=@ANCODICE";
                SqlCommand cmdSTD = new SqlCommand(mselectSTD, pConnNS);
                // A null company code is sent as an empty string, so the parameter always has a
                // value and simply matches no row.
                cmdSTD.Parameters.AddWithValue("@ANCODICE", pCodAzienda ?? "");
                // Opens only when Closed. A connection that was already open is used as is, and it
                // is still closed further down.
                if (pConnNS.State == ConnectionState.Closed)
                    pConnNS.Open();

                using (SqlDataReader rdSTD = cmdSTD.ExecuteReader())
                {
                    // When several rows share the code, each loop pass overwrites the values, so
                    // the last row read decides the status.
                    if (rdSTD.HasRows == true)
                    {
                        while (rdSTD.Read())
                        {
                            if (!Convert.IsDBNull(rdSTD["ANDTSC_A"])) { DateTime dataAcq = Convert.ToDateTime(rdSTD["ANDTSC_A"]); }
                            if (!Convert.IsDBNull(rdSTD["ANDTSC_B"])) { DateTime dataScade70 = Convert.ToDateTime(rdSTD["ANDTSC_B"]); }
                            if (!Convert.IsDBNull(rdSTD["ANDTSC_C"])) { DateTime dataScadeNrv = Convert.ToDateTime(rdSTD["ANDTSC_C"]); }
                            // Adds a 40-day grace period to the end date. Example: an end date 30
                            // days ago gives a value 10 days ahead, so the status is 2 when the
                            // option is "SI". An end date 50 days ago gives a value 10 days past,
                            // so the status is 1.
                            if (!Convert.IsDBNull(rdSTD["ANDTSCFC"])) { _datascadenza = Convert.ToDateTime(rdSTD["ANDTSCFC"]).AddDays(40); } else { _datascadenza = null; }
                            // Convert.ToString turns DBNull into an empty string, which falls into
                            // the status 0 branch.
                            optionDemoVerified = Convert.ToString(rdSTD["ANOPZ_02"]);
                        }//end-while
                    }
                    rdSTD.Close();
                }

                // Cleanup runs only on the success path. After a SqlException these calls are
                // skipped.
                cmdSTD.Dispose();
                // Closes the connection even if the caller passed it in already open.
                pConnNS.Close();

                // GetNetworkTime catches its own errors and falls back to the machine clock, so
                // this call never ends the method with an exception.
                DateTime? returnAnswerRemote = WWWClass.GetNetworkTime();

                // An exact, case-sensitive match on "SI" is needed. Any other value, including an
                // empty string, gives status 0 whatever the date.
                if (optionDemoVerified == "SI")
                {
                    // These are lifted nullable comparisons: when _datascadenza is null, both >=
                    // and < are false, so only the == null test matches and the status stays 0.
                    if (_datascadenza >= returnAnswerRemote)
                        Azienda_Status = 2; //Azienda attiva
                    else if (_datascadenza < returnAnswerRemote) //Azienda scaduta
                        Azienda_Status = 1;
                    else if (_datascadenza == null)
                        Azienda_Status = 0;
                }
                else
                {
                    // Without the option, the date is ignored entirely.
                    Azienda_Status = 0;
                }
            }
            catch (SqlException SQLex)
            {
                string resultMessageSQLError = "Errore: " + Convert.ToString(SQLex.Number) + "- mess:" + SQLex.Message;
                // The text built just above is not returned or logged; the caller receives only
                // the code 99.
                Azienda_Status = 99;
            }
            // The value is a single byte from the set 0, 1, 2 or 99.
            return Azienda_Status;
        }


        /// <summary>
        /// Looks up one company row in ANA_AZIENDE over OLE DB and copies its web fields into a new
        /// Azienda. When no row matches, the object comes back with only the defaults from its
        /// constructor, and MsgToPrimo is never assigned.
        /// </summary>
        public Azienda ReturnIDAZIENDA(OleDbConnection pConnDb, string pCodAzienda)
        {
            // Local copy of AZCODWEB, which is assigned to IDAzienda on each row read.
            string _idazienda = "";
            Azienda myAzienda = new Azienda();
            try
            {
                // The "?" placeholder is positional, so the single parameter added next binds to
                // it whatever name it is given.
                string mselect = "Select AZCODWEB, AZWToken, AZWMachine, AZWSUsr, AZWUPS, AZATTHIDE, AZVERDB, AZFL_APP, AZLENCOD from ANA_AZIENDE where [AZCODAZI]=?";
                OleDbCommand cmd = new OleDbCommand(mselect, pConnDb);
                // A null company code is sent as an empty string, which matches no row.
                cmd.Parameters.Add("?", OleDbType.VarChar).Value = pCodAzienda ?? "";
                // Opens only when Closed, and the connection is closed again after the read.
                if (pConnDb.State == ConnectionState.Closed)
                    pConnDb.Open();

                using (OleDbDataReader rd0 = cmd.ExecuteReader())
                {
                    if (rd0.HasRows == true)
                    {
                        // If more than one row has the same AZCODAZI, the last row read overwrites
                        // every field.
                        while (rd0.Read())
                        {
                            _idazienda = rd0["AZCODWEB"].ToString();
                            myAzienda.IDAzienda = _idazienda;
                            myAzienda.AZWToken = rd0["AZWToken"].ToString();
                            myAzienda.AZWMachine = rd0["AZWMachine"].ToString();
                            myAzienda.AZWSUsr = rd0["AZWSUsr"].ToString();
                            myAzienda.AZWUPS = rd0["AZWUPS"].ToString();
                            myAzienda.MsgToPrimo = "";
                            // Convert.ToSByte and Convert.ToInt16 cannot convert DBNull. A null
                            // AZATTHIDE or AZLENCOD therefore throws, jumps to the catch, and
                            // returns an object that is only partly filled.
                            myAzienda.AZHideEvents = Convert.ToSByte(rd0["AZATTHIDE"]);
                            myAzienda.AZVERDB = rd0["AZVERDB"].ToString();
                            myAzienda.AZSYNCROAPP = rd0["AZFL_APP"].ToString();
                            myAzienda.AZLENCOD = Convert.ToInt16(rd0["AZLENCOD"]);
                        }
                    }
                    rd0.Close();
                }

                cmd.Dispose();
                // Reached only on success; after an exception the connection keeps whatever state
                // it had.
                pConnDb.Close();
            }
            catch (Exception err)
            {
                string result3 = "errore: " + err.Message;
                // "errore" in MsgToPrimo is the only sign of failure the caller gets, since on
                // success the same field is set to an empty string.
                myAzienda.MsgToPrimo = "errore";
                //log
                Utils.Lib.Log.Write(err, false, true, "ERRORE: (Return_IDAZIENDA) - Accesso Dati Azienda-Primo", "ERRORE");

                // Returns the same object, with any fields read before the failure already set.
                return myAzienda;
            }
            return myAzienda;
        }

        /// <summary>
        /// Same lookup and field mapping as ReturnIDAZIENDA, but through SqlClient with a named
        /// parameter. Here the connection is opened before the command is built rather than after.
        /// </summary>
        public Azienda ReturnIDAZIENDA_SQL(SqlConnection pConnDb, string pCodAzienda)
        {
            string _idazienda = "";
            Azienda myAzienda = new Azienda();
            try
            {
                // Opens only when Closed; the connection is closed after the reader is done.
                if (pConnDb.State == ConnectionState.Closed)
                    pConnDb.Open();


                string mselect = "Select AZCODWEB, AZWToken, AZWMachine, AZWSUsr, AZWUPS, AZATTHIDE, AZVERDB, AZFL_APP, AZLENCOD from ANA_AZIENDE where [AZCODAZI]=@AZCODAZI";
                SqlCommand cmd = new SqlCommand(mselect, pConnDb);
                // The name @AZCODAZI in the text and the parameter name must match, because
                // SqlClient binds by name.
                cmd.Parameters.Add("@AZCODAZI", SqlDbType.VarChar).Value = pCodAzienda ?? "";

                using (SqlDataReader rd0 = cmd.ExecuteReader())
                {
                    if (rd0.HasRows == true)
                    {
                        while (rd0.Read())
                        {
                            _idazienda = rd0["AZCODWEB"].ToString();
                            myAzienda.IDAzienda = _idazienda;
                            myAzienda.AZWToken = rd0["AZWToken"].ToString();
                            myAzienda.AZWMachine = rd0["AZWMachine"].ToString();
                            myAzienda.AZWSUsr = rd0["AZWSUsr"].ToString();
                            myAzienda.AZWUPS = rd0["AZWUPS"].ToString();
                            myAzienda.MsgToPrimo = "";
                            // As in the OLE DB version, a DBNull in AZATTHIDE or AZLENCOD throws
                            // and ends in the catch with MsgToPrimo set to "errore".
                            myAzienda.AZHideEvents = Convert.ToSByte(rd0["AZATTHIDE"]);
                            myAzienda.AZVERDB = rd0["AZVERDB"].ToString();
                            myAzienda.AZSYNCROAPP = rd0["AZFL_APP"].ToString();
                            myAzienda.AZLENCOD = Convert.ToInt16(rd0["AZLENCOD"]);
                        }
                    }
                    rd0.Close();
                }

                cmd.Dispose();
                // Reached only on success.
                pConnDb.Close();
            }
            catch (Exception err)
            {
                string result3 = "errore: " + err.Message;
                // The exception is written to the log and the caller sees "errore" in MsgToPrimo.
                myAzienda.MsgToPrimo = "errore";
                //log
                Utils.Lib.Log.Write(err, false, true, "ERRORE: (Return_IDAZIENDA) - Accesso Dati Azienda-Primo", "ERRORE");

                return myAzienda;
            }
            return myAzienda;
        }


        /// <summary>
        /// Writes the token, user and password into the ANA_AZIENDE row for the given company over
        /// OLE DB. It returns true once the UPDATE runs, even when no row matched, and false on any
        /// exception.
        /// </summary>
        public bool SetDatiAzienda(OleDbConnection pConnDb, string pCodAzienda, string pToken, string pUserAccount, string pUserPsw)
        {
            try
            {
                if (pConnDb.State == ConnectionState.Closed)
                    pConnDb.Open();

                // The @ names in the text are placeholders only. OLE DB binds parameters by
                // position, so the order of the Add calls below must follow the order of the
                // placeholders: token, user, password, then company code.
                var querystring = "UPDATE ANA_AZIENDE set AZWToken=@AZWToken, AZWSUsr=@AZWSUsr, AZWUPS=@AZWUPS where [AZCODAZI]=@AZCODAZI";

                var command = new OleDbCommand()
                {
                    CommandType = CommandType.Text,
                    Connection = pConnDb,
                    CommandText = querystring,
                };

                command.Parameters.Clear();
                // Values are sent as given; only the company code gets a null-to-empty
                // substitution.
                command.Parameters.Add("?", OleDbType.VarChar).Value = pToken;
                command.Parameters.Add("?", OleDbType.VarChar).Value = pUserAccount;
                command.Parameters.Add("?", OleDbType.VarChar).Value = pUserPsw;
                // The company code is last because its placeholder is in the WHERE clause, after
                // the three SET placeholders.
                command.Parameters.Add("?", OleDbType.VarChar).Value = pCodAzienda ?? "";
                // The affected row count is discarded, so a code that matches no row still leads
                // to true.
                command.ExecuteNonQuery();

                command.Dispose();
                // On the exception path this Close is not reached, and the connection stays open.
                pConnDb.Close();
                return true;
            }
            catch (Exception err)
            {
                string result3 = "errore in aggiornamento DatiAzienda: " + err.Message;
                // The message text stays local; the caller learns only that the update failed.
                return false;
            }
        }

        /// <summary>
        /// SqlClient version of SetDatiAzienda with the same return rules: true after the UPDATE
        /// runs, even with zero rows changed, and false on any exception.
        /// </summary>
        public bool SetDatiAzienda_SQL(SqlConnection pConnDb, string pCodAzienda, string pToken, string pUserAccount, string pUserPsw)
        {
            try
            {
                if (pConnDb.State == ConnectionState.Closed)
                    pConnDb.Open();

                var querystring = "UPDATE ANA_AZIENDE set AZWToken=@AZWToken, AZWSUsr=@AZWSUsr, AZWUPS=@AZWUPS where [AZCODAZI]=@AZCODAZI";

                var command = new SqlCommand()
                {
                    CommandType = CommandType.Text,
                    Connection = pConnDb,
                    CommandText = querystring,
                };

                // SqlClient binds by name here, so the order of these Add calls does not matter,
                // but each name must match its placeholder in the text exactly.
                command.Parameters.Clear();
                command.Parameters.Add("@AZWToken", SqlDbType.VarChar).Value = pToken;
                command.Parameters.Add("@AZWSUsr", SqlDbType.VarChar).Value = pUserAccount;
                command.Parameters.Add("@AZWUPS", SqlDbType.VarChar).Value = pUserPsw;
                command.Parameters.Add("@AZCODAZI", SqlDbType.VarChar).Value = pCodAzienda ?? "";
                command.ExecuteNonQuery();

                command.Dispose();
                pConnDb.Close();
                return true;
            }
            catch (Exception err)
            {
                string result3 = "errore in aggiornamento DatiAzienda: " + err.Message;
                // As in the OLE DB version, Close is skipped on failure and only false is
                // returned.
                return false;
            }
        }

        /// <summary>
        /// Returns the query text for the key in pTabella and executes nothing. pCodAzienda is
        /// glued in front of each table name, so a prefix "X" turns OPERATORI into XOPERATORI.
        /// mTypeDB "0" produces Jet syntax with #date# literals; any other value produces SQL
        /// Server syntax. pDaysNumb is used only by BILL_HISTORY, pIDSerial only by
        /// SCHEDE_TECNICHE_DETAIL, and pCodCliente by the customer-specific cases.
        /// </summary>
        public string GetSQLQueryString(string pTabella, string pCodAzienda, string pDataSyncro, string mTypeDB, byte pDaysNumb = 7, string pCodCliente = "", int pIDSerial = 0)
        {
            string Query = string.Empty;
            // pDataSyncro is parsed with the current culture and written back as year-month-day.
            // An empty string stays empty, which leaves empty literals such as ## or '' in the
            // filters. A null pDataSyncro is not equal to "" and goes into Convert.ToDateTime.
            string DataValore = pDataSyncro != "" ? Convert.ToDateTime(pDataSyncro).ToString("yyyy-MM-dd") : "";
            // The SQL Server branch starts every query with SET dateformat YMD so that the
            // year-month-day literals below are read in that order. Cases that add nothing still
            // return this prefix.
            Query = mTypeDB == "0" ? "" : "SET dateformat YMD";
            // Single quotes are doubled so the code can sit inside a quoted literal; for example
            // ab'c becomes ab''c. A null value is left null, and the cases that read
            // pCodCliente.Length then throw NullReferenceException.
            if (pCodCliente != null) pCodCliente = pCodCliente.Replace("'", "''");

            switch (pTabella)
            {
                // Operators, with aliases that give the column names the caller reads by name.
                case "OPERATORI":

                    Query = Query + "  SELECT OPCODICE as operator_id, OPDESCRI as description, OPPLANNI as operator_section, OPCOLORE as int_color, "
                                    + " '' AS hex_color, UTDC, UTDV, OPFLOBSO as state_active, OPFLESCL as state_calendar, WSDT as last_syncro, "
                                    + " OPSEQUEN as SortValue, OPNOBOOK as AvailableForBooking "
                                    + " FROM " + pCodAzienda + "OPERATORI ";
                    if (mTypeDB == "0")
                    {
                        // Selects rows changed since the date and never synced, rows changed after
                        // their last sync, or rows never synced. Because WSDT IS NULL stands alone
                        // as an alternative, every never-synced row is returned whatever its UTDV.
                        Query = Query + " WHERE ((UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT)  OR (WSDT IS NULL)) ";
                    }
                    else
                    {
                        // Same idea as the Jet filter, but with >= against WSDT. A row whose UTDV
                        // equals its WSDT is selected here and not in the Jet branch.
                        Query = Query + " WHERE (UTDV >= '" + DataValore + "' AND WSDT IS NULL)  OR ((WSDT IS NOT NULL AND UTDV >= WSDT)  OR (WSDT IS NULL)) ";
                    }
                    // Ordered by sort value, then description, then code.
                    Query += " Order by OPSEQUEN, OPDESCRI, OPCODICE ";
                    break;

                // Resources, using the same three-way change filter as operators.
                case "RISORSE":

                    Query = Query + "  SELECT RSCODICE as resource_code, RSDESCRI as resource_description, RSCOLORE as int_color, '' AS hex_color, "
                                    + "RSPLANNI as resource_section, UTDC, UTDV, RSFLOBSO as resource_state, "
                                    + "WSDT as last_syncro, RSSEQUEN as SortValue "
                                    + " FROM " + pCodAzienda + "TAB_RISOR_SE ";
                    if (mTypeDB == "0")
                    {
                        Query = Query + " WHERE ((UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT)  OR (WSDT IS NULL)) ";
                    }
                    else
                    {
                        // Again >= against WSDT, unlike the strict > in the Jet branch.
                        Query = Query + " WHERE (UTDV >= '" + DataValore + "' AND WSDT IS NULL)  OR ((WSDT IS NOT NULL AND UTDV >= WSDT)  OR (WSDT IS NULL)) ";
                    }
                    Query += " Order by RSCODICE ";
                    break;

                // Customers are CONTI rows with ANTIPCON = 'C'. Fidelity points come from a
                // correlated subquery on the card code.
                case "CLIENTI":
                    
                    Query += " SELECT ANCODICE as customers_id, ANDESCRI AS customers_description, ANDESCR2 AS customers_alias, ANDATNAS as customers_dateofbirth, " 
                        + " ANINDIRI as customers_addr, AN___CAP as customers_postalcode, ANLOCALI as customers_city, ANPROVIN as customers_area, ANCODFIS as customers_fiscalcode,  " 
                        + " ANNUMCEL as customers_mobile, ANTELEFO as customers_telephones1, ANTELFAX AS customers_telephones2, ANTELEF2 AS customers_telephones3, " 
                        + " AN_EMAIL as customers_email, ANINDWEB as customers_website, AN_SKYPE as customers_skype, ANTWITTE as customers_twitter, ANFABOOK as customers_facebook, "
                        + " ANFLOBSO as customers_state,  WSDT as last_syncro, AN_SESSO as customers_sex,  ANNOMEAN as customers_name,  ANCOGNAN as customers_surname, "
                        + " ANOPEPRE as customers_preferred_operator,  "
                        + " ANFIDCAR as customers_fidelity, ANDTRIFC as customers_fidelity_start, ANDTSCFC as fidelity_end, " 
                        + " ANMSGAPP as customer_web_access, ANCODAPP as customer_web_pin, " 
                        + " ANCODWEB as customer_IdmUserId, ";
                        if (mTypeDB == "0")
                        {
                            // CStr is the Jet way to turn the points into text; the SQL Server
                            // branch does the same with CAST to VARCHAR(10). STARTFID_CARD is a
                            // fixed table name that is not built from pCodAzienda.
                            Query += " (SELECT CStr(FCTOTPUN)  FROM STARTFID_CARD WHERE FC__TIPO = 'CLI' AND FCCODBAR = ANFIDCAR ) as fidelity_point ";
                        }
                        else
                        {
                            Query += " (SELECT CAST(FCTOTPUN as VARCHAR(10))  FROM STARTFID_CARD WHERE FC__TIPO = 'CLI' AND FCCODBAR = ANFIDCAR ) as fidelity_point ";
                        }
                    // The customer-type test comes first, so the change filter that follows is
                    // joined with AND.
                    Query += " FROM " + pCodAzienda + "CONTI WHERE ANTIPCON = 'C' ";

                    if (mTypeDB == "0")
                    {
                        Query = Query + " AND ((UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT)  OR (WSDT IS NULL)) ";
                    }
                    else
                    {
                        // In this branch a plain UTDV > WSDT replaces the WSDT IS NOT NULL guard.
                        // A comparison with a null WSDT is not true, so the effect matches.
                        Query = Query + " AND ((UTDV >= '" + DataValore + "' AND WSDT IS NULL) OR (UTDV>WSDT) OR (WSDT IS NULL))";
                    }
                    Query += " Order by ANCODICE ";
                    break;

                // Services: articles of type SER that are neither excluded nor cost items, joined
                // to the general table to get the VAT rate as treat_aliquota.
                case "TRATTAMENTI":
              
                    // The WHERE clause tests TAB_GEN.TGCHIAVE = 'CODIVA'. Article rows with no
                    // matching TAB_GEN row have a null there, so the RIGHT JOIN returns only
                    // articles whose VAT code matches.
                    Query = Query + "  SELECT ARCODICE as treat_code, ARDESCRI as treat_description, ARDESCR2 as treat_description2, ARCODIVA, "
                                    + "ARPREZZO as treat_price, UTDC, UTDV, WSDT as last_syncro, "
                                    + "ARFLPRZIVAT, ARDURMIN as treat_duration, ARDURPOS as treat_waittime, ARFLOBSO as treat_state, "
                                    + "ARFLESCL, ARFL_WEB as treat_visibleonweb, "
                                    + "ARSEQUEN As SortValue, " + pCodAzienda + "TAB_GEN.TGVALORE As treat_aliquota "
                                    + " FROM " + pCodAzienda + "TAB_GEN RIGHT JOIN " + pCodAzienda + "ART_ICOL ON " + pCodAzienda + "TAB_GEN.TGCODICE = " + pCodAzienda + "ART_ICOL.ARCODIVA "
                                    + " WHERE (ARTIPART = 'SER' AND ARFLESCL = 'NO' AND " + pCodAzienda + "TAB_GEN.TGCHIAVE='CODIVA' AND "
                                    + " ARFLCOST = 'NO' ) ";
                   
                    if (mTypeDB == "0")
                    {
                        Query = Query + " AND (((UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT)  OR (WSDT IS NULL))) ";
                    }
                    else
                    {
                        // No ORDER BY is added for services, so row order is left to the database.
                        Query = Query + " AND ((UTDV >= '" + DataValore + "' AND WSDT IS NULL) OR (UTDV>WSDT) OR (WSDT IS NULL)) ";
                    }
                    break;

                // Lists the operators allowed for one service. Here pCodCliente carries the
                // service code, already quote-doubled above.
                case "TRATTAMENTI_OPERATORI":

                    Query = Query + "  SELECT AOCODSER as treat_code, AOOPERAT as treat_operator "
                                    + " FROM " + pCodAzienda + "ART_OPER "
                                    + " WHERE AOCODSER = '" + pCodCliente + "' "
                                    + " ORDER BY AOOPERAT ";
                    break;

                case "EVENTI":
                    // Events need a lower bound, so an empty sync date is replaced by a fixed
                    // default start date.
                    if (DataValore == "")
                    {
                        DataValore = Convert.ToDateTime("01/01/2018").ToString("yyyy-MM-dd");
                    }


                    // Each event is joined to its detail rows, so an event with several service
                    // lines yields one row per line. The selected columns must stay in the same
                    // count and order as the deleted-events SELECT below, because the two are
                    // joined with UNION.
                    Query = Query + " SELECT " + pCodAzienda + "CAL_EVENTI.EventID, " + pCodAzienda + "CAL_EVENTI.StartDateTime, " + pCodAzienda + "CAL_EVENTI.EndDateTime, " + pCodAzienda + "CAL_EVENTI.Subject, " 
                                + pCodAzienda + "CAL_EVENTI.Location, " + pCodAzienda + "CAL_EVENTI.EVPLANNI, " + pCodAzienda + "CAL_EVENTI.IsPrivate, " + pCodAzienda + "CAL_EVENTI.COD_OPERATORE, " + pCodAzienda + "CAL_EVENTI.VAL_RISORSA, " 
                                + pCodAzienda + "CAL_EVENTI.EVSERDOC, " + pCodAzienda + "CAL_EVENTI.EVCOLLEGA, " + pCodAzienda + "CAL_EVENTI.Modified, " + pCodAzienda + "CAL_EVENTI.Created, " 
                                + pCodAzienda + "CAL_EVENTI.TIP_CONTO, " + pCodAzienda + "CAL_EVENTI.COD_CONTO, " 
                                + pCodAzienda + "CAL_EVENTI.Body, " 
                                + pCodAzienda + "CAL_EVENT_DETT.EVROWORD, " + pCodAzienda + "CAL_EVENT_DETT.EVROW_ID, " 
                                + pCodAzienda + "CAL_EVENT_DETT.EVTIPART, " + pCodAzienda + "CAL_EVENT_DETT.EVCODART, " + pCodAzienda + "CAL_EVENT_DETT.EVQUANTI, " + pCodAzienda + "CAL_EVENT_DETT.EVDURMIN, ";

                        if (mTypeDB == "0")
                        {
                            // Jet gets the literal '0' as DeleteDateTime, while the SQL Server
                            // branch gets Null; in both, StateEvent is empty for live events.
                            Query = Query + " '0' AS DeleteDateTime, " 
                                + pCodAzienda + "CAL_EVENTI.WSDT, " + pCodAzienda + "CAL_EVENTI.W_EVENTID, " 
                                + " '' as StateEvent "
                                + " FROM " + pCodAzienda + "CAL_EVENT_DETT INNER JOIN " + pCodAzienda + "CAL_EVENTI ON " 
                                + pCodAzienda + "CAL_EVENT_DETT.EVENTID = " + pCodAzienda + "CAL_EVENTI.EventID ";
                        }
                        else
                        {
                            Query = Query + " Null AS DeleteDateTime, " 
                                + pCodAzienda + "CAL_EVENTI.WSDT, " + pCodAzienda + "CAL_EVENTI.W_EVENTID, " 
                                + " '' as StateEvent "
                                + " FROM " + pCodAzienda + "CAL_EVENT_DETT INNER JOIN " + pCodAzienda + "CAL_EVENTI ON " 
                                + pCodAzienda + "CAL_EVENT_DETT.EVENTID = " + pCodAzienda + "CAL_EVENTI.EventID ";
                        }

                        if (mTypeDB == "0")
                        {
                            // In Jet, AND binds tighter than OR. The filter therefore reads: a
                            // start on or after the date and never synced, or modified after the
                            // last sync with a start date on or after the date. DateValue drops
                            // the time part before comparing.
                            Query = Query + " WHERE (" + pCodAzienda + "CAL_EVENT_DETT.EVTIPART='SER' ) AND " 
                                + " ((" + pCodAzienda + "CAL_EVENTI.StartDateTime >=#" + DataValore + "#" 
                                + " AND " + pCodAzienda + "CAL_EVENTI.WSDT Is Null) " 
                                + " OR (" + pCodAzienda + "CAL_EVENTI.Modified > " + pCodAzienda + "CAL_EVENTI.WSDT) "
                                + " AND (DateValue([" + pCodAzienda + "CAL_EVENTI].[StartDateTime])>=#" + DataValore + "#)) ";
                            // In Jet, the ordering is attached to the first SELECT, before the
                            // UNION is appended.
                            Query = Query + "  order by " + pCodAzienda + "CAL_EVENTI.EventID, " + pCodAzienda + "CAL_EVENT_DETT.EVROWORD ";
                        }
                        else
                        {
                            // Same two conditions as the Jet filter, with convert(datetime, ...)
                            // applied to StartDateTime before the comparison with the quoted date.
                            Query = Query + " WHERE (" + pCodAzienda + "CAL_EVENT_DETT.EVTIPART='SER' ) AND " 
                                + " ((convert(datetime, " + pCodAzienda + "CAL_EVENTI.StartDateTime) >='" + DataValore + "'" 
                                + " AND " + pCodAzienda + "CAL_EVENTI.WSDT IS NULL) " 
                                + " OR (convert(datetime, " + pCodAzienda + "CAL_EVENTI.StartDateTime) >='" + DataValore + "'" 
                                + " AND " + pCodAzienda + "CAL_EVENTI.Modified > " + pCodAzienda + "CAL_EVENTI.WSDT)) ";
                        }       
                    

                    // Adds the deleted events, with constant filler columns for the detail fields
                    // and StateEvent set to 'Deleted'. The opening parenthesis before this SELECT
                    // is closed in the filters below: by the double parenthesis in the SQL Server
                    // branch, and by the final parenthesis in the Jet branch.
                    Query = Query + " UNION " 
                        + " (SELECT " + pCodAzienda + "CAL_EVENTI_DEL.EventID, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.StartDateTime, " + pCodAzienda + "CAL_EVENTI_DEL.EndDateTime, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.Subject, " + pCodAzienda + "CAL_EVENTI_DEL.Location, " + pCodAzienda + "CAL_EVENTI_DEL.EVPLANNI, '' AS IsPrivate, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.COD_OPERATORE, " + pCodAzienda + "CAL_EVENTI_DEL.VAL_RISORSA, 0 AS EVSERDOC, 0 AS EVCOLLEGA, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.Modified, " + pCodAzienda + "CAL_EVENTI_DEL.Created, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.TIP_CONTO, " + pCodAzienda + "CAL_EVENTI_DEL.COD_CONTO,  " 
                        + " '' AS Body, " 
                        + " 0 AS EVROWORD, 0 as EVROW_ID, '' AS EVTIPART, '' AS EVCODART, 0 as EVQUANTI, 0 AS EVDURMIN, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime, " 
                        + pCodAzienda + "CAL_EVENTI_DEL.WSDT, " + pCodAzienda + "CAL_EVENTI_DEL.W_EVENTID, " 
                        + " 'Deleted' as StateEvent "
                        + " FROM " + pCodAzienda + "CAL_EVENTI_DEL ";
                    if (mTypeDB == "0")
                    {
                        // Only deletions after a recorded sync are returned; a deleted event whose
                        // WSDT is null is not sent.
                        Query = Query + " WHERE (" + pCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime > " + pCodAzienda + "CAL_EVENTI_DEL.WSDT "
                            + " AND " + pCodAzienda + "CAL_EVENTI_DEL.WSDT IS NOT NULL) ";
                    }
                    else
                    {
                        // The last parenthesis closes the "(SELECT" opened at the start of the
                        // deleted-events query.
                        Query = Query + " WHERE (" + pCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime > " + pCodAzienda + "CAL_EVENTI_DEL.WSDT) " 
                            + " AND (" + pCodAzienda + "CAL_EVENTI_DEL.WSDT IS NOT NULL)) ";
                    }

                    if (mTypeDB == "1")
                    {
                        // In the SQL Server branch the ordering is appended after the whole union.
                        Query = Query + "  order by " + pCodAzienda + "CAL_EVENTI.EventID, " + pCodAzienda + "CAL_EVENT_DETT.EVROWORD ";
                    }
                    else
                    {
                        // In the Jet branch the deleted half also gets the StartDateTime lower
                        // bound, and the closing parenthesis ends the deleted-events subquery.
                        Query = Query + " AND " + pCodAzienda + "CAL_EVENTI_DEL.StartDateTime >=#" + DataValore + "#)";
                    }
                    break;

                // Returns a single CONTI row laid out as company and division data. The division
                // fields repeat the company fields.
                case "COMPANY":

                    // There are nine extra properties, each selected twice, as company_ and as
                    // division_. Each label comes from TAB_GEN with key PERSON and code nn, each
                    // code from ANPERSnn, and each value from PER_SONAL matched on that code.
                    // tipo_contratto is 'noleggio' when property 05 has the value 'SI' and
                    // 'abbonamento' otherwise.
                    Query = Query + " SELECT  TOP 1 ANCODICE as company_id, "
                                    + "'' AS division_id, ANDESCRI AS company_name, ANDESCRI AS division_name, "
                                    + " ANINDIRI as company_addr, ANINDIRI as division_addr, "
                                    + " AN___CAP as company_postal_code, AN___CAP as division_postal_code, "
                                    + " ANLOCALI as company_city, ANLOCALI as division_city, "
                                    + " ANPROVIN as company_area, ANPROVIN as division_area, "
                                    + " ANNUMCEL as company_telephones1, ANTELEFO as company_telephones2, ANTELFAX AS company_telephones3, ANTELEF2 AS company_telephones4, "
                                    + " ANNUMCEL as division_telephones1, ANTELEFO as division_telephones2, ANTELFAX AS division_telephones3, ANTELEF2 AS division_telephones4, "
                                    + " AN_EMAIL as company_email, AN_EMAIL as division_email, "  
                                    + " ANFLOBSO as company_state,  "
                    
                                    + " (Select TGDESCR from "+ pCodAzienda +"TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '01') AS company_extra_property_label01, ANPERS01 as company_extra_property_cod01, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='01' and PSCODICE= "+pCodAzienda+ "CONTI.ANPERS01) as company_extra_property_value01, "
                                     + " (Select TGDESCR from "+ pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '02') AS company_extra_property_label02, ANPERS02 as company_extra_property_cod02, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='02' and PSCODICE= "+pCodAzienda+ "CONTI.ANPERS02) as company_extra_property_value02, "
                                     + " (Select TGDESCR from "+ pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '03') AS company_extra_property_label03, ANPERS03 as company_extra_property_cod03, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='03' and PSCODICE= "+pCodAzienda+ "CONTI.ANPERS03) as company_extra_property_value03, "
                                     + " (Select TGDESCR from "+ pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '04') AS company_extra_property_label04, ANPERS04 as company_extra_property_cod04, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='04' and PSCODICE= "+pCodAzienda+ "CONTI.ANPERS04) as company_extra_property_value04, "
                                     + " (Select TGDESCR from "+ pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '05') AS company_extra_property_label05, ANPERS05 as company_extra_property_cod05, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='05' and PSCODICE= "+pCodAzienda+ "CONTI.ANPERS05) as company_extra_property_value05, "
                                     + " Case WHEN (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='05' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS05) = 'SI' THEN 'noleggio' ELSE 'abbonamento' END AS tipo_contratto,  "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '06') AS company_extra_property_label06, ANPERS06 as company_extra_property_cod06, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='06' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS06) as company_extra_property_value06, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '07') AS company_extra_property_label07, ANPERS07 as company_extra_property_cod07, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='07' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS07) as company_extra_property_value07, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '08') AS company_extra_property_label08, ANPERS08 as company_extra_property_cod08, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='08' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS08) as company_extra_property_value08, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '09') AS company_extra_property_label09, ANPERS09 as company_extra_property_cod09, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='09' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS09) as company_extra_property_value09, "

                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '01') AS division_extra_property_label01, ANPERS01 as division_extra_property_cod01, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='01' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS01) as division_extra_property_value01, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '02') AS division_extra_property_label02, ANPERS02 as division_extra_property_cod02, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='02' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS02) as division_extra_property_value02, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '03') AS division_extra_property_label03, ANPERS03 as division_extra_property_cod03, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='03' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS03) as division_extra_property_value03, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '04') AS division_extra_property_label04, ANPERS04 as division_extra_property_cod04, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='04' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS04) as division_extra_property_value04, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '05') AS division_extra_property_label05, ANPERS05 as division_extra_property_cod05, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='05' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS05) as division_extra_property_value05, "
                                     + "(Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '06') AS division_extra_property_label06, ANPERS06 as division_extra_property_cod06, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='06' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS06) as division_extra_property_value06, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '07') AS division_extra_property_label07, ANPERS07 as division_extra_property_cod07, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='07' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS07) as division_extra_property_value07, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '08') AS division_extra_property_label08, ANPERS08 as division_extra_property_cod08, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='08' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS08) as division_extra_property_value08, "
                                     + " (Select TGDESCR from " + pCodAzienda + "TAB_GEN where TGCHIAVE='PERSON' and TGCODICE= '09') AS division_extra_property_label09, ANPERS09 as division_extra_property_cod09, (Select PSDESCRI from " + pCodAzienda + "PER_SONAL where PSCODPER='09' and PSCODICE= " + pCodAzienda + "CONTI.ANPERS09) as division_extra_property_value09, "

                                     + " ANOPZ_02 as company_extra_property_google, ANOPZ_02 as division_extra_property_google,  "
                                     
                                    + " WSDT as last_syncro, "
                                    + " (Select TOP 1[CodiceUtente] from Attivazioni where FDPOSTAZ = 'PRINCIPALE' and IDPrimo = ANCODICE order by[Data] DESC, [ID] DESC) AS LocalMachine_id, "
                                    + " ANWMachine, "
                                    + " CASE "
                                    + "  WHEN ANWMachine = null THEN (Select TOP 1 [CodiceUtente] from Attivazioni where FDPOSTAZ = 'PRINCIPALE' and IDPrimo = ANCODICE order by [Data] DESC, [ID] DESC) "
                                    + " ELSE ANWMachine END AS installation_id, "
                    
                                    + " ANINDWEB, ANORIGIN, ANSOCNET, ANSPEDIZ, "
                                    + " AN_PORTO, ANCAUTRA, ANDTSC_A, ANDTSC_B, "
                                    + " ANDESCR2, ANCODFIS as company_fiscalcode, ANPARIVA as company_partitaiva, ANCODLIS as company_version, ANDATNAS, ANPROFES, ANFATT_A, "
                                    + " ANCODSDI as company_codsdi, ANEMAPEC as company_pec, "
                                    + " ANFL_WEB AS agenda_web, " // aggiunge flag web agenda 
                                    + " ANFL__FE AS FE_status, "
                                    + " ANCONSDI AS FE_provider, "
                                    + " CONVERT(VARCHAR(30), ANIMPCAN, 1) AS company_fee, "
                                    + " (Select Convert(varchar,MAX([StartDateTime]),120) FROM " + pCodAzienda + "CAL_EVENTI"
                                    + "        where COD_CONTO = ANCODICE AND IsPrivate = 1)  as company_last_support_contact ,"
                                    + " ANFIDCAR as company_licence, ANDTRIFC as company_licence_start, ANDTSCFC as company_licence_end "
                                    + " FROM " + pCodAzienda + "CONTI ";


                    if (mTypeDB == "0")
                    {
                        // The Jet filter has no ANTIPCON or ANFLOBSO test on the first two
                        // alternatives, so any account type changed since the date or after its
                        // last sync can match. TOP 1 then keeps a single row.
                        Query = Query + " WHERE (UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT) "
                            + " OR (WSDT IS NULL AND ANTIPCON='C') ";
                    }
                    else
                    {
                        // The SQL Server filter first limits rows to customers with ANFLOBSO =
                        // 'NO', then applies the usual change filter.
                        Query = Query + " WHERE ANTIPCON='C' AND ANFLOBSO='NO' " 
                          + "  AND ((UTDV >= '" + DataValore + "' AND WSDT IS NULL) " 
                          + " OR (UTDV>WSDT) OR (WSDT IS NULL))";
                    }
                    break;

                // This table is not prefixed. Here pCodAzienda is used as the AZCODAZI key value,
                // with its quotes doubled.
                case "ANA_AZIENDE":

                    // Company details plus the SMS settings, aliased as division_ columns.
                    Query = Query + " SELECT '' AS division_id, AZRAGAZI AS division_name, "
                                    + " AZINDAZI as division_addr, AZCAPAZI as division_postal_code, AZLOCAZI as division_city, AZPROAZI as division_area, "
                                    + " AZTELEFO as division_telephones1, AZMAILAZI as division_email, "
                                    + " AZSMSABILIT as division_smsenable, AZSMSUSR as division_smsuser, AZSMSPSW as division_smspsw, "
                                    + " AZSMSMIT as division_smssender, AZPREFISINT as division_smsprefix, AZSMSLENALIAS as division_smslenalias, "
                                    + " AZSMSCREEST as division_smscreditoestero, AZSMSTXTCOM as division_smsbirthtxt, AZSMSORACOM as division_smsbirthsendhour, "
                                    + " AZSMSGIOVER as division_smsbirthdayverify, AZSMSULTGIOVER as division_smsbirthlastverify, "
                                    + " AZSMSTXTPRO as division_smsreminder, AZSMSOREPRE as division_smshourreminder, "
                                    + " WSDT as last_syncro "
                                    + " FROM ANA_AZIENDE "
                                    + " WHERE AZCODAZI = '" + (pCodAzienda ?? "").Replace("'", "''") + "' ";

                    if (mTypeDB == "0")
                    {
                        // Same three-way change filter as the other tables, applied with AND after
                        // the key test.
                        Query = Query + " AND ((UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT) OR (WSDT IS NULL)) ";
                    }
                    else
                    {
                        Query = Query + " AND ((UTDV >= '" + DataValore + "' AND WSDT IS NULL) OR (UTDV>WSDT) OR (WSDT IS NULL)) ";
                    }
                    break;

                // Planning sections with work hours, days and view settings, using the change
                // filter shared by operators and resources.
                case "PLANNING":

                    Query = Query + "  SELECT PLCODICE as section_code, PLDESCRI as section_description, PLSTATIM as section_startworktime, PLENDTIM as section_endworktime,  "
                                    + " PLWORKWE as section_daywork , PLTIMSCA as section_timescale, PLCOLONN as section_viewtype, PL__VIEW as section_timeview,  "
                                    + " PLCOLORE as section_colorview "
                                    + " FROM "+ pCodAzienda + "TAB_PLANNING ";
                    if (mTypeDB == "0")
                    {
                        Query = Query + " WHERE ((UTDV >= #" + DataValore + "# AND WSDT IS NULL) OR (WSDT IS NOT NULL AND UTDV > WSDT)  OR (WSDT IS NULL)) ";
                    }
                    else
                    {
                        // As with operators, UTDV >= WSDT also selects a row whose two dates are
                        // equal.
                        Query = Query + " WHERE (UTDV >= '" + DataValore + "' AND WSDT IS NULL)  OR ((WSDT IS NOT NULL AND UTDV >= WSDT)  OR (WSDT IS NULL)) ";
                    }
                    Query += " Order by PLCODICE ";
                    break;

                // Returns per-day totals, invoiced and collected, over a window that ends at the
                // sync date and starts pDaysNumb days earlier. Example: with the default 7, the
                // window covers the sync date and the seven days before it, eight calendar days in
                // all. pDaysNumb is a byte, so the window can reach back at most 255 days.
                case "BILL_HISTORY":

                    // Both branches below compute DataValore again in their own format, so this
                    // value is replaced before it is used.
                    DataValore = pDataSyncro != ""
                                    ? Convert.ToDateTime(pDataSyncro).ToString("MM-dd-yyyy")
                                    : "";
                    if (mTypeDB == "0")
                    {
                        // Jet reads #...# literals as month-day-year, so the date is written in
                        // that order here.
                        DataValore = pDataSyncro != "" ? Convert.ToDateTime(pDataSyncro).ToString("MM-dd-yyyy") : "";

                        // The inner UNION stacks invoiced amounts per document date, with 0 as
                        // collected, on top of collected amounts per due date, with 0 as invoiced.
                        // UNION takes its column names from the first SELECT, so the outer query
                        // sums FATTURATO and INCASSATO even though the second SELECT uses other
                        // aliases. The outer GROUP BY then merges both kinds of row for the same
                        // date.
                        Query = Query + " SELECT TEMP_DB_TOTALI.DATAVALORE, SUM(TEMP_DB_TOTALI.FATTURATO) AS T_FATTURATO, SUM(TEMP_DB_TOTALI.INCASSATO) AS T_INCASSATO " +
                                        " FROM (SELECT MVDATDOC as DATAVALORE, SUM([" + pCodAzienda + "DOC_DETT].MVVALRNT) AS FATTURATO, 0 AS INCASSATO " +
                                        " FROM (((" +
                                        "  [" + pCodAzienda + "DOC_MAST] INNER JOIN [" + pCodAzienda + "DOC_DETT] ON [" + pCodAzienda + "DOC_MAST].MVSERIAL = [" + pCodAzienda + "DOC_DETT].MVSERIAL) " +
                                        "  LEFT JOIN " +
                                        "[" + pCodAzienda + "ART_ICOL] ON [" + pCodAzienda + "DOC_DETT].MVCODART = [" + pCodAzienda + "ART_ICOL].ARCODICE) " +
                                        "  INNER JOIN [" + pCodAzienda + "TIP_DOC] ON [" + pCodAzienda + "DOC_MAST].MVTIPDOC = [" + pCodAzienda + "TIP_DOC].TDTIPDOC) " +
                                        " WHERE ([" + pCodAzienda + "DOC_MAST].MVDATDOC >= DateAdd('d', -" + pDaysNumb + ", #" + DataValore + "#)) AND ([" + pCodAzienda + "DOC_MAST].MVDATDOC <= #" + DataValore + "#)" +
                                        "  AND ([" + pCodAzienda + "DOC_MAST].MVTIPCON = 'C' OR [" + pCodAzienda + "DOC_MAST].MVTIPCON = 'G') AND ([" + pCodAzienda + "DOC_MAST].MVFLVEAC = 'V') " +
                                        "  AND ([" + pCodAzienda + "DOC_MAST].MVANNULL = 0) " +
                                        "  AND ([" + pCodAzienda + "TIP_DOC].TDMOVVAL = '+' OR [" + pCodAzienda + "TIP_DOC].TDMOVVAL = '-' OR ([" + pCodAzienda + "TIP_DOC].TDFATDIF=1) ) " +
                                        "  AND ([" + pCodAzienda + "TIP_DOC].TDFLACCO <> 'S') " +
                                        "  AND NOT EXISTS (SELECT  MVSERIAL FROM [" + pCodAzienda + "DOC_MAST] DOCMAST_2 WHERE [" + pCodAzienda + "DOC_MAST].MVRIFFAD = DOCMAST_2.MVSERIAL) " +
                                        " AND (TDFORVAL = 0) " +
                                        " GROUP BY MVDATDOC " +
                                        " UNION " +
                                        " SELECT " + pCodAzienda + "PAR_TITE.PTDATSCA as DATAVALORE, 0 as T_FATTURATO, Sum(" + pCodAzienda + "PAR_TITE.PTIMPORT) AS T_INCASSATO " +
                                        "  FROM ((" + pCodAzienda + "PAR_TITE LEFT JOIN " + pCodAzienda + "DOC_MAST ON " + pCodAzienda + "PAR_TITE.PTSERDOC = " + pCodAzienda + "DOC_MAST.MVSERIAL) " +
                                        "  LEFT JOIN " +
                "" + pCodAzienda + "TIP_DOC ON " + pCodAzienda + "DOC_MAST.MVTIPDOC = " + pCodAzienda + "TIP_DOC.TDTIPDOC) " +
                    "  LEFT JOIN " + pCodAzienda + "CONTI ON (" + pCodAzienda + "PAR_TITE.PTTIPCON = " + pCodAzienda + "CONTI.ANTIPCON) AND (" + pCodAzienda + "PAR_TITE.PTCODCON = " + pCodAzienda + "CONTI.ANCODICE) " +
                    "  WHERE (((" + pCodAzienda + "TIP_DOC.TDFLVEAC)='V') AND ((" + pCodAzienda + "PAR_TITE.PTFLTIPO)='S') " +
                    "  AND ((" + pCodAzienda + "PAR_TITE.PTDATSCA)>=  DateAdd('d', -" + pDaysNumb + ", #" + DataValore + "#) And (" + pCodAzienda + "PAR_TITE.PTDATSCA)<=#" + DataValore + "#)) " +
                    "  GROUP BY " + pCodAzienda + "PAR_TITE.PTDATSCA) AS TEMP_DB_TOTALI " +
                    " GROUP BY TEMP_DB_TOTALI.DATAVALORE";
                    }
                    else
                    {
                        // yyyyMMdd with no separators is read the same way by SQL Server under any
                        // dateformat setting.
                        DataValore = pDataSyncro != "" ? Convert.ToDateTime(pDataSyncro).ToString("yyyyMMdd") : "";

                        // Same structure as the Jet query. CAST(... as date) removes the time
                        // part, so amounts from one day fall into one group in the outer GROUP BY.
                        Query = Query + " SELECT CAST(TEMP_DB_TOTALI.DATAVALORE as date) AS DATAVALORE , SUM(TEMP_DB_TOTALI.FATTURATO) AS T_FATTURATO, SUM(TEMP_DB_TOTALI.INCASSATO) AS T_INCASSATO " +
                                        " FROM (SELECT MVDATDOC as DATAVALORE, SUM([" + pCodAzienda + "DOC_DETT].MVVALRNT) AS FATTURATO, 0 AS INCASSATO " +
                                        " FROM (((" +
                                        "  [" + pCodAzienda + "DOC_MAST] INNER JOIN [" + pCodAzienda + "DOC_DETT] ON [" + pCodAzienda + "DOC_MAST].MVSERIAL = [" + pCodAzienda + "DOC_DETT].MVSERIAL) " +
                                        "  LEFT JOIN " +
                                        "[" + pCodAzienda + "ART_ICOL] ON [" + pCodAzienda + "DOC_DETT].MVCODART = [" + pCodAzienda + "ART_ICOL].ARCODICE) " +
                                        "  INNER JOIN [" + pCodAzienda + "TIP_DOC] ON [" + pCodAzienda + "DOC_MAST].MVTIPDOC = [" + pCodAzienda + "TIP_DOC].TDTIPDOC) " +
                                        " WHERE ([" + pCodAzienda + "DOC_MAST].MVDATDOC >= DateAdd(d, -" + pDaysNumb + ", '" + DataValore + "')) AND ([" + pCodAzienda + "DOC_MAST].MVDATDOC <= '" + DataValore + "')" +
                                        "  AND ([" + pCodAzienda + "DOC_MAST].MVTIPCON = 'C' OR [" + pCodAzienda + "DOC_MAST].MVTIPCON = 'G' ) AND ([" + pCodAzienda + "DOC_MAST].MVFLVEAC = 'V') " +
                                        "  AND ([" + pCodAzienda + "DOC_MAST].MVANNULL = 0) " +
                                        "  AND ([" + pCodAzienda + "TIP_DOC].TDMOVVAL = '+' OR [" + pCodAzienda + "TIP_DOC].TDMOVVAL = '-' OR ([" + pCodAzienda + "TIP_DOC].TDFATDIF=1) ) " +
                                        "  AND ([" + pCodAzienda + "TIP_DOC].TDFLACCO <> 'S') " +
                                        "  AND NOT EXISTS (SELECT  MVSERIAL FROM [" + pCodAzienda + "DOC_MAST] DOCMAST_2 WHERE [" + pCodAzienda + "DOC_MAST].MVRIFFAD = DOCMAST_2.MVSERIAL) " +
                                        " AND (TDFORVAL = 0) " +
                                        " GROUP BY MVDATDOC " +
                                        " UNION " +
                                        " SELECT CAST(" + pCodAzienda + "PAR_TITE.PTDATSCA as date) as DATAVALORE, 0 as T_FATTURATO, Sum(" + pCodAzienda + "PAR_TITE.PTIMPORT) AS T_INCASSATO " +
                                        "  FROM ((" + pCodAzienda + "PAR_TITE LEFT JOIN " + pCodAzienda + "DOC_MAST ON " + pCodAzienda + "PAR_TITE.PTSERDOC = " + pCodAzienda + "DOC_MAST.MVSERIAL) " +
                                        "  LEFT JOIN " +
                "" + pCodAzienda + "TIP_DOC ON " + pCodAzienda + "DOC_MAST.MVTIPDOC = " + pCodAzienda + "TIP_DOC.TDTIPDOC) " +
                    "  LEFT JOIN " + pCodAzienda + "CONTI ON (" + pCodAzienda + "PAR_TITE.PTTIPCON = " + pCodAzienda + "CONTI.ANTIPCON) AND (" + pCodAzienda + "PAR_TITE.PTCODCON = " + pCodAzienda + "CONTI.ANCODICE) " +
                    "  WHERE (((" + pCodAzienda + "TIP_DOC.TDFLVEAC)='V') AND ((" + pCodAzienda + "PAR_TITE.PTFLTIPO)='S') " +
                    "  AND ((" + pCodAzienda + "PAR_TITE.PTDATSCA)>=  DateAdd(d, -" + pDaysNumb + ", '" + DataValore + "') And (" + pCodAzienda + "PAR_TITE.PTDATSCA)<='" + DataValore + "')) " +
                    "  GROUP BY " + pCodAzienda + "PAR_TITE.PTDATSCA) AS TEMP_DB_TOTALI " +
                    " GROUP BY TEMP_DB_TOTALI.DATAVALORE";
                    }
                    // Document filters in both branches: sales documents for customers or 'G'
                    // accounts, not cancelled, with TDMOVVAL '+' or '-' or TDFATDIF 1, TDFLACCO
                    // not 'S', TDFORVAL 0, and no MVRIFFAD pointing to an existing document.
                    break;

                // Lists one customer's 'AB' and 'PR' documents, with their non-'D' rows and any
                // matching balance from SALDIABB.
                case "ABB_PREPA":
                    // When the code is empty, nothing is added and only the SET prefix, or an
                    // empty string for Jet, is returned. A null code throws here.
                    if (pCodCliente.Length > 0)
                    {
                        // The Jet RIGHT JOIN and the SQL Server LEFT OUTER JOIN both keep document
                        // rows that have no SALDIABB row, leaving SBQTAABB and SBQTAUSA null.
                        if (mTypeDB == "0")
                        {
                            Query += " SELECT " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVTIPDOC, " 
                                + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVNUMDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC, " + pCodAzienda + "DOC_MAST.MVANNDOC, "
                                + pCodAzienda + "DOC_MAST.MVTOTIMP, " + pCodAzienda + "DOC_MAST.MVTOTIVA, " + pCodAzienda + "DOC_MAST.UTDV, " + pCodAzienda + "DOC_MAST.MVDATABBDAL, " + pCodAzienda + "DOC_MAST.MVDATABB_AL, "
                                + pCodAzienda + "DOC_DETT.CPROWNUM, " + pCodAzienda + "DOC_DETT.MVTIPRIG, " + pCodAzienda + "DOC_DETT.MVCODART, " + pCodAzienda + "DOC_DETT.MVDESART, " 
                                + pCodAzienda + "DOC_DETT.MVPREPAG, " + pCodAzienda + "DOC_DETT.MVSCAPRE, " + pCodAzienda + "SALDIABB.SBQTAABB, " + pCodAzienda + "SALDIABB.SBQTAUSA "
                                + " FROM " + pCodAzienda + "SALDIABB RIGHT JOIN (" 
                                + pCodAzienda + "DOC_MAST INNER JOIN " + pCodAzienda + "DOC_DETT ON " + pCodAzienda + "DOC_MAST.MVSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL) " 
                                + " ON (" + pCodAzienda + "SALDIABB.SBSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL) AND (" + pCodAzienda + "SALDIABB.SBCODART = " + pCodAzienda + "DOC_DETT.MVCODART) ";

                        }
                        else
                        {
                            Query += " SELECT " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVTIPDOC, " 
                                + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVNUMDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC, " + pCodAzienda + "DOC_MAST.MVANNDOC, " + pCodAzienda + "DOC_MAST.MVTOTIMP, " 
                                + pCodAzienda + "DOC_MAST.MVTOTIVA, " + pCodAzienda + "DOC_MAST.UTDV, " + pCodAzienda + "DOC_MAST.MVDATABBDAL, " + pCodAzienda + "DOC_MAST.MVDATABB_AL, " 
                                + pCodAzienda + "DOC_DETT.CPROWNUM, " + pCodAzienda + "DOC_DETT.MVTIPRIG, " + pCodAzienda + "DOC_DETT.MVCODART, " 
                                + pCodAzienda + "DOC_DETT.MVDESART, " + pCodAzienda + "DOC_DETT.MVPREPAG, " + pCodAzienda + "DOC_DETT.MVSCAPRE, " + pCodAzienda + "SALDIABB.SBQTAABB, " + pCodAzienda + "SALDIABB.SBQTAUSA "
                                + " FROM " + pCodAzienda + "DOC_MAST INNER JOIN " + pCodAzienda + "DOC_DETT ON " + pCodAzienda + "DOC_MAST.MVSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL "
                                + " LEFT OUTER JOIN " + pCodAzienda + "SALDIABB ON " + pCodAzienda + "DOC_DETT.MVSERIAL = " + pCodAzienda + "SALDIABB.SBSERIAL AND " + pCodAzienda + "DOC_DETT.MVCODART = " + pCodAzienda + "SALDIABB.SBCODART ";
                        }
                        // Orders by customer, then category, then newest document first, then row
                        // number.
                        Query += " WHERE(" + pCodAzienda + "DOC_MAST.MVCATDOC = 'AB' OR " + pCodAzienda + "DOC_MAST.MVCATDOC = 'PR') " +
                            "AND (" + pCodAzienda + "DOC_MAST.MVTIPCON = 'C' AND " + pCodAzienda + "DOC_MAST.MVCODCON = '" + pCodCliente + "'  AND " + pCodAzienda + "DOC_DETT.MVTIPRIG <> 'D' ) " + 
                            " ORDER BY " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC DESC, " + pCodAzienda + "DOC_DETT.CPROWNUM "; 
                    }
                    break;

                // Lists one customer's subscriptions and prepaid items that still have value left
                // and have not expired by the date. The date is written month-day-year in both
                // branches.
                case "ABBPRE_ATTIVI":
                    DataValore = pDataSyncro != "" ? Convert.ToDateTime(pDataSyncro).ToString("MM-dd-yyyy") : "";
                    // As in ABB_PREPA, an empty code returns only the prefix, and a null code
                    // throws.
                    if (pCodCliente.Length > 0)
                    {
                        if (mTypeDB == "0")
                        {
                            // First half: 'AB' documents whose SALDIABB balance is not used up
                            // (SBQTAABB > SBQTAUSA) and whose end date is null or on or after the
                            // date. The inner joins drop rows with no balance record.
                            Query += " SELECT " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVNUMDOC, " +
                                pCodAzienda + "DOC_MAST.MVRIFFAD, " + pCodAzienda + "DOC_MAST.MVDATDOC, " + pCodAzienda + "DOC_MAST.MVANNDOC, " + pCodAzienda + "DOC_MAST.MVTOTIMP, " +
                                pCodAzienda + "DOC_MAST.MVTOTIVA, " + pCodAzienda + "DOC_MAST.UTDV, " + pCodAzienda + "DOC_MAST.MVDATABBDAL, " + pCodAzienda + "DOC_MAST.MVDATABB_AL, " +
                                pCodAzienda + "DOC_DETT.MVTIPRIG, " + pCodAzienda + "DOC_DETT.MVCODART, " + pCodAzienda + "DOC_DETT.MVDESART, " +
                                pCodAzienda + "DOC_DETT.MVPREPAG as ValorePrepagato, " + pCodAzienda + "SALDIABB.SBQTAABB AS TotaleValore, " + pCodAzienda + "SALDIABB.SBQTAUSA as TotaleUsato" +
                                " FROM " + pCodAzienda + "SALDIABB INNER JOIN (" + pCodAzienda + "DOC_DETT INNER JOIN " + pCodAzienda + "DOC_MAST ON " + pCodAzienda + "DOC_DETT.MVSERIAL = " + pCodAzienda + "DOC_MAST.MVSERIAL) " +
                                " ON (" + pCodAzienda + "SALDIABB.SBCODART = " + pCodAzienda + "DOC_DETT.MVCODART) AND (" + pCodAzienda + "SALDIABB.SBSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL) " +
                                " WHERE " + pCodAzienda + "DOC_MAST.MVTIPCON = 'C' AND " + pCodAzienda + "DOC_MAST.MVCODCON = '" + pCodCliente + "' AND " + pCodAzienda + "DOC_MAST.MVCATDOC = 'AB' " +
                                " AND (" + pCodAzienda + "DOC_MAST.MVDATABB_AL IS NULL " +
                                " OR " + pCodAzienda + "DOC_MAST.MVDATABB_AL >= #" + DataValore + "#) AND (" + pCodAzienda + "SALDIABB.SBQTAABB > " + pCodAzienda + "SALDIABB.SBQTAUSA) " +
                                " ORDER BY " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC ";

                            // The second half must return the same number and order of columns as
                            // the first.
                            Query += " UNION ";
                            // Second half: 'PR' rows where the prepaid amount exceeds the amount
                            // used. MVPREPAG fills both ValorePrepagato and TotaleValore, and
                            // MVSCAPRE serves as TotaleUsato.
                            Query += " SELECT " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVCATDOC, " 
                                + pCodAzienda + "DOC_MAST.MVNUMDOC, " + pCodAzienda + "DOC_MAST.MVRIFFAD, " + pCodAzienda + "DOC_MAST.MVDATDOC, " 
                                + pCodAzienda + "DOC_MAST.MVANNDOC, " + pCodAzienda + "DOC_MAST.MVTOTIMP, " + pCodAzienda + "DOC_MAST.MVTOTIVA, " 
                                + pCodAzienda + "DOC_MAST.UTDV, " + pCodAzienda + "DOC_MAST.MVDATABBDAL, " + pCodAzienda + "DOC_MAST.MVDATABB_AL, " 
                                + pCodAzienda + "DOC_DETT.MVTIPRIG, " + pCodAzienda + "DOC_DETT.MVCODART, " + pCodAzienda + "DOC_DETT.MVDESART, " 
                                + pCodAzienda + "DOC_DETT.MVPREPAG as ValorePrepagato, " + pCodAzienda + "DOC_DETT.MVPREPAG AS TotaleValore, " + pCodAzienda + "DOC_DETT.MVSCAPRE as TotaleUsato" 
                                +" FROM " + pCodAzienda + "DOC_MAST INNER JOIN "
                                + pCodAzienda + "DOC_DETT ON " + pCodAzienda + "DOC_MAST.MVSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL " +
                                " WHERE (" + pCodAzienda + "DOC_MAST.MVCATDOC = 'PR') AND (" + pCodAzienda + "DOC_DETT.MVPREPAG > " + pCodAzienda + "DOC_DETT.MVSCAPRE) " +
                                " AND (" + pCodAzienda + "DOC_MAST.MVDATABB_AL Is Null OR " + pCodAzienda + "DOC_MAST.MVDATABB_AL >= #" + DataValore + "#) AND (" +
                                pCodAzienda + "DOC_MAST.MVTIPCON = 'C') " +
                                " AND (" + pCodAzienda + "DOC_MAST.MVCODCON = '" + pCodCliente + "') " +
                                " AND (" + pCodAzienda + "DOC_DETT.MVPREPAG > " + pCodAzienda + "DOC_DETT.MVSCAPRE) " +
                                " ORDER BY " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC ";
                        }
                        else
                        {
                            // SQL Server form of the 'AB' half, comparing MVDATABB_AL with a
                            // quoted month-day-year string rather than a #...# literal.
                            Query += " SELECT " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVCATDOC, " 
                                + pCodAzienda + "DOC_MAST.MVNUMDOC, " + pCodAzienda + "DOC_MAST.MVRIFFAD, " + pCodAzienda + "DOC_MAST.MVDATDOC, " 
                                + pCodAzienda + "DOC_MAST.MVANNDOC, " + pCodAzienda + "DOC_MAST.MVTOTIMP, " + pCodAzienda + "DOC_MAST.MVTOTIVA, " 
                                + pCodAzienda + "DOC_MAST.UTDV, " + pCodAzienda + "DOC_MAST.MVDATABBDAL, " + pCodAzienda + "DOC_MAST.MVDATABB_AL, " 
                                + pCodAzienda + "DOC_DETT.MVTIPRIG, " + pCodAzienda + "DOC_DETT.MVCODART, " + pCodAzienda + "DOC_DETT.MVDESART, " 
                                + pCodAzienda + "DOC_DETT.MVPREPAG as ValorePrepagato, " + pCodAzienda + "SALDIABB.SBQTAABB AS TotaleValore, " 
                                + pCodAzienda + "SALDIABB.SBQTAUSA as TotaleUsato" +
                                " FROM " + pCodAzienda + "SALDIABB INNER JOIN (" + pCodAzienda + "DOC_DETT INNER JOIN " + pCodAzienda + "DOC_MAST ON " + pCodAzienda + "DOC_DETT.MVSERIAL = " + pCodAzienda + "DOC_MAST.MVSERIAL) " +
                                " ON (" + pCodAzienda + "SALDIABB.SBCODART = " + pCodAzienda + "DOC_DETT.MVCODART) AND (" + pCodAzienda + "SALDIABB.SBSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL) " +
                                " WHERE " + pCodAzienda + "DOC_MAST.MVTIPCON = 'C' AND " + pCodAzienda + "DOC_MAST.MVCODCON = '" + pCodCliente + "' AND " + pCodAzienda + "DOC_MAST.MVCATDOC = 'AB' " +
                                " AND (" + pCodAzienda + "DOC_MAST.MVDATABB_AL IS NULL " +
                                " OR " + pCodAzienda + "DOC_MAST.MVDATABB_AL >= '" + DataValore + "') AND (" + pCodAzienda + "SALDIABB.SBQTAABB > " + pCodAzienda + "SALDIABB.SBQTAUSA) " +
                                " ";

                            // The ordering is given once, at the end of the second half, and
                            // applies to the whole union.
                            Query += " UNION ";
                            // The MVPREPAG > MVSCAPRE test appears twice in this WHERE clause;
                            // both copies must be kept in step if one is changed.
                            Query += " SELECT " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVSERIAL, " + pCodAzienda + "DOC_MAST.MVCATDOC, " +
                                pCodAzienda + "DOC_MAST.MVNUMDOC, " + pCodAzienda + "DOC_MAST.MVRIFFAD, " + pCodAzienda + "DOC_MAST.MVDATDOC, " + pCodAzienda + "DOC_MAST.MVANNDOC, " +
                                pCodAzienda + "DOC_MAST.MVTOTIMP, " + pCodAzienda + "DOC_MAST.MVTOTIVA, " + pCodAzienda + "DOC_MAST.UTDV, " + pCodAzienda + "DOC_MAST.MVDATABBDAL, " +
                                pCodAzienda + "DOC_MAST.MVDATABB_AL, " + pCodAzienda + "DOC_DETT.MVTIPRIG, " + pCodAzienda + "DOC_DETT.MVCODART, " + pCodAzienda + "DOC_DETT.MVDESART, " +
                                pCodAzienda + "DOC_DETT.MVPREPAG as ValorePrepagato, " + pCodAzienda + "DOC_DETT.MVPREPAG AS TotaleValore, " + pCodAzienda + "DOC_DETT.MVSCAPRE as TotaleUsato" +
                                " FROM " + pCodAzienda + "DOC_MAST INNER JOIN " + pCodAzienda + "DOC_DETT ON " + pCodAzienda + "DOC_MAST.MVSERIAL = " + pCodAzienda + "DOC_DETT.MVSERIAL " +
                                " WHERE (" + pCodAzienda + "DOC_MAST.MVCATDOC = 'PR') AND (" + pCodAzienda + "DOC_DETT.MVPREPAG > " + pCodAzienda + "DOC_DETT.MVSCAPRE) AND " +
                                " (" + pCodAzienda + "DOC_MAST.MVDATABB_AL Is Null OR " + pCodAzienda + "DOC_MAST.MVDATABB_AL >= '" + DataValore + "') " +
                                " AND (" + pCodAzienda + "DOC_MAST.MVTIPCON = 'C') " +
                                " AND (" + pCodAzienda + "DOC_MAST.MVCODCON = '" + pCodCliente + "') " +
                                " AND (" + pCodAzienda + "DOC_DETT.MVPREPAG > " + pCodAzienda + "DOC_DETT.MVSCAPRE) " +
                                " ORDER BY " + pCodAzienda + "DOC_MAST.MVCODCON, " + pCodAzienda + "DOC_MAST.MVCATDOC, " + pCodAzienda + "DOC_MAST.MVDATDOC ";
                        }
                    }
                    break;

                case "SCHEDE_TECNICHE_DETAIL":

                    // Returns the detail lines of one technical sheet. A zero or negative serial
                    // adds nothing, so only the prefix is returned.
                    if (pIDSerial > 0)
                    {
                        // The nested inner joins link each sheet line to its category, to the
                        // category's items, to the chosen option and to the item description. A
                        // line missing any of these lookups is left out. The result is ordered by
                        // category order and then option order.
                        Query = Query + " SELECT " + pCodAzienda + "SCHEDA_TECNICA_MAST.STSERIAL , " + pCodAzienda + "SCHEDA_TECNICA_MAST.ST__DATA , "
                            + pCodAzienda + "SCHEDA_TECNICA_MAST.STTIPCON, " + pCodAzienda + "SCHEDA_TECNICA_MAST.STCODCON, "
                            + pCodAzienda + "SCHEDA_TECNICA_MAST.STCODCAT, " + pCodAzienda + "TAB_CATEG_TECNI1.CTDESCRI, "
                            + pCodAzienda + "SCHEDA_TECNICA_DETT.STCODVOC, " + pCodAzienda + "TAB_VOC_TECNIC.VTDESVOC, " + pCodAzienda + "TAB_CATEG_TECNI2.CTORDINE, "
                            + pCodAzienda + "SCHEDA_TECNICA_DETT.STCODOPZ, " + pCodAzienda + "TAB_OPZ_TECNIC.OTDESOPZ, " + pCodAzienda + "TAB_OPZ_TECNIC.OTORDINE, "
                            + pCodAzienda + "SCHEDA_TECNICA_DETT.ST__NOTE "
                            + " FROM " + pCodAzienda + "TAB_VOC_TECNIC INNER JOIN (" + pCodAzienda + "TAB_OPZ_TECNIC INNER JOIN (" + pCodAzienda + "TAB_CATEG_TECNI2 INNER JOIN  "
                            + "(" + pCodAzienda + "TAB_CATEG_TECNI1 INNER JOIN (" + pCodAzienda + "SCHEDA_TECNICA_DETT INNER JOIN " + pCodAzienda + "SCHEDA_TECNICA_MAST ON "
                            + pCodAzienda + "SCHEDA_TECNICA_DETT.STSERIAL = " + pCodAzienda + "SCHEDA_TECNICA_MAST.STSERIAL)  ON " + pCodAzienda + "TAB_CATEG_TECNI1.CTCODICE = "
                            + pCodAzienda + "SCHEDA_TECNICA_MAST.STCODCAT) ON (" + pCodAzienda + "TAB_CATEG_TECNI2.CTCODCAT = " + pCodAzienda + "TAB_CATEG_TECNI1.CTCODICE) "
                            + " AND (" + pCodAzienda + "TAB_CATEG_TECNI2.CTCODVOC = " + pCodAzienda + "SCHEDA_TECNICA_DETT.STCODVOC)) ON ("
                            + pCodAzienda + "TAB_OPZ_TECNIC.OTCODVOC = " + pCodAzienda + "TAB_CATEG_TECNI2.CTCODCAT) "
                            + " AND (" + pCodAzienda + "TAB_OPZ_TECNIC.OTCODOPZ = " + pCodAzienda + "SCHEDA_TECNICA_DETT.STCODOPZ)) "
                            + " ON " + pCodAzienda + "TAB_VOC_TECNIC.VTCODVOC = " + pCodAzienda + "SCHEDA_TECNICA_DETT.STCODVOC "
                            + " WHERE " + pCodAzienda + "SCHEDA_TECNICA_MAST.STSERIAL=" + pIDSerial + "  "
                            + " ORDER BY " + pCodAzienda + "SCHEDA_TECNICA_MAST.STCODCON, " + pCodAzienda + "SCHEDA_TECNICA_MAST.STSERIAL DESC, " + pCodAzienda + "TAB_CATEG_TECNI2.CTORDINE, "
                            + pCodAzienda + "TAB_OPZ_TECNIC.OTORDINE";
                    }
                    break;

                // Returns up to six sheet serials for a customer, newest first. The table name
                // here is fixed and not built from pCodAzienda.
                case "SCHEDE_TECNICHE":
                    // An empty customer code returns only the prefix; a null code throws.
                    if (pCodCliente.Length > 0)
                    {
                        Query = Query + " SELECT TOP 6 STSERIAL FROM STARTSCHEDA_TECNICA_MAST WHERE STCODCON = '" + pCodCliente + "' " +
                            " ORDER BY ST__DATA DESC ";
                    }
                    break;

                default:
                    // An unknown key returns an empty string, dropping even the SET prefix, so
                    // callers can test for "" to spot a key that is not handled.
                    Query = "";
                    break;
            }
            // The text is returned unexecuted. Values other than the bound ones are concatenated
            // directly into it.
            return Query;
        }

        /// <summary>
        /// Nested helper that gets the current time from a public NTP pool over UDP. VerifyCompany
        /// uses it as the reference clock.
        /// </summary>
        public class WWWClass
        {
            /// <summary>
            /// Returns local time from the server reply, or DateTime.UtcNow if any step throws,
            /// such as DNS lookup, connect, or the receive timeout.
            /// </summary>
            public static DateTime GetNetworkTime()
            {
                try
                {
                    // 48 bytes is the size of the request and of the reply read back into the same
                    // buffer.
                    byte[] ntpData = new byte[48]; // RFC 2030 
                    // Sets the first header byte of the request; the other 47 bytes stay zero.
                    ntpData[0] = 0x1B;
                    // Resolves the pool's host name on every call and uses only the first address
                    // returned.
                    var addresses = System.Net.Dns.GetHostEntry("pool.ntp.org").AddressList;

                    // UDP port 123 is the NTP port.
                    var ipEndPoint = new System.Net.IPEndPoint(addresses[0], 123);
                    // The socket is IPv4-only. If the first resolved address were IPv6, Connect
                    // would throw and the fallback clock would be used.
                    var socket = new System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Dgram, System.Net.Sockets.ProtocolType.Udp);

                    // Connect on a UDP socket only fixes the remote endpoint, so the Send and
                    // Receive below need no address.
                    socket.Connect(ipEndPoint);
                    // The 3000 ms limit applies to the Receive below; if no reply arrives in time,
                    // Receive throws and the catch returns the local UTC clock.
                    socket.ReceiveTimeout = 3000;

                    socket.Send(ntpData);
                    // The reply overwrites the request buffer, so the offsets below refer to the
                    // server's packet.
                    socket.Receive(ntpData);
                    socket.Close();

                    // Bytes 40 to 43 hold whole seconds since 1900 and bytes 44 to 47 hold the
                    // fraction of a second in units of 1/2^32. Both arrive in big-endian order,
                    // while BitConverter reads in the machine's order.
                    ulong intPart = BitConverter.ToUInt32(ntpData, 40);
                    ulong fractPart = BitConverter.ToUInt32(ntpData, 44);

                    // The swap puts the bytes in the right order on a little-endian machine.
                    intPart = SwapEndianness(intPart);
                    fractPart = SwapEndianness(fractPart);

                    // Converts to milliseconds. Example: a fraction of 0x40000000 gives 1000 ×
                    // 2^30 / 2^32 = 250 ms. Both parts fit in 32 bits, so the multiplications
                    // cannot overflow a ulong.
                    var milliseconds = (intPart * 1000) + ((fractPart * 1000) / 0x100000000L);

                    // The count is measured from midnight UTC on 1 January 1900.
                    var networkDateTime = (new DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)).AddMilliseconds((long)milliseconds);

                    // The success path returns local time while the catch returns UTC, so the two
                    // results differ by the machine's UTC offset.
                    return networkDateTime.ToLocalTime();
                }
                catch (Exception ex)
                {
                    // The error text is built but not returned or logged.
                    string resultMessageError = ex.InnerException + " - " + ex.Message;

                    // Falls back to the machine clock in UTC when the network time cannot be read.
                    return DateTime.UtcNow; //UTC 
                }
            }
            /// <summary>
            /// Reverses the four bytes in the low 32 bits of x; for example, 0x11223344 becomes
            /// 0x44332211. Any bits above 32 are ignored.
            /// </summary>
            static uint SwapEndianness(ulong x)
            {
                // Each masked byte is shifted to its mirrored position, and the four parts are
                // added; since they do not overlap, adding gives the same result as OR.
                return (uint)(((x & 0x000000ff) << 24) + ((x & 0x0000ff00) << 8) + ((x & 0x00ff0000) >> 8) + ((x & 0xff000000) >> 24));
            }
        }
    }
}
