/*
 * Reads calendar events from a company database for sync to Google Calendar, stamps events with a
 * sync ID, and sets up a local SQLite store of synced and conflicting events. Most queries exist
 * twice, once in Access SQL over OleDb and once in T-SQL over SqlClient, and the caller chooses
 * one by the connection it passes in. Event table names are the company code plus a fixed suffix,
 * so "A01" targets A01CAL_EVENTI, A01OPERATORI and A01TAB_RISOR_SE. The Connect methods only build
 * connection objects; each query method opens its connection if it is closed. The SQLite setup
 * needs BuildConnectString, then SetSqliteConnection, then ConnectLiteDB.
 */
using ExportGoogleCalendar.SettingsIni;
using System;
using System.Linq;
using System.IO;

using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Net.WebSockets;
using System.Data.SQLite;

namespace ExportGoogleEventClass.ExportGCalendar
{
    public class ExpDataManager
    {

        /// <summary>
        /// The query methods take their connection as a parameter instead of reading these fields,
        /// so a caller passes one of them back in.
        /// </summary>
        public OleDbConnection  m_ConnectionLocal = null;
        public SQLiteConnection m_LiteConnection  = null;
        string m_nomeFileDbLocal = null;
        public string m_SqliteConnectString = null;

        public SqlConnection m_ConnectionSQL = null;
        public string SQLServerName = null;
        public string SQLDbName = null;
        public string SQLPsw = null;

        public SqlConnection m_ConnectionNS = null;

        /// <summary>
        /// Only builds the Jet 4.0 OleDb connection for the given Access file; nothing is opened
        /// until a query method runs.
        /// </summary>
        public void ConnectData(string nomeFileDb)
        {
            m_nomeFileDbLocal = nomeFileDb;

            m_ConnectionLocal = new OleDbConnection(@"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + m_nomeFileDbLocal + ";Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;");
        }

        /// <summary>
        /// Stores the server, database and password and builds a SqlConnection that logs in as the
        /// fixed user sa; it is not opened here.
        /// </summary>
        public void ConnectDataSQL(string pServerName, string pDBName, string pSaPsw)
        {
            SQLServerName = pServerName;   
            SQLDbName = pDBName;    
            SQLPsw = pSaPsw;


            m_ConnectionSQL = new SqlConnection(@"Data Source=" + pServerName + "; Initial Catalog=" + pDBName + "; User id=sa;Password=" + pSaPsw  +"; ");
        }

        /// <summary>
        /// Builds a second SqlConnection, separate from m_ConnectionSQL, with a user and password
        /// supplied by the caller; it is not opened here.
        /// </summary>
        public void ConnectRemoteNSServer(string pRemoteServer, string pRemoteDb, string pRemoteUid , string pRemotePsw)
        {
            m_ConnectionNS = new SqlConnection(@"Data Source=" + pRemoteServer + "; Initial Catalog=" + pRemoteDb + "; User id=" + pRemoteUid +";Password=" + pRemotePsw  +"; ");
        }

        /// <summary>
        /// Returns a status byte for the company code. It is 0 when no block applies, 1 when the
        /// block date has passed, 2 when a block is set but its date is still ahead, and 99 when
        /// SQL Server raises an error. The block date is ANDTSCFC plus 40 days, compared with the
        /// time from WWWClass.GetNetworkTime. Exceptions other than SqlException, such as a date
        /// that cannot be converted, propagate to the caller.
        /// </summary>
        public byte VerifyCompany(SqlConnection pConnNS, string pCodAzienda)
        {
            // restituisce un byte cosi vedo se è scaduto
            byte ResultObject = 0;

            DateTime? pAnDtSc_A = null;
            DateTime? pAnDtSc_B = null;
            DateTime? pAnDtSc_C = null;
            DateTime? pAnDTSico = null;    // data di blocco
            string CheBlocco = null;

            try
            {
                string sql_verify = @"Select ANDTSCFC, ANDTSC_A, ANDTSC_B, ANDTSC_C, ANOPZ_01, ANOPZ_02  from [STARTCONTI] where [ANCODICE]=@ancodice";
                SqlCommand command = new SqlCommand(sql_verify, pConnNS);
                // A null company code is bound as an empty string rather than as DBNull.
                command.Parameters.AddWithValue("@ancodice", (object)pCodAzienda ?? string.Empty);

                if (pConnNS.State == ConnectionState.Closed) pConnNS.Open();
                using (SqlDataReader dr = command.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        // If several rows match, each read overwrites the variables, so the last
                        // row decides.
                        while (dr.Read())
                        {
                            pAnDtSc_A = (DBNull.Value.Equals(dr["ANDTSC_A"]) ? (DateTime?)null : Convert.ToDateTime(dr["ANDTSC_A"]));
                            pAnDtSc_B = (DBNull.Value.Equals(dr["ANDTSC_B"]) ? (DateTime?)null : Convert.ToDateTime(dr["ANDTSC_B"]));
                            pAnDtSc_C = (DBNull.Value.Equals(dr["ANDTSC_C"]) ? (DateTime?)null : Convert.ToDateTime(dr["ANDTSC_C"]));
                            // Example: if ANDTSCFC is ten days in the past, pAnDTSico is thirty
                            // days ahead, so the SI branch finds it not yet reached and the result
                            // is 2.
                            pAnDTSico = (DBNull.Value.Equals(dr["ANDTSCFC"]) ? (DateTime?)null : (Convert.ToDateTime(dr["ANDTSCFC"]).AddDays(40)));
                            // Convert.ToString turns DBNull into empty text, so a null option
                            // falls into the no-block branch.
                            CheBlocco = Convert.ToString(dr["ANOPZ_02"]);
                        }
                    }
                    dr.Close();
                }
                command.Dispose();
                pConnNS.Close();



                // On any failure GetNetworkTime returns DateTime.Now, and the check then relies on
                // the local clock.
                DateTime? DataSys = WWWClass.GetNetworkTime();


                // Only the exact text "SI" enables the block; "si" or no matching row both give 0.
                if (CheBlocco == "SI")
                {
                    // A comparison between DateTime? values is false when either side is null, so
                    // a missing ANDTSCFC fails both this test and the next one.
                    if (pAnDTSico >= DataSys)
                    {
                        // non blocca
                        ResultObject = 2;
                    }
                    else
                    {
                        if (pAnDTSico < DataSys)
                        {
                            // licenza scaduta
                            ResultObject = 1;
                            return ResultObject;
                        }
                        else
                        {
                            // Reached only when pAnDTSico is null, because the two comparisons
                            // above cover every non-null value; ResultObject stays 0.
                            if (pAnDTSico == null)
                            {
                                //  dice si ma non ho nessuna data compilata quindi è come se dicesse no
                                ResultObject = 0;
                            }
                        }
                    }
                }
                else
                {
                    //  nicente blocco su questa azienda
                    ResultObject = 0;
                    return ResultObject;
                }
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                string msg = "Errore: " + Convert.ToString(ex.Number) + "- mess:" + ex.Message;
                // The message is built, but only the code 99 reaches the caller.
                return 99;
            }



            return ResultObject;
        }

        /// <summary>
        /// Only stores the string. SetSqliteConnection and the existing-file branch of
        /// ConnectLiteDB read it later, so this must be called first.
        /// </summary>
        public string BuildConnectString( string connection)
        {
            m_SqliteConnectString = connection;
            return m_SqliteConnectString;
        }

        /// <summary>
        /// Replaces m_LiteConnection with a new, unopened connection. ConnectLiteDB uses this field
        /// without creating it, so this must run before it.
        /// </summary>
        public SQLiteConnection SetSqliteConnection()
        {
            m_LiteConnection = new SQLiteConnection(m_SqliteConnectString);
            return m_LiteConnection;
        }

        /// <summary>
        /// Opens the SQLite store at p_Pathsyncro combined with p_nomeFileLiteDB, creating the file
        /// and its two tables when the file does not exist. Either branch leaves m_LiteConnection
        /// open, and the caller owns closing it.
        /// </summary>
        public void ConnectLiteDB(string  p_nomeFileLiteDB, string p_Pathsyncro)
        {
            String db_path = Path.Combine(p_Pathsyncro, p_nomeFileLiteDB);

            if (!File.Exists(db_path))
            {
                // The file is created at db_path, but the tables are created through
                // m_LiteConnection, so that connection's string must name the same file.
                SQLiteConnection.CreateFile(db_path);

                m_LiteConnection.Open();

                // tabella principale del DB
                string sql = "create table SyncroEvents (SyncroGoogleID varchar(30) primary key, EventId int, StartDate DateTime, StartTime DateTime, EndDate DateTime, EndTime DateTime, Subject varchar(255), Location varchar(255), Operatore varchar(30), Risorse varchar(40), SyncroDatetime DateTime, SyncroOperation varchar(1) )";
                // SyncroGoogleID is the primary key, so inserting the same sync ID twice fails.
                SQLiteCommand command = new SQLiteCommand(sql, m_LiteConnection);
                command.ExecuteNonQuery();

                // tabella per le operazoni in conflitto
                string sql3 = "create table ConflictEvents (SyncroGoogleID varchar(30) primary key, EventId int, StartDate DateTime, StartTime DateTime, EndDate DateTime, EndTime DateTime, Subject varchar(255), Location varchar(255), Description varchar(255), LastUpdated DateTime, Deleted boolean)";
                SQLiteCommand command3 = new SQLiteCommand(sql3, m_LiteConnection);
                command3.ExecuteNonQuery();

            }
            else
            {
                // For an existing file the connection string is reapplied before opening, so a
                // BuildConnectString call made after SetSqliteConnection still takes effect.
                m_LiteConnection.ConnectionString = m_SqliteConnectString;

                m_LiteConnection.Open();
            }
        }

        /// <summary>
        /// Returns one table of events to sync from the Access database, built from up to three
        /// SELECTs joined by UNION. DeleteDateTime tells the row kinds apart: empty text for new or
        /// changed live events, the deletion time for deleted events, and '0' for the third part,
        /// which is added only when pDeleteCloseEvent is true. pDataSyncro is parsed by
        /// Convert.ToDateTime under the current culture, so unparseable text throws; every
        /// exception is rethrown unchanged.
        /// </summary>
        public DataTable ReadAllEvents(OleDbConnection mConnLocal, string mCodAzienda, string pDataSyncro, bool pDeleteCloseEvent)
        {
            try
            {
                DataTable mTable = new DataTable("AllEventi");

                string pDataSyncroCast = Convert.ToDateTime(pDataSyncro).ToString("yyyy-MM-dd");

                // Every SELECT in the union must list the same 16 columns in the same order,
                // because UNION matches columns by position.
                string mSelectSQL = "SELECT " + mCodAzienda + "CAL_EVENTI.EventID, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.StartDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EndDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Subject, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Location, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IsPrivate, ";

                mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI.COD_OPERATORE, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.VAL_RISORSA, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EVSERDOC, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Modified, ";

                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPDESCRI, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSDESCRI, ";

                mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI.Created, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime, '' AS DeleteDateTime ";
                // The right joins keep every event even when no operator or resource matches,
                // leaving OPDESCRI or RSDESCRI null. Access SQL needs the inner join in
                // parentheses when two joins are chained.
                mSelectSQL = mSelectSQL + " FROM " + mCodAzienda + "TAB_RISOR_SE RIGHT JOIN (" + mCodAzienda + "OPERATORI RIGHT JOIN " + mCodAzienda + "CAL_EVENTI ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPCODICE = " + mCodAzienda + "CAL_EVENTI.COD_OPERATORE) ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSCODICE = " + mCodAzienda + "CAL_EVENTI.VAL_RISORSA ";
                // The first ? receives the full sync time and applies to events never synced.
                // Example: with a sync time of 10:00, a new event starting at 08:00 the same day
                // is left out.
                mSelectSQL = mSelectSQL + " WHERE (("+ mCodAzienda + "CAL_EVENTI.StartDateTime >= ?";
                mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime IS NULL)  ";
                // The second ? receives the date alone and is compared with DateValue of the
                // start. So a changed event from earlier that day, such as the 08:00 one, is still
                // picked up once Modified is later than LastSyncroDateTime.
                mSelectSQL = mSelectSQL + " OR (DateValue(" + mCodAzienda + "CAL_EVENTI.StartDateTime) >= ?";
                mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.Modified > " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime))";
                // The outer parentheses make the IsPrivate and EVSERDOC conditions apply to both
                // date branches.
                mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.IsPrivate = 0";
                mSelectSQL = mSelectSQL + " AND (" + mCodAzienda + "CAL_EVENTI.EVSERDOC = 0 OR";
                mSelectSQL = mSelectSQL + "					" + mCodAzienda + "CAL_EVENTI.EVSERDOC IS NULL) ";

                // UNION rather than UNION ALL drops rows that are identical in every column.
                mSelectSQL = mSelectSQL + " UNION ";

                mSelectSQL = mSelectSQL + " (SELECT " + mCodAzienda + "CAL_EVENTI_DEL.EventID, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.StartDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.EndDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.Subject, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.Location, ";
                mSelectSQL = mSelectSQL + "'' AS IsPrivate, ";

                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.COD_OPERATORE, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.VAL_RISORSA, ";
                mSelectSQL = mSelectSQL + "'' AS EVSERDOC, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.IDSYNCROCALEND, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.Modified, ";

                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPDESCRI, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSDESCRI, ";

                mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI_DEL.Created, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.LastSyncroDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime ";
                mSelectSQL = mSelectSQL + " FROM " + mCodAzienda + "TAB_RISOR_SE RIGHT JOIN (" + mCodAzienda + "OPERATORI RIGHT JOIN " + mCodAzienda + "CAL_EVENTI_DEL ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPCODICE = " + mCodAzienda + "CAL_EVENTI_DEL.COD_OPERATORE) ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSCODICE = " + mCodAzienda + "CAL_EVENTI_DEL.VAL_RISORSA ";

                // Deleted events appear only if they were synced before and deleted after that
                // sync. An event deleted before its first sync has a null LastSyncroDateTime and
                // is skipped.
                mSelectSQL = mSelectSQL + " WHERE (" + mCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime > ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.LastSyncroDateTime  AND ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.LastSyncroDateTime IS NOT NULL))";

                if (pDeleteCloseEvent)
                {
                        mSelectSQL = mSelectSQL + " UNION ";
                        mSelectSQL = mSelectSQL + " (SELECT " + mCodAzienda + "CAL_EVENTI.EventID, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.StartDateTime, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EndDateTime, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Subject, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Location, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IsPrivate, ";

                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.COD_OPERATORE, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.VAL_RISORSA, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EVSERDOC, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Modified,";

                        mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPDESCRI, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSDESCRI, ";

                        mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI.Created, ";
                        // The literal '0' in DeleteDateTime marks rows that come from this third
                        // part.
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime, '0' AS DeleteDateTime ";
                        mSelectSQL = mSelectSQL + " FROM " + mCodAzienda + "TAB_RISOR_SE RIGHT JOIN (" + mCodAzienda + "OPERATORI RIGHT JOIN " + mCodAzienda + "CAL_EVENTI ON ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPCODICE = " + mCodAzienda + "CAL_EVENTI.COD_OPERATORE) ON ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSCODICE = " + mCodAzienda + "CAL_EVENTI.VAL_RISORSA ";
                        // Picks private events with EVSERDOC above 0 that were already synced and
                        // were either modified since then or have a null Modified.
                        mSelectSQL = mSelectSQL + " WHERE " + mCodAzienda + "CAL_EVENTI.IsPrivate = 1";
                        mSelectSQL = mSelectSQL + " AND (" + mCodAzienda + "CAL_EVENTI.EVSERDOC > 0";
                        mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime IS NOT NULL";
                        mSelectSQL = mSelectSQL + " AND ((" + mCodAzienda + "CAL_EVENTI.Modified >= " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime)";
                        mSelectSQL = mSelectSQL + " OR ("     + mCodAzienda + "CAL_EVENTI.Modified IS NULL))))";
                }


                // The connection is opened only if it is closed, and it is closed after the fill,
                // so a connection the caller had opened ends up closed.
                if (mConnLocal.State == ConnectionState.Closed) mConnLocal.Open();

                OleDbDataAdapter mDataAdapter = new OleDbDataAdapter(mSelectSQL, mConnLocal);
                // OleDb binds ? placeholders by position, not by name, so these two Add calls must
                // stay in the same order as the ? marks.
                mDataAdapter.SelectCommand.Parameters.Add("@dataSyncro", OleDbType.Date).Value = Convert.ToDateTime(pDataSyncro);
                mDataAdapter.SelectCommand.Parameters.Add("@dataSyncroCast", OleDbType.Date).Value = Convert.ToDateTime(pDataSyncro).Date;
                mDataAdapter.Fill(mTable);
                mDataAdapter.Dispose();

                mConnLocal.Close();

                return mTable;
            }
            catch (Exception e)
            {
                string pEx = e.Message;
                throw;
            }
        } // read all events



        /// <summary>
        /// T-SQL counterpart of ReadAllEvents, with the same three parts and the same
        /// DeleteDateTime convention, except that live events carry null instead of empty text.
        /// Parameters are bound by name here, so the order of the Add calls does not matter.
        /// </summary>
        public DataTable ReadAllEvents_SQL(SqlConnection mConnSql, string mCodAzienda, string pDataSyncro, bool pDeleteCloseEvent)
        {
            try
            {
                DataTable mTable = new DataTable("AllEventi");

                string pDataSyncroCast = Convert.ToDateTime(pDataSyncro).ToString("yyyy-MM-dd");


                // SET dateformat YMD makes the server read date strings in this batch as
                // year-month-day, whatever the login language.
                string mSelectSQL = "SET dateformat YMD ";
                mSelectSQL = mSelectSQL + "SELECT " + mCodAzienda + "CAL_EVENTI.EventID, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.StartDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EndDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Subject, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Location, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IsPrivate, ";

                mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI.COD_OPERATORE, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.VAL_RISORSA, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EVSERDOC, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Modified, ";

                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPDESCRI, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSDESCRI, ";

                mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI.Created, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime, null AS DeleteDateTime ";
                mSelectSQL = mSelectSQL + " FROM " + mCodAzienda + "TAB_RISOR_SE RIGHT JOIN (" + mCodAzienda + "OPERATORI RIGHT JOIN " + mCodAzienda + "CAL_EVENTI ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPCODICE = " + mCodAzienda + "CAL_EVENTI.COD_OPERATORE) ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSCODICE = " + mCodAzienda + "CAL_EVENTI.VAL_RISORSA ";
                mSelectSQL = mSelectSQL + " WHERE ((convert(datetime, " + mCodAzienda + "CAL_EVENTI.StartDateTime) >= @dataSyncro";
                mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime IS NULL)  ";
                // @dataSyncroCast is midnight of the sync day, so, as in the Access query, a
                // changed event starting earlier that day still qualifies.
                mSelectSQL = mSelectSQL + " OR (convert(datetime, " + mCodAzienda + "CAL_EVENTI.StartDateTime) >= @dataSyncroCast";
                mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.Modified > " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime))";
                mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.IsPrivate = 0";
                mSelectSQL = mSelectSQL + " AND (" + mCodAzienda + "CAL_EVENTI.EVSERDOC = 0 OR";
                mSelectSQL = mSelectSQL + "					" + mCodAzienda + "CAL_EVENTI.EVSERDOC IS NULL) ";

                mSelectSQL = mSelectSQL + " UNION ";

                mSelectSQL = mSelectSQL + " (SELECT " + mCodAzienda + "CAL_EVENTI_DEL.EventID, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.StartDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.EndDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.Subject, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.Location, ";
                mSelectSQL = mSelectSQL + "'' AS IsPrivate, ";

                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.COD_OPERATORE, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.VAL_RISORSA, ";
                mSelectSQL = mSelectSQL + "'' AS EVSERDOC, ";                   
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.IDSYNCROCALEND, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.Modified, ";

                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPDESCRI, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSDESCRI, ";

                mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI_DEL.Created, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.LastSyncroDateTime, ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime ";
                mSelectSQL = mSelectSQL + " FROM " + mCodAzienda + "TAB_RISOR_SE RIGHT JOIN (" + mCodAzienda + "OPERATORI RIGHT JOIN " + mCodAzienda + "CAL_EVENTI_DEL ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPCODICE = " + mCodAzienda + "CAL_EVENTI_DEL.COD_OPERATORE) ON ";
                mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSCODICE = " + mCodAzienda + "CAL_EVENTI_DEL.VAL_RISORSA ";

                mSelectSQL = mSelectSQL + " WHERE (" + mCodAzienda + "CAL_EVENTI_DEL.DeleteDateTime > ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.LastSyncroDateTime  AND ";
                mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI_DEL.LastSyncroDateTime IS NOT NULL))";

                if (pDeleteCloseEvent)
                {
                        mSelectSQL = mSelectSQL + " UNION ";
                        mSelectSQL = mSelectSQL + " (SELECT " + mCodAzienda + "CAL_EVENTI.EventID, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.StartDateTime, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EndDateTime, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Subject, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Location, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IsPrivate, ";

                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.COD_OPERATORE, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.VAL_RISORSA, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.EVSERDOC, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.Modified,";

                        mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPDESCRI, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSDESCRI, ";

                        mSelectSQL = mSelectSQL + " " + mCodAzienda + "CAL_EVENTI.Created, ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime, '0' AS DeleteDateTime ";
                        mSelectSQL = mSelectSQL + " FROM " + mCodAzienda + "TAB_RISOR_SE RIGHT JOIN (" + mCodAzienda + "OPERATORI RIGHT JOIN " + mCodAzienda + "CAL_EVENTI ON ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "OPERATORI.OPCODICE = " + mCodAzienda + "CAL_EVENTI.COD_OPERATORE) ON ";
                        mSelectSQL = mSelectSQL + mCodAzienda + "TAB_RISOR_SE.RSCODICE = " + mCodAzienda + "CAL_EVENTI.VAL_RISORSA ";
                        mSelectSQL = mSelectSQL + " WHERE " + mCodAzienda + "CAL_EVENTI.IsPrivate = 1";
                        mSelectSQL = mSelectSQL + " AND (" + mCodAzienda + "CAL_EVENTI.EVSERDOC > 0";
                        mSelectSQL = mSelectSQL + " AND " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime IS NOT NULL";
                        mSelectSQL = mSelectSQL + " AND ((" + mCodAzienda + "CAL_EVENTI.Modified >= " + mCodAzienda + "CAL_EVENTI.LastSyncroDateTime)";
                        mSelectSQL = mSelectSQL + " OR ("   + mCodAzienda + "CAL_EVENTI.Modified IS NULL))))";
                }

                if (mConnSql.State == ConnectionState.Closed) mConnSql.Open();

                SqlDataAdapter mDataAdapter = new SqlDataAdapter(mSelectSQL, mConnSql);
                mDataAdapter.SelectCommand.Parameters.Add("@dataSyncro", SqlDbType.DateTime).Value = Convert.ToDateTime(pDataSyncro);
                mDataAdapter.SelectCommand.Parameters.Add("@dataSyncroCast", SqlDbType.DateTime).Value = Convert.ToDateTime(pDataSyncro).Date;
                mDataAdapter.Fill(mTable);
                mDataAdapter.Dispose();

                mConnSql.Close();

                return mTable;
            }
            catch (Exception e)
            {
                string pEx = e.Message;
                throw;
            }
        } // read all events



        /// <summary>
        /// Gives each event whose IDSYNCROCALEND is empty or null an ID built from its Created
        /// date, the current time and its EventID, using one UPDATE over the whole table. It
        /// returns true even when no row changes and false on any exception. The connection is not
        /// closed here, so the caller closes it.
        /// </summary>
        public bool WriteIDGoogleEvent(OleDbConnection mConnLocal, string mCodAzienda)
        {
            int mRecordsAffected = 0;

            try
            {
                if (mConnLocal.State == ConnectionState.Closed) mConnLocal.Open();

                // Hour, minute and second are joined without padding, so 9:05:07 contributes
                // "957". With Created formatted as eight digits and EventID 42, the ID is "d",
                // those eight digits, then "t957fd42". Every row updated by one call gets the same
                // time text.
                string mUpdateString = "UPDATE " + mCodAzienda + "CAL_EVENTI SET IDSYNCROCALEND = 'd' & Format([" + mCodAzienda + "CAL_EVENTI.Created], 'yyyymmdd') & 't' & '" + DateTime.Now.Hour + DateTime.Now.Minute + DateTime.Now.Second + "' & 'fd' & [" + mCodAzienda + "CAL_EVENTI.EventID] WHERE (" + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND='' OR " + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND Is Null) ";
                OleDbCommand mOleCommand = new OleDbCommand();
                mOleCommand.Connection = mConnLocal;
                mOleCommand.CommandType = CommandType.Text;
                mOleCommand.CommandText = mUpdateString;
                mRecordsAffected = mOleCommand.ExecuteNonQuery();

                return true;
            }
            catch (Exception e)
            {
                string pEx = e.Message;
                return false;
            }
        } // write



        public bool WriteIDGoogleEvent_SQL(SqlConnection mConnSql, string mCodAzienda)
        {
            int mRecordsAffected = 0;

            try
            {
                if (mConnSql.State == ConnectionState.Closed) mConnSql.Open();

                // Uses the same ID format as the Access version, with convert style 112 giving
                // yyyymmdd. The longest result is 1 + 8 + 1 + 6 + 2 + 12 = 30 characters, which
                // fits the varchar(30) cast.
                string mUpdateString = "UPDATE " + mCodAzienda + "CAL_EVENTI SET IDSYNCROCALEND = cast('d' + convert(varchar(8), [Created], 112) + 't' + '" + DateTime.Now.Hour + DateTime.Now.Minute + DateTime.Now.Second + "' + 'fd' + convert(varchar(12), [EventID]) as varchar(30)) WHERE (" + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND='' OR " + mCodAzienda + "CAL_EVENTI.IDSYNCROCALEND Is Null) ";
                SqlCommand mOleCommand = new SqlCommand();
                mOleCommand.Connection = mConnSql;
                mOleCommand.CommandType = CommandType.Text;
                mOleCommand.CommandText = mUpdateString;
                mRecordsAffected = mOleCommand.ExecuteNonQuery();

                return true;
            }
            catch (Exception )
            {
                return false;
            }
        } // write


        /// <summary>
        /// Looks up the AZCODWEB code for a company in ANA_AZIENDE. It returns empty text both when
        /// no row matches and on any error, so callers cannot tell the two cases apart.
        /// </summary>
        public String ReturnIDAZIENDA(OleDbConnection pConnDb, string pCodAzienda)
        {
            string sIdAzi = "";

            try
            {
                string QS = "Select AZCODWEB from ANA_AZIENDE where [AZCODAZI]=?";
                OleDbCommand commandLoadSql = new OleDbCommand(QS, pConnDb);
                commandLoadSql.Parameters.AddWithValue("@codazi", (object)pCodAzienda ?? string.Empty);

                if (pConnDb.State == ConnectionState.Closed) pConnDb.Open();
                using (OleDbDataReader dr = commandLoadSql.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        // If several rows match, the last one read wins.
                        while (dr.Read())
                        {
                            sIdAzi = dr["AZCODWEB"].ToString();
                        }
                    }
                    dr.Close();
                }
                commandLoadSql.Dispose();
                pConnDb.Close();
            }
            catch (Exception ex)
            {
                string Er = "errore: " + ex.Message;
                return "";
            }


            return sIdAzi;
        }

        public String ReturnIDAZIENDA_SQL(SqlConnection pConnDb, string pCodAzienda)
        {
            string sIdAzi = "";

            try
            {
                if (pConnDb.State == ConnectionState.Closed) pConnDb.Open();

                string QS = "Select AZCODWEB from ANA_AZIENDE where [AZCODAZI]=@codazi";
                SqlCommand commandLoadSql = new SqlCommand(QS, pConnDb);
                commandLoadSql.Parameters.AddWithValue("@codazi", (object)pCodAzienda ?? string.Empty);
                using (SqlDataReader dr = commandLoadSql.ExecuteReader())
                {
                    if (dr.HasRows)
                    {
                        while (dr.Read())
                        {
                            sIdAzi = dr["AZCODWEB"].ToString();
                        }
                    }
                    dr.Close();
                }
                commandLoadSql.Dispose();
                pConnDb.Close();
            }
            catch (Exception ex)
            {
                string Er = "errore: " + ex.Message;
                return "";
            }


            return sIdAzi;
        }

    } // class
} // namespace
