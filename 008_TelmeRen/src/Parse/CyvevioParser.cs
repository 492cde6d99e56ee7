/*
 * Copies calendar events from the source database into a local SQLite table and stamps the source
 * rows with the sync time. ParseDB reads connection settings from an INI file and connects either
 * to SQL Server or to a file database. It resolves the Azienda id and checks its licence on a
 * remote server; only status 2 lets it go on to prepare SQLite, read the events and hand them to
 * WriteDB. WriteDB empties SyncroEvents, inserts each event that has a sync id, then writes
 * LastSyncroDateTime back to the source tables. Both share static state, so WriteDB relies on
 * ParseDB having set accessoDatabase and lastAzienda.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using IniParser.Model;
using TelmeRen.Utils.Lib;
using System.IO;
using TelmeRen.Settings;
using TelmeRen.Resources.UI.Controls.Models;
using System.Data.SQLite;
using Log = TelmeRen.Utils.Lib.Log;


namespace TelmeRen.Parse
{
    /// <summary>
    /// Static only: all state lives in the fields below and persists between calls, so each ParseDB
    /// run overwrites what the previous one set.
    /// </summary>
    public class CyvevioParser
    {
        #region Global Declaration
        /// <summary>
        /// Set by ParseDB from PATH_DB, and filled even when TYPE selects SQL Server.
        /// </summary>
        static string nomeFileDatabaseLocale = "";
        /// <summary>
        /// Last-used Azienda code from the INI; WriteDB prepends it to table names, so a code of
        /// 001 targets 001CAL_EVENTI and 001CAL_EVENTI_DEL.
        /// </summary>
        static string lastAzienda = "";
        /// <summary>
        /// Lower time bound handed to the event readers: today's date at 00:00:01 in yyyy-MM-dd
        /// HH:mm:ss form.
        /// </summary>
        static string LastCalendarSyncro = "";
        /// <summary>
        /// Folder that holds the SQLite file; ParseDB sets it to the DB folder beside the
        /// executable.
        /// </summary>
        static string SyncroPath = "";
        /// <summary>
        /// Replaced in ParseDB by the connection from SetSqliteConnection; WriteDB works through
        /// accessoDatabase.m_LiteConnection instead.
        /// </summary>
        static SQLiteConnection connSqlite = new SQLiteConnection();
        /// <summary>
        /// The one data-access object holding the local, SQL, remote and SQLite connections; both
        /// methods open and close its connections, so the order of calls between them matters.
        /// </summary>
        static ExportGoogleEventClass.ExportGCalendar.ExpDataManager accessoDatabase = new ExportGoogleEventClass.ExportGCalendar.ExpDataManager();

        /// <summary>
        /// Id looked up for lastAzienda; a value containing "errore" marks a failed lookup.
        /// </summary>
        static string IDAzienda = "";
        #endregion

        /// <summary>
        /// Runs one sync pass and returns WriteDB's result, or false when the Azienda lookup fails,
        /// the licence status is not 2, or anything throws. The steps keep a fixed order: connect,
        /// resolve the Azienda, check the licence, prepare SQLite, read events, write them.
        /// </summary>
        public static bool ParseDB()
        {
            try
            {
                IniParser.FileIniDataParser factory = new IniParser.FileIniDataParser();
                // The CONN_SQL section supplies the connection settings and the AZIENDA section
                // the Azienda code.
                IniData data = factory.ReadFile(TelmeRen.Parser.CyvevioDB.myParGenConfig);

                //Recupero nome DB
                KeyDataCollection collection = data["CONN_SQL"];
                string _PathDB = collection["PATH_DB"];
                string _tipo = collection["TYPE"];
                string _nameServerSql = "";
                string _nameDatabaseGen = "";
                string _passDatabaseGen = "";
                // Starts at 111, the same value the default case sets; only 2 lets the sync
                // continue, so any other outcome ends at return false.
                byte _statoLicenza = 111;

                #region  Connessione DB
                // TYPE "1" connects to SQL Server with server, database and password from the INI;
                // any other value opens the file database at PATH_DB.
                if (_tipo == "1")
                {
                    _nameServerSql = collection["NAME_SERVER"];
                    _nameDatabaseGen = collection["NAME_DB_GEN"];
                    _passDatabaseGen = collection["PASSWORD_SA"];

                    accessoDatabase.ConnectDataSQL(_nameServerSql, _nameDatabaseGen, _passDatabaseGen);
                }
                else
                {
                    //Connette database azienda   
                    accessoDatabase.ConnectData(_PathDB);
                }
                #endregion
                
                // Example: a PATH_DB of dati\az.mdb gives az.
                nomeFileDatabaseLocale = Path.GetFileNameWithoutExtension(_PathDB);

                // Empties the CONN_SQL section only in the in-memory IniData before moving to
                // AZIENDA; the file itself is not rewritten here.
                collection.RemoveAllKeys();
                collection = data["AZIENDA"];

                lastAzienda = collection["CODICE_ULTIMA_USATA"];
                // Here TYPE "0" picks the local connection and any other value the SQL one.
                IDAzienda = _tipo == "0" ? accessoDatabase.ReturnIDAZIENDA(accessoDatabase.m_ConnectionLocal, lastAzienda) : accessoDatabase.ReturnIDAZIENDA_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda);


                // The lookup signals failure by returning text that contains "errore" instead of
                // throwing; that text is logged and the pass stops before any licence check.
                if (IDAzienda.Contains("errore"))
                {
                    Log.Write("Verifica attivazione <Azienda>: " + IDAzienda, false);
                    return false;
                }
                else
                {
                    // Opens the licence connection to the server named by the NSServer app
                    // setting; VerifyCompany below uses it.
                    accessoDatabase.ConnectRemoteNSServer(System.Configuration.ConfigurationManager.AppSettings["NSServer"], "000000SystemNS", "saNS", "<NS_PASSWORD>");

                    // Result codes: 0 inactive, 1 expired, 2 active, 99 check error, anything else
                    // invalid.
                    switch (accessoDatabase.VerifyCompany(accessoDatabase.m_ConnectionNS, IDAzienda))
                    {
                        case 0:
                            Log.Write("Verifica attivazione <Azienda>: Licenza NON ATTIVA ", false);
                            _statoLicenza = 0;
                            // Application.Exit only asks the message loops to close and returns,
                            // so this method still runs on to return false.
                            System.Windows.Forms.Application.Exit();
                            break;
                        case 1:
                            System.Windows.Forms.MessageBox.Show("Licenza <Scaduta>" + Environment.NewLine + "Contattare supporto tecnico.", "TelmeRen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                            Log.Write("Verifica attivazione <Azienda>: Licenza SCADUTA ", false);
                            _statoLicenza = 1;
                            // Environment.Exit ends the process at once with code 0, so neither
                            // the break nor any return after it is reached.
                            Environment.Exit(0);
                            break;
                        case 2:
                            Log.Write("Verifica attivazione <Azienda>" + Environment.NewLine + "Licenza ATTIVA.", false);
                            _statoLicenza = 2;
                            break;
                        case 99:
                            Log.Write("Errore su verifica licenza: contattare supporto tecnico <CYVEVIO Software>.", false);
                            _statoLicenza = 99;
                            System.Windows.Forms.Application.Exit();
                            break;
                        default:
                            // An unknown code shows a warning but does not exit; status 111 then
                            // skips the sync and returns false.
                            System.Windows.Forms.MessageBox.Show("Verifica Attivazione: <Valori non validi (0-1-2)>", "TelmeRen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                            _statoLicenza = 111;
                            break;
                    }

                    #region  Apertura connessione e lettura eventi
                    if (_statoLicenza == 2)
                    {
                        // The time part is fixed, so every run on the same day passes the same
                        // bound to the readers.
                        LastCalendarSyncro = DateTime.Now.ToString("yyyy-MM-dd 00:00:01");

                        // The DB folder sits beside the executable and is created on first run;
                        // creation is skipped when it already exists.
                        SyncroPath = Convert.ToString(System.Windows.Forms.Application.StartupPath) + "\\DB";

                        if (!System.IO.Directory.Exists(SyncroPath))
                            System.IO.Directory.CreateDirectory(SyncroPath);

                        string pathDataBase = "";
                        pathDataBase = "syncrgcevent.sqlite";

                        // The SQLite connection string comes from DbConfig, which places the file
                        // in a DB folder under the current directory; ConnectLiteDB receives the
                        // file name and SyncroPath separately.
                        accessoDatabase.BuildConnectString(DbConfig.ConnStr);

                        connSqlite = accessoDatabase.SetSqliteConnection();
                        accessoDatabase.ConnectLiteDB(pathDataBase, SyncroPath);

                        //Read Cyvevio records
                        Log.Write("Tentativo lettura eventi da Cyvevio...", false);
                        //Verifica se cyvevio calendar syncro deve scrivere idgoggle su eventi Cyvevio se non presente
                        bool ret = false;
                        ret = _tipo == "0" ? accessoDatabase.WriteIDGoogleEvent(accessoDatabase.m_ConnectionLocal, lastAzienda) : accessoDatabase.WriteIDGoogleEvent_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda);

                        DataTable dtEvents = new DataTable();

                        // False when TelmeRen.config is missing or unreadable, because
                        // Read_CloseEvent_Settings catches its own errors.
                        bool UseCloseEvents = Settings.Configuration.Read_CloseEvent_Settings();

                        // Controls only the detail logging in WriteDB; its start, end and
                        // skipped-row messages are written either way.
                        bool _enableWriteLog = Settings.Configuration.EnableWriteLog_Setting();

                        if (_tipo == "0")
                        {
                            dtEvents = accessoDatabase.ReadAllEvents(accessoDatabase.m_ConnectionLocal, lastAzienda, LastCalendarSyncro, UseCloseEvents);
                            // Closed right after reading; WriteDB reopens it when it finds it
                            // closed before writing the sync times back.
                            accessoDatabase.m_ConnectionLocal.Close();
                        }
                        else
                        {
                            dtEvents = accessoDatabase.ReadAllEvents_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda, LastCalendarSyncro, UseCloseEvents);
                            // Same for the SQL connection, which WriteDB reopens at the update
                            // step.
                            accessoDatabase.m_ConnectionSQL.Close();
                        }

                        if (_enableWriteLog)
                        {
                            Log.Write("Lettura eventi da DB", false);
                            Log.Write("Inizio scrittura eventi in Lite.", false);
                        }

                        //Write to an SQLite DB

                        return WriteDB(dtEvents, _tipo, _enableWriteLog);
                    }
                    #endregion

                }
                // Reached when the licence status is anything but 2 and the process was not ended.
                return false;
            }
            catch (Exception ex)
            {
                // Exceptions from any step, INI reading and connecting included, are logged and
                // turn into false; connections opened before the failure are left as they are.
                Log.Write(ex, false);
                return false;
            }
        }


        #region WriteDB

        /// <summary>
        /// Replaces the contents of SyncroEvents with the events just read, then stamps each
        /// event's LastSyncroDateTime in the source tables. Needs ParseDB's state: accessoDatabase
        /// with its connections and lastAzienda. An empty table returns true at once, leaving
        /// SyncroEvents and the source untouched.
        /// </summary>
        private static bool WriteDB(DataTable dtEvents, String pTipoDb, bool pWriteLogDetail)
        {
            try
            {
                if (dtEvents.Rows.Count > 0)
                {
                    //Close connection if open
                    ConnectionState previousConnectionState = accessoDatabase.m_LiteConnection.State;
                    // The connection string can only be set on a closed connection, so the
                    // connection is closed first, given the stored SQLite string, and reopened.
                    accessoDatabase.m_LiteConnection.Close();

                    accessoDatabase.m_LiteConnection.ConnectionString = accessoDatabase.m_SqliteConnectString;

                    if (accessoDatabase.m_LiteConnection.State != System.Data.ConnectionState.Open)
                    {
                        accessoDatabase.m_LiteConnection.Close();
                        accessoDatabase.m_LiteConnection.Open();
                    }




                    String sql = "";
                    // One command serves the purge and every insert; its parameters are cleared
                    // before each row.
                    SQLiteCommand command = new SQLiteCommand(accessoDatabase.m_LiteConnection);
                    command.CommandType = CommandType.Text;
                    command.Connection = accessoDatabase.m_LiteConnection;

                    //Purge table
                    sql = "DELETE FROM SyncroEvents";
                    command.CommandText = sql;
                    // The table keeps only the latest pass. No transaction wraps the delete and
                    // the inserts, so a failure mid-loop leaves only the rows inserted so far.
                    command.ExecuteNonQuery();
                    // One timestamp per pass: every inserted row and every source update below
                    // gets this same value.
                    String _syncroDatetime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");


                    Log.Write("Inizio caricamento eventi Cyvevio in corso...", false);

                    foreach (DataRow row in dtEvents.Rows)
                    {
                        // Rows without an IDSYNCROCALEND are logged and not inserted, yet the
                        // update loops below still stamp them in the source tables.
                        if (row["IDSYNCROCALEND"] != System.DBNull.Value && System.Convert.ToString(row["IDSYNCROCALEND"]).Length != 0)
                        {
                            sql = "INSERT INTO SyncroEvents (SyncroGoogleID, EventId,StartDate, StartTime, EndDate, EndTime, Subject, Location, Operatore, Risorse, SyncroDatetime, SyncroOperation) values (@SyncroGoogleID, @EventId, @StartDate, @StartTime, @EndDate, @EndTime, @Subject, @Location, @Operatore, @Risorse, @SyncroDatetime, @SyncroOperation)";
                            command.CommandText = sql;
                            command.Parameters.Clear();
                            command.Parameters.AddWithValue("@SyncroGoogleID", Convert.ToString(row["IDSYNCROCALEND"]));
                            command.Parameters.AddWithValue("@EventId", Convert.ToInt64(row["EventID"]));

                            // Each DateTime is split into a yyyy-MM-dd date string and an HH:mm:ss
                            // time string, so 14:30 gives a time of 14:30:00. A DBNull start or
                            // end makes Convert.ToDateTime throw, which ends the pass with false.
                            command.Parameters.AddWithValue("@StartDate", Convert.ToDateTime(row["StartDateTime"]).ToString("yyyy-MM-dd"));
                            command.Parameters.AddWithValue("@StartTime", Convert.ToDateTime(row["StartDateTime"]).ToString("HH:mm:ss"));
                            command.Parameters.AddWithValue("@EndDate", Convert.ToDateTime(row["EndDateTime"]).ToString("yyyy-MM-dd"));
                            command.Parameters.AddWithValue("@EndTime", Convert.ToDateTime(row["EndDateTime"]).ToString("HH:mm:ss"));
                            command.Parameters.AddWithValue("@Subject", Convert.ToString(row["Subject"]));
                            command.Parameters.AddWithValue("@Location", Convert.ToString(row["Location"]));
                            command.Parameters.AddWithValue("@Operatore", Convert.ToString(row["OPDESCRI"]));
                            command.Parameters.AddWithValue("@Risorse", Convert.ToString(row["RSDESCRI"]));
                            command.Parameters.AddWithValue("@SyncroDatetime", _syncroDatetime);

                            // Trace: an empty DeleteDateTime, DBNull included since it converts to
                            // an empty string, gives 0; the value "0" gives 1; any other value
                            // also gives 1, so only empty yields 0.
                            if (Convert.ToString(row["DeleteDateTime"]).Length == 0 || Convert.ToString(row["DeleteDateTime"]) != "0")
                            {
                                if (Convert.ToString(row["DeleteDateTime"]).Length == 0)
                                {
                                    command.Parameters.AddWithValue("@SyncroOperation", "0");
                                }
                                else
                                {
                                    command.Parameters.AddWithValue("@SyncroOperation", "1");
                                }
                            }
                            else
                            {
                                command.Parameters.AddWithValue("@SyncroOperation", "1");
                            }

                            // Detail logging adds three lines per inserted row.
                            if (pWriteLogDetail)
                            {
                                Log.Write("LastSyncroDateTime:" + _syncroDatetime, false);
                                Log.Write("SyncroEvents.@SyncroGoogleID:" + Convert.ToString(row["IDSYNCROCALEND"]), false);
                                Log.Write("INSERT INTO SyncroEvents:" + Convert.ToString(row["IDSYNCROCALEND"]), false);
                            }


                            command.ExecuteNonQuery();
                        }
                        else
                        {
                            Log.Write("SyncroEvents.@SyncroGoogleID: <vuoto>", false);
                        }


                    }

                    if (pWriteLogDetail)
                    {
                        // The count covers every row read, including those skipped for a missing
                        // IDSYNCROCALEND.
                        Log.Write("WRITE LITE RECORD N.: " + dtEvents.Rows.Count.ToString(), false);
                    }
                    Log.Write("Importazione eventi Cyvevio completata!", false);
                    command.Dispose();



                    // The write-back follows the TYPE rule of the read: "0" uses the local OleDb
                    // connection, any other value SQL Server.
                    if (pTipoDb == "0")
                    {
                        OleDbCommand commandUpdate = new OleDbCommand();
                        commandUpdate.CommandType = CommandType.Text;
                        commandUpdate.Connection = accessoDatabase.m_ConnectionLocal;

                        OleDbCommand commandUpdateDelEvent = new OleDbCommand();
                        commandUpdateDelEvent.CommandType = CommandType.Text;
                        commandUpdateDelEvent.Connection = accessoDatabase.m_ConnectionLocal;


                        // Three commands, one per UPDATE, each reused across all rows.
                        OleDbCommand _updateEventoCyvevio = new OleDbCommand();
                        _updateEventoCyvevio.CommandType = CommandType.Text;
                        _updateEventoCyvevio.Connection = accessoDatabase.m_ConnectionLocal;

                        //Azienda già aperta.

                        if (accessoDatabase.m_ConnectionLocal.State == System.Data.ConnectionState.Closed)
                            accessoDatabase.m_ConnectionLocal.Open();

                        // Runs over every row read, not just the inserted ones.
                        foreach (DataRow row in dtEvents.Rows)
                        {
                            // Sets Modified only where it is still NULL, so an existing value is
                            // kept; the table name is lastAzienda followed by CAL_EVENTI.
                            sql = "UPDATE " + lastAzienda + "CAL_EVENTI SET  Modified=@LastSyncroDateTime  WHERE EventID=@EventID AND Modified IS NULL ";
                            _updateEventoCyvevio.CommandText = sql;
                            _updateEventoCyvevio.Parameters.Clear();
                            // OleDb binds parameters by position, not by the @names in the text,
                            // so these Add calls must stay in placeholder order: timestamp first,
                            // then EventID.
                            _updateEventoCyvevio.Parameters.Add("?", OleDbType.Date).Value = _syncroDatetime;
                            _updateEventoCyvevio.Parameters.Add("?", OleDbType.Integer).Value = row["EventID"];
                            _updateEventoCyvevio.ExecuteNonQuery();


                            sql = "UPDATE " + lastAzienda + "CAL_EVENTI SET LastSyncroDateTime=@LastSyncroDateTime WHERE EventID=@EventID";
                            commandUpdate.CommandText = sql;
                            commandUpdate.Parameters.Clear();
                            commandUpdate.Parameters.Add("?", OleDbType.Date).Value = _syncroDatetime;
                            commandUpdate.Parameters.Add("?", OleDbType.Integer).Value = row["EventID"];
                            commandUpdate.ExecuteNonQuery();

                            // Same stamp on the table of deleted events; an EventID with no row
                            // there updates nothing and raises no error.
                            sql = "UPDATE " + lastAzienda + "CAL_EVENTI_DEL SET LastSyncroDateTime=@LastSyncroDateTime WHERE EventID=@EventID";
                            commandUpdateDelEvent.CommandText = sql;
                            commandUpdateDelEvent.Parameters.Clear();
                            commandUpdateDelEvent.Parameters.Add("?", OleDbType.Date).Value = _syncroDatetime;
                            commandUpdateDelEvent.Parameters.Add("?", OleDbType.Integer).Value = row["EventID"];
                            commandUpdateDelEvent.ExecuteNonQuery();

                        }


                        // Clean up
                        commandUpdate.Dispose();
                        commandUpdateDelEvent.Dispose();
                        _updateEventoCyvevio.Dispose();

                        // Closed here, after all updates.
                        accessoDatabase.m_ConnectionLocal.Close();

                        if (pWriteLogDetail)
                        {
                            Log.Write("AGGIORNAMENTO campo LastSyncroDateTime ( " + _syncroDatetime.ToString() + ")", false);
                        }
                    }
                    else
                    {
                        // The SQL branch stamps only LastSyncroDateTime; the Modified update of
                        // the local branch has no counterpart here.
                        System.Data.SqlClient.SqlCommand commandUpdate = new System.Data.SqlClient.SqlCommand();
                        commandUpdate.CommandType = CommandType.Text;
                        commandUpdate.Connection = accessoDatabase.m_ConnectionSQL;


                        System.Data.SqlClient.SqlCommand commandUpdateDelEvent = new System.Data.SqlClient.SqlCommand();
                        commandUpdateDelEvent.CommandType = CommandType.Text;
                        commandUpdateDelEvent.Connection = accessoDatabase.m_ConnectionSQL;

                        if (accessoDatabase.m_ConnectionSQL.State == System.Data.ConnectionState.Closed)
                            accessoDatabase.m_ConnectionSQL.Open();

                        foreach (DataRow row in dtEvents.Rows)
                        {
                            sql = "UPDATE " + lastAzienda + "CAL_EVENTI SET LastSyncroDateTime=@LastSyncroDateTime WHERE EventID=@EventID";
                            commandUpdate.CommandText = sql;
                            commandUpdate.Parameters.Clear();
                            // SqlClient matches parameters by name, so the order of these Add
                            // calls does not matter here.
                            commandUpdate.Parameters.Add("@LastSyncroDateTime", SqlDbType.DateTime).Value = _syncroDatetime;
                            commandUpdate.Parameters.Add("@EventID", SqlDbType.Int).Value = row["EventID"];
                            commandUpdate.ExecuteNonQuery();

                            sql = "UPDATE " + lastAzienda + "CAL_EVENTI_DEL SET LastSyncroDateTime=@LastSyncroDateTime WHERE EventID=@EventID";
                            commandUpdateDelEvent.CommandText = sql;
                            commandUpdateDelEvent.Parameters.Clear();
                            commandUpdateDelEvent.Parameters.Add("@LastSyncroDateTime", SqlDbType.DateTime).Value = _syncroDatetime;
                            commandUpdateDelEvent.Parameters.Add("@EventID", SqlDbType.Int).Value = row["EventID"];
                            commandUpdateDelEvent.ExecuteNonQuery();

                        }


                        // Clean up
                        commandUpdate.Dispose();
                        commandUpdateDelEvent.Dispose();
                        // Closed after the updates, as in the local branch.
                        accessoDatabase.m_ConnectionSQL.Close();

                        if (pWriteLogDetail)
                        {
                            Log.Write("AGGIORNAMENTO campo LastSyncroDateTime ( " + _syncroDatetime.ToString() + ")", false);
                        }

                    }

                }

                // True also when the event table was empty and nothing was written.
                return true;
            }
            catch (Exception ex)
            {
                // Any failure, in SQLite or in the source updates, is logged and returns false;
                // work done before it stays.
                Log.Write(ex, false);
                return false;
            }

        }
        #endregion

    }
}
