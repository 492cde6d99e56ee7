/*
 * Marks database rows with a sync timestamp (WSDT) and converts JSON to and from the shapes used
 * when that data is exchanged. Each update method builds an UPDATE whose table name usually
 * carries the lastAzienda prefix. It runs on OleDb when TypeDB is "0" and on SQL Server otherwise.
 * It opens the shared connection in accessoDatabase if it is closed, runs one parameterized
 * statement per item, then closes the connection. Most of these methods catch failures, log them
 * through Log.Write and return false instead of throwing. GetDataTableFromJsonString turns a
 * change list of event IDs into a sorted table, using GetKeyValue_FromJson for its NextSync field.
 * The three _ToJSON methods write date-keyed JSON with JsonTextWriter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.IO;
using System.Globalization;

using PRIMOSync_WebCalendar.Utils.Lib;
using static PRIMOSync_WebCalendar.DBManager.TableStructure;


namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {
        /// <summary>
        /// Writes each operator's WSDT onto the OPERATORI row whose OPCODICE matches, one UPDATE
        /// per list item over a single open connection. An empty list still opens and closes the
        /// connection and returns true. Any exception stops the remaining items, leaves the earlier
        /// updates applied, is logged and yields false.
        /// </summary>
        public bool UpdDBOperatori_SyncroDate(List<objOPERATORI> pListObjOperatori)
        {
            // The table name is lastAzienda placed in front of OPERATORI, so a prefix of "X"
            // targets XOPERATORI; only the two values travel as parameters.
            string cmdString = "UPDATE " + lastAzienda + "OPERATORI SET WSDT=@WSDT WHERE OPCODICE=@OPCODICE";
            try
            {
                // TypeDB "0" selects the OleDb connection; every other value goes to the SQL
                // Server connection.
                if (TypeDB == "0")
                {
                    // One command object serves every item in the loop; only its text and
                    // parameters are reset between iterations.
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                    // The connection is opened only when it is closed, so one that is already open
                    // is used as it is; after the loop it is closed whatever its state was on
                    // entry.
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    foreach (objOPERATORI op in pListObjOperatori.ToList())
                    {
                        olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                        // Clearing first stops the reused command from carrying the previous
                        // item's parameters into this one.
                        olecmd.CommandText = cmdString; olecmd.Parameters.Clear();
                        olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                        // OleDb binds text-command parameters by position, not by name, so these
                        // Add calls must stay in the order @WSDT and @OPCODICE appear in
                        // cmdString.
                        olecmd.Parameters.Add("?", OleDbType.Date).Value = op.WSDT;
                        olecmd.Parameters.Add("?", OleDbType.Integer).Value = op.OPCODICE;
                        olecmd.ExecuteNonQuery();
                        olecmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    foreach (objOPERATORI op in pListObjOperatori.ToList())
                    {
                        sqlcmd.CommandText = cmdString; sqlcmd.Parameters.Clear();
                        sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                        // SqlClient binds by name, so these names must match the placeholders in
                        // cmdString exactly.
                        sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = op.WSDT;
                        sqlcmd.Parameters.Add("@OPCODICE", SqlDbType.Int).Value = op.OPCODICE;
                        sqlcmd.ExecuteNonQuery();
                        sqlcmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                }
                return true;
            }
            catch (Exception ae)
            {
                Log.Write(ae, true, true, " - UPDATE - Sincro Operatori. (UpdDBOperatori_SyncroDate)", "ERRORE");
                return false;
            }
        }

        /// <summary>
        /// Follows the same open, loop and close sequence as the operator update, here on
        /// TAB_RISOR_SE keyed by the integer RSCODICE; an exception ends the loop, is logged and
        /// returns false.
        /// </summary>
        public bool UpdDBRisorse_SyncroDate(List<objRISORSE> pListObjRisorse)
        {
            string cmdString = "UPDATE " + lastAzienda + "TAB_RISOR_SE SET WSDT=@WSDT WHERE RSCODICE=@RSCODICE";
            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    foreach (objRISORSE op in pListObjRisorse.ToList())
                    {
                        olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                        olecmd.CommandText = cmdString; olecmd.Parameters.Clear();
                        // Binding is positional again: the date comes first, then RSCODICE, as in
                        // cmdString.
                        olecmd.Parameters.Add("?", OleDbType.Date).Value = op.WSDT;
                        olecmd.Parameters.Add("?", OleDbType.Integer).Value = op.RSCODICE;
                        olecmd.ExecuteNonQuery();
                        olecmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    foreach (objRISORSE op in pListObjRisorse.ToList())
                    {
                        sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                        sqlcmd.CommandText = cmdString; sqlcmd.Parameters.Clear();
                        sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = op.WSDT;
                        sqlcmd.Parameters.Add("@RSCODICE", SqlDbType.Int).Value = op.RSCODICE;
                        sqlcmd.ExecuteNonQuery();
                        sqlcmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                }
                return true;
            }
            catch (Exception ae)
            {
                Log.Write(ae, true, true, "Update Sincro Risorse.", "ERRORE");
                return false;
            }
        }

        /// <summary>
        /// Same per-item update for TAB_PLANNING, but PLCODICE is bound as VarChar rather than an
        /// integer, so the key is compared as text.
        /// </summary>
        public bool UpdDBPlanning_SyncroDate(List<objPLANNING> pListObjPlanning)
        {
            string cmdString = "UPDATE " + lastAzienda + "TAB_PLANNING SET WSDT=@WSDT WHERE PLCODICE=@PLCODICE";
            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    foreach (objPLANNING op in pListObjPlanning.ToList())
                    {
                        olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                        olecmd.CommandText = cmdString; olecmd.Parameters.Clear();
                        olecmd.Parameters.Add("?", OleDbType.Date).Value = op.WSDT;
                        olecmd.Parameters.Add("?", OleDbType.VarChar).Value = op.PLCODICE;
                        olecmd.ExecuteNonQuery();
                        olecmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    foreach (objPLANNING op in pListObjPlanning.ToList())
                    {
                        sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                        sqlcmd.CommandText = cmdString; sqlcmd.Parameters.Clear();
                        sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = op.WSDT;
                        sqlcmd.Parameters.Add("@PLCODICE", SqlDbType.VarChar).Value = op.PLCODICE;
                        sqlcmd.ExecuteNonQuery();
                        sqlcmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                }
                return true;
            }
            catch (Exception ae)
            {
                Log.Write(ae, true, true, "Update Sincro Risorse.", "ERRORE");
                return false;
            }
        }

        /// <summary>
        /// Stamps pWSDT on the ANA_AZIENDE row for the current company, as a single statement with
        /// no loop. pWSDT arrives as a string and goes into a date-typed parameter, so the provider
        /// must be able to convert it; otherwise the exception is logged and false is returned.
        /// </summary>
        public bool UpdDBAnaAzienda_SyncroDate(string pWSDT)
        {
            // This table name takes no prefix, and AZCODAZI is compared with lastAzienda itself,
            // the same value the other methods use as a table-name prefix.
            string cmdString = "UPDATE ANA_AZIENDE SET WSDT = @WSDT WHERE AZCODAZI = @AZCODAZI ";
            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;

                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                    olecmd.CommandText = cmdString; olecmd.Parameters.Clear();
                    olecmd.Parameters.Add("?", OleDbType.Date).Value = pWSDT;
                    // A null lastAzienda is replaced with DBNull.Value, the value ADO.NET uses to
                    // send SQL NULL.
                    olecmd.Parameters.Add("?", OleDbType.VarChar).Value = (object)lastAzienda ?? DBNull.Value;
                    olecmd.ExecuteNonQuery();
                    olecmd.Dispose();
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    sqlcmd.CommandText = cmdString; sqlcmd.Parameters.Clear();
                    sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = pWSDT;
                    sqlcmd.Parameters.Add("@AZCODAZI", SqlDbType.VarChar).Value = (object)lastAzienda ?? DBNull.Value;
                    sqlcmd.ExecuteNonQuery();
                    sqlcmd.Dispose();
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                }
                return true;
            }
            catch (Exception ae)
            {
                Log.Write(ae, true, true, "Update Sincro Risorse.", "ERRORE");
                return false;
            }
        }

        /// <summary>
        /// Per-item update on ART_ICOL keyed by the text ARCODICE, following the same open, loop
        /// and close sequence as the other list-based updates.
        /// </summary>
        public bool UpdDBTrattamenti_SyncroDate(List<objTRATTAMENTI> pListObjTrattamenti)
        {
            string cmdString = "UPDATE " + lastAzienda + "ART_ICOL SET WSDT=@WSDT WHERE ARCODICE=@ARCODICE";
            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    foreach (objTRATTAMENTI op in pListObjTrattamenti.ToList())
                    {
                        olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                        olecmd.CommandText = cmdString; olecmd.Parameters.Clear();
                        olecmd.Parameters.Add("?", OleDbType.Date).Value = op.WSDT;
                        olecmd.Parameters.Add("?", OleDbType.VarChar).Value = op.ARCODICE;
                        olecmd.ExecuteNonQuery();
                        olecmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    foreach (objTRATTAMENTI op in pListObjTrattamenti.ToList())
                    {
                        sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                        sqlcmd.CommandText = cmdString; sqlcmd.Parameters.Clear();
                        sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = op.WSDT;
                        sqlcmd.Parameters.Add("@ARCODICE", SqlDbType.VarChar).Value = op.ARCODICE;
                        sqlcmd.ExecuteNonQuery();
                        sqlcmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                }
                return true;
            }
            catch (Exception ae)
            {
                Log.Write(ae, true, true, "Update Sincro Trattamenti.", "ERRORE");
                return false;
            }
        }

        /// <summary>
        /// Runs on SQL Server only: sets WSDT to pSyncroDatetime and UTDV one minute later on the
        /// customer row for pANCODICE. It uses the shared SQL connection and does not close it
        /// afterwards. Any exception returns false without writing to the log.
        /// </summary>
        public bool UpdWSDT_Company(string pANCODICE, DateTime pSyncroDatetime, bool pIsCompanyOffice)
        {
            string cmdString = "";
            // Customer rows are those with ANTIPCON 'C'; the same filter appears in the customer
            // updates below.
            cmdString = "UPDATE " + lastAzienda + "CONTI SET WSDT=@WSDT, UTDV=@UTDV WHERE ANCODICE=@ANCODICE AND ANTIPCON='C'";

            try
            {
                SqlCommand sqlcmd = new SqlCommand();
                sqlcmd.CommandType = CommandType.Text;
                if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                    accessoDatabase.m_ConnectionSQL.Open();
                sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                if (pIsCompanyOffice)
                {
                    sqlcmd.CommandText = cmdString;
                }
                sqlcmd.Parameters.Clear();
                sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = pSyncroDatetime;
                // UTDV is the sync time plus one minute, so 10:00:00 gives 10:01:00 and UTDV sorts
                // after WSDT for the same update.
                sqlcmd.Parameters.Add("@UTDV", SqlDbType.DateTime).Value = pSyncroDatetime.AddMinutes(1);
                sqlcmd.Parameters.Add("@ANCODICE", SqlDbType.VarChar).Value = pANCODICE;
                sqlcmd.ExecuteNonQuery();
                sqlcmd.Dispose();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Stamps WSDT on customer rows in CONTI, matched by ANCODICE. With pIsCompanyOffice false,
        /// every item gets the WSDT-only statement. With it true, each item's Action picks the
        /// statement, and the start and end of the run are logged with the TypeDB tag.
        /// </summary>
        public bool UpdDBClienti_SyncroDate(List<objCLIENTI> pListObjClienti, bool pIsCompanyOffice)
        {
            string cmdString;
            string cmdString_NOT_POST = "";

            if (!pIsCompanyOffice)
            {
                cmdString = "UPDATE " + lastAzienda + "CONTI SET WSDT=@WSDT WHERE ANCODICE=@ANCODICE AND ANTIPCON='C'";
            }
            else
            {
                Log.Write(null, false, false, " START - Update - [ CLIENTI UFFICIO ]", "< DB " + TypeDB + " > ");
                // Office mode has two statements: the POST one also stores the token, installation
                // token, superuser and superuser password columns, while the PUT one only moves
                // WSDT.
                cmdString = "UPDATE " + lastAzienda + "CONTI SET WSDT=@WSDT, ANWToken=@ANWToken, ANWMachine=@ANWMachine, ANWSUsr=@ANWSUsr, ANWUPS=@ANWUPS WHERE ANCODICE=@ANCODICE AND ANTIPCON='C'";
                cmdString_NOT_POST = "UPDATE " + lastAzienda + "CONTI SET WSDT=@WSDT WHERE ANCODICE=@ANCODICE AND ANTIPCON='C'";
            }


            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    foreach (objCLIENTI cl in pListObjClienti.ToList())
                    {
                        olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                        // For office runs the statement depends on Action: "POST" takes cmdString
                        // and "PUT" takes cmdString_NOT_POST.
                        if (pIsCompanyOffice)
                        {
                            if (cl.Action == "POST")
                            {
                                olecmd.CommandText = cmdString;
                            }
                            else if (cl.Action == "PUT")
                            {
                                olecmd.CommandText = cmdString_NOT_POST;
                            }
                        }
                        else
                        {
                            olecmd.CommandText = cmdString;
                        }
                        olecmd.Parameters.Clear();
                        // Parameter order mirrors the chosen statement: WSDT first, then the four
                        // POST-only values when the POST statement is in use, then ANCODICE last
                        // for the WHERE clause. The OleDb provider relies on exactly this order.
                        olecmd.Parameters.Add("?", OleDbType.Date).Value = cl.WSDT;
                        // This test matches the one that chose the POST statement, so the number
                        // of parameters lines up with that statement's placeholders.
                        if (pIsCompanyOffice && cl.Action == "POST")
                        {
                            olecmd.Parameters.Add("?", OleDbType.VarChar).Value = cl.TOKEN;
                            olecmd.Parameters.Add("?", OleDbType.VarChar).Value = cl.INSTALLATIONTOKEN;
                            olecmd.Parameters.Add("?", OleDbType.VarChar).Value = cl.SUPERUSER;
                            olecmd.Parameters.Add("?", OleDbType.VarChar).Value = cl.PSW_SUPERUSR;
                        }
                        olecmd.Parameters.Add("?", OleDbType.VarChar).Value = cl.ANCODICE;
                        olecmd.ExecuteNonQuery();
                        olecmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    foreach (objCLIENTI cl in pListObjClienti.ToList())
                    {
                        sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                        if (pIsCompanyOffice)
                        {
                            if (cl.Action == "POST")
                            {
                                sqlcmd.CommandText = cmdString;
                            }
                            else if (cl.Action == "PUT")
                            {
                                sqlcmd.CommandText = cmdString_NOT_POST;
                            }
                        }
                        else
                        {
                            sqlcmd.CommandText = cmdString;
                        }
                        sqlcmd.Parameters.Clear();
                        sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = cl.WSDT;
                        // The four extra parameters are added under the same condition that
                        // selected the POST statement, so the PUT statement never receives values
                        // it has no placeholder for.
                        if (pIsCompanyOffice && cl.Action == "POST")
                        {
                            sqlcmd.Parameters.Add("@ANWToken", SqlDbType.VarChar).Value = cl.TOKEN;
                            sqlcmd.Parameters.Add("@ANWMachine", SqlDbType.VarChar).Value = cl.INSTALLATIONTOKEN;
                            sqlcmd.Parameters.Add("@ANWSUsr", SqlDbType.VarChar).Value = cl.SUPERUSER;
                            sqlcmd.Parameters.Add("@ANWUPS", SqlDbType.VarChar).Value = cl.PSW_SUPERUSR;
                        }
                        sqlcmd.Parameters.Add("@ANCODICE", SqlDbType.VarChar).Value = cl.ANCODICE;
                        sqlcmd.ExecuteNonQuery();
                        sqlcmd.Dispose();
                    }
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                    cmdString_NOT_POST = "";
                }
                // The END log line is written only after every item has succeeded; a failure goes
                // to the catch, whose message also says whether the run was for office customers.
                if (pIsCompanyOffice)
                {
                    Log.Write(null, false, false, " END - Update - [ CLIENTI UFFICIO ]", "< DB " + TypeDB + " > ");
                }
                return true;
            }
            catch (Exception ae)
            {
                if (pIsCompanyOffice)
                {
                    Log.Write(ae, true, true, "Update Sincro Clienti (UFFICIO).", "ERRORE");
                }
                else {
                    Log.Write(ae, true, true, "Update Sincro Clienti.", "ERRORE");
                }
                
                return false;
            }
        }

        /// <summary>
        /// Stamps WSDT on events, and DeletedTable routes each item: false updates CAL_EVENTI, true
        /// updates CAL_EVENTI_DEL, both keyed by the integer EventID. The method returns true even
        /// when the catch runs, so callers learn of a failure only through the log.
        /// </summary>
        public bool UpdDBEventi_SyncroDate(List<objEVENTI> pListObjEventi)
        {
            string cmdString = "UPDATE " + lastAzienda + "CAL_EVENTI SET WSDT=@WSDT WHERE EventID=@EventID";
            string cmdString_2 = "UPDATE " + lastAzienda + "CAL_EVENTI_DEL SET WSDT=@WSDT WHERE EventID=@EventID";
            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand olecmd = new OleDbCommand();
                    olecmd.CommandType = CommandType.Text;
                    olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionLocal.Open();
                    foreach (objEVENTI op in pListObjEventi.ToList())
                    {
                        // Both branches bind WSDT and then EventID, in the order the two
                        // statements expect.
                        if (!op.DeletedTable)
                        {
                            olecmd.Connection = accessoDatabase.m_ConnectionLocal;
                            olecmd.CommandText = cmdString; olecmd.Parameters.Clear();
                            // On OleDb, op.WSDT is passed as given to a date-typed parameter,
                            // while the SQL Server branch below parses it first.
                            olecmd.Parameters.Add("?", OleDbType.Date).Value = op.WSDT;
                            olecmd.Parameters.Add("?", OleDbType.Integer).Value = op.EventID;
                            olecmd.ExecuteNonQuery();
                            olecmd.Dispose();
                        }
                        else
                        {
                            if (cmdString_2.Length > 0)
                            {
                                // On this branch a separate command object runs the deleted-table
                                // statement, while the SQL Server branch reuses sqlcmd with
                                // cmdString_2.
                                OleDbCommand olecmd2 = new OleDbCommand();
                                olecmd2.CommandType = CommandType.Text;
                                olecmd2.Connection = accessoDatabase.m_ConnectionLocal;
                                olecmd2.CommandText = cmdString_2; olecmd2.Parameters.Clear();
                                olecmd2.Parameters.Add("?", OleDbType.Date).Value = op.WSDT;
                                olecmd2.Parameters.Add("?", OleDbType.Integer).Value = op.EventID;
                                olecmd2.ExecuteNonQuery();
                                olecmd2.Dispose();
                            }
                        }
                    }
                    accessoDatabase.m_ConnectionLocal.Close();
                    cmdString = "";
                    cmdString_2 = "";
                }
                else
                {
                    SqlCommand sqlcmd = new SqlCommand();
                    sqlcmd.CommandType = CommandType.Text;
                    sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                        accessoDatabase.m_ConnectionSQL.Open();
                    foreach (objEVENTI op in pListObjEventi.ToList())
                    {
                        if (!op.DeletedTable)
                        {
                            sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                            sqlcmd.CommandText = cmdString; sqlcmd.Parameters.Clear();
                            // WSDT must be text in exactly the yyyy-MM-dd HH:mm:ss form with
                            // 24-hour time. A value without seconds, or with a T separator, throws
                            // FormatException, which ends the loop and lands in the catch.
                            sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = DateTime.ParseExact(op.WSDT,"yyyy-MM-dd HH:mm:ss",CultureInfo.InvariantCulture);
                            sqlcmd.Parameters.Add("@EventID", SqlDbType.Int).Value = op.EventID;
                            sqlcmd.ExecuteNonQuery();
                            sqlcmd.Dispose();
                        }
                        else
                        {
                            sqlcmd.Connection = accessoDatabase.m_ConnectionSQL;
                            sqlcmd.CommandText = cmdString_2; sqlcmd.Parameters.Clear();
                            sqlcmd.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = DateTime.ParseExact(op.WSDT, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                            sqlcmd.Parameters.Add("@EventID", SqlDbType.Int).Value = op.EventID;
                            sqlcmd.ExecuteNonQuery();
                            sqlcmd.Dispose();
                        }
                    }
                    accessoDatabase.m_ConnectionSQL.Close();
                    cmdString = "";
                    cmdString_2 = "";
                }
            }
            catch (Exception ae)
            {
                Log.Write(ae, true, true, "Update Sincro Eventi (UpdDBEventi_SyncroDate).", "ERRORE");
            }
            // Reached both after success and after a logged exception.
            return true;
        }


        /// <summary>
        /// Turns a JSON change list into a table of TypeEvents, IDEvent, Position and NextSync.
        /// Every top-level property except NextSync is treated as an event type holding an array of
        /// IDs. For example, {"Inserted":["5"],"Deleted":["7","x"],"NextSync":{"value":"3"}} yields
        /// Deleted/7/1/3 then Inserted/5/3/3, and "x" is dropped.
        /// </summary>
        public static DataTable GetDataTableFromJsonString(string json)
        {
            // create table columns
            DataTable table = new DataTable();
            // IDEvent is a long and Position a byte, so the Position sort below compares numbers,
            // not text.
            table.Columns.Add("TypeEvents", typeof(string));
            table.Columns.Add("IDEvent", typeof(long));
            table.Columns.Add("Position", typeof(byte));
            table.Columns.Add("NextSync", typeof(short));

            JObject jsonobj1 = JObject.Parse(json);

            JObject jsonobj = JObject.Parse(json);
            List<string> TypeEvent = new List<string>();
            short NextSync = 0;

            // NextSync must be an object whose "value" field holds the number as text.
            // Convert.ToInt16 throws when that text is not a whole number between -32768 and
            // 32767. When the property is absent, NextSync stays 0.
            JToken NextSync_JsonValue = JObject.Parse(json)["NextSync"];
            if (NextSync_JsonValue != null)
            {
                string NextSync_Str = PrimoParser.GetKeyValue_FromJson(NextSync_JsonValue.ToString(), "value");
                if (NextSync_Str.Length > 0)
                {
                    NextSync = Convert.ToInt16(NextSync_Str);
                }
            }

            //cicla per estrarre i propertyName: Modified, Inserted...
            foreach (JProperty child in jsonobj.Children<JProperty>())
            {
                // The match ignores case and checks for a substring, so any property whose name
                // contains nextsync is left out of the event types.
                if (!(child.Name.ToString().ToLower().Contains("nextsync")))
                {
                    TypeEvent.Add(child.Name);
                }
            }


            //cicla per estrarre i values di ogni propertyName: [ "42", "33", "56", ...]
            JArray myJToken_Row = new JArray(jsonobj1.Values());
            foreach (string str in TypeEvent)
            {
                // The cast requires each event-type property to be a JSON array; an object or a
                // plain value here throws InvalidCastException.
                foreach (JToken jtk_TypeEvents in (JArray)(jsonobj[str]))
                {
                    byte position = 0;
                    long? cvt = new Nullable<long>();
                    // IDs may be JSON numbers or numeric strings. Anything TryParse rejects
                    // becomes 0, and with the check below only IDs above 0 make rows.
                    if (Int64.TryParse((jtk_TypeEvents.ToString()), out long myNumber))
                        cvt = Convert.ToInt64(myNumber);
                    else
                        cvt = 0;
                    if (cvt > 0)
                    {
                        // create row columns
                        DataRow row = table.NewRow();
                        row["TypeEvents"] = str.ToString();
                        row["IDEvent"] = cvt;
                        // Position ranks the types: Deleted 1, Modified 2, Inserted 3. Any other
                        // type name keeps 0 and so sorts ahead of Deleted.
                        switch (str) 
                        {
                            case "Deleted":
                                position = 1;
                                break;
                            case "Modified":
                                position = 2;
                                break;
                            case "Inserted":
                                position = 3;
                                break;
                        }
                        row["Position"] = position;
                        row["NextSync"] = NextSync;
                        table.Rows.Add(row);
                    }
                }
            }
            
            // When no ID qualified but NextSync is positive, one placeholder row carries the
            // NextSync value, with TypeEvents "nothing", ID 0 and Position 99. With NextSync 0 the
            // table is returned empty.
            if (table.Rows.Count == 0)
            {
                if (NextSync > 0)
                {
                    DataRow row = table.NewRow();
                    row["TypeEvents"] = "nothing";
                    row["IDEvent"] = 0;
                    row["Position"] = 99;
                    row["NextSync"] = NextSync;
                    table.Rows.Add(row);
                }
            }

            // Sorting by Position puts deletions before modifications and insertions; ToTable
            // builds the returned table with its rows in that order.
            DataView dv = table.DefaultView;
            dv.Sort = "Position asc" ;
            DataTable sortedDT = dv.ToTable();
            return sortedDT;
        }

        /// <summary>
        /// Parses pJsonString as a JSON object and returns its pSearchString property as a string.
        /// An empty input returns "" without parsing, and a missing property comes back as null.
        /// </summary>
        public static string GetKeyValue_FromJson(string pJsonString, string pSearchString)
        {
            if (pJsonString.ToString().Length > 0)
            {
                return (string)JObject.Parse(pJsonString)[pSearchString];
            }
            return "";
        }

        /// <summary>
        /// Builds indented JSON shaped as {"bill_history": {"&lt;date&gt;": {"billed": "...",
        /// "cashed": "..."}}}, with one inner object per list item in list order. An empty list
        /// yields an empty bill_history object.
        /// </summary>
        public string BillHistory_ToJSON(List<DivisionBillHistory> pBillHistory)
        {
            StringBuilder bh = new StringBuilder();

            StringWriter sw = new StringWriter(bh);
            JsonWriter writer = new JsonTextWriter(sw);
            writer.Formatting = Formatting.Indented;

            writer.WriteStartObject();
            writer.WritePropertyName("bill_history");

                writer.WriteStartObject();

                string myDataSql = string.Empty;
                for (int i = 0; i < pBillHistory.Count; i++)
                {
                    // The property name is the text string.Format returns for the item's DateBill.
                    // Two items with the same date produce repeated property names, because
                    // JsonTextWriter does not check for duplicates.
                    myDataSql = string.Format(pBillHistory[i].DateBill.ToString(), "yyyy-MM-dd");

                    writer.WritePropertyName(myDataSql);
                        writer.WriteStartObject();
                        writer.WritePropertyName("billed");
                            // billed and cashed are written through ToString, so they appear as
                            // JSON strings in the current culture's number format rather than as
                            // JSON numbers.
                            writer.WriteValue(pBillHistory[i].Billed.ToString());
                        writer.WritePropertyName("cashed");
                            writer.WriteValue(pBillHistory[i].Cashed.ToString());
                        writer.WriteEndObject();
                }
            
                writer.WriteEndObject();

            writer.WriteEndObject();

            return bh.ToString();
        }

        /// <summary>
        /// Writes an "exceptions" property that maps each item's date text to two intervals,
        /// "first" and "second". Each interval has a start_time and end_time, taken from
        /// StartFrom_1/StartTo_1 and StartFrom_2/StartTo_2.
        /// </summary>
        public string ExceptionOperator_ToJSON(List<OperatorExceptions> pException)
        {
            StringBuilder ex = new StringBuilder();

            StringWriter sw = new StringWriter(ex);
            JsonWriter writer = new JsonTextWriter(sw);
            writer.Formatting = Formatting.Indented;

            writer.WritePropertyName("exceptions");
                writer.WriteStartObject();

                string myDataSql = string.Empty;
                for (int i = 0; i < pException.Count; i++)
                {
                    myDataSql = string.Format(pException[i].ExpDate.ToString(), "yyyy-MM-dd");

                    writer.WritePropertyName(myDataSql);
                    writer.WriteStartObject();

                    writer.WritePropertyName("first");

                        writer.WriteStartObject();
                        writer.WritePropertyName("start_time");
                            // WriteValue emits these fields in the JSON type that matches their
                            // .NET type, not forced to strings as in the bill history.
                            writer.WriteValue(pException[i].StartFrom_1);
                        writer.WritePropertyName("end_time");
                            writer.WriteValue(pException[i].StartTo_1);
                        writer.WriteEndObject();

                    writer.WritePropertyName("second");

                        writer.WriteStartObject();
                        writer.WritePropertyName("start_time");
                            writer.WriteValue(pException[i].StartFrom_2);
                        writer.WritePropertyName("end_time");
                            writer.WriteValue(pException[i].StartTo_2);
                        writer.WriteEndObject();
                    writer.WriteEndObject();
                }

                writer.WriteEndObject();

            return ex.ToString();
        }

        /// <summary>
        /// Writes a "pause" property that maps each item's date text to one interval, with
        /// start_time from PauseFrom and end_time from PauseTo, in list order.
        /// </summary>
        public string PauseOperator_ToJSON(List<OperatorPause> pPause)
        {
            StringBuilder pse = new StringBuilder();

            StringWriter sw = new StringWriter(pse);
            JsonWriter writer = new JsonTextWriter(sw);
            writer.Formatting = Formatting.Indented;

            writer.WritePropertyName("pause");
                writer.WriteStartObject();

                string myDataSql = string.Empty;
                for (int i = 0; i < pPause.Count; i++)
                {
                    myDataSql = string.Format(pPause[i].PauseDate.ToString(), "yyyy-MM-dd");

                    writer.WritePropertyName(myDataSql);
                    writer.WriteStartObject();

                    writer.WritePropertyName("start_time");
                    writer.WriteValue(pPause[i].PauseFrom);
                    writer.WritePropertyName("end_time");
                    writer.WriteValue(pPause[i].PauseTo);
                    writer.WriteEndObject();
                }

                writer.WriteEndObject();

            return pse.ToString();
        }

    }
}
