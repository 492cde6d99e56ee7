/*
 * Reads shift plans and registry data through either OleDb or SqlClient, chosen by TypeDB, and
 * turns the results into JSON for the web calendar. GetPlanTurni_SQL expands an operator's shift
 * assignments into one row per shift day, with HH:mm times from GetOrario and segment durations.
 * GetDataForJson picks, from MOD_OFFICE and the table name, either the per-table sync readers or
 * the company readers; these fill a DataTable from a query that accessoDatabase.GetSQLQueryString
 * builds with the shared lastAzienda prefix, and record the date used in LastCalendarSyncro.
 * DataTableToJSONWithJSONNet serializes a whole table, while GetJSONFromDRow and
 * GetStatsJSONFromDataRow assemble JSON by hand through FromDataRow and
 * JSONValueFromDataRowObject. The readers and JSON builders log failures through Log.Write and
 * return an empty, partial, zero, null or "ERR" result rather than throw.
 */
using Newtonsoft.Json;
using PRIMOSync_WebCalendar.Utils;
using PRIMOGetWeb;
using PRIMOSync_WebCalendar.Utils.Lib;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Text;
using System.Xml;

/// <summary>
/// 
/// Gestione delle varie operazioni su Database
/// 
/// </summary>
/// 

namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {
        /// <summary>
        /// ESTRAE TURNI OPERATORI
        /// </summary>
        /// <param name="pConnDB">Oggetto connessione</param>
        /// <param name="pIDOperatore">il codice dell'operatore</param>
        /// <param name="pDtaStart">Data inizio interrogazione da mettere obbligatoriamente in  "YYYY-MM-DD" (SQL) o #YYYY-MM-DD# (MSACCESS)</param>
        public DataTable GetPlanTurni_SQL(SqlConnection pConnDB, int pIDOperatore, string pDtaStart)
        {
            // The result table always has this fixed schema, even when the query returns nothing
            // or fails. Writes below go by column index (0 to 15), so these Add calls must stay in
            // this order.
            DataTable DT = new DataTable("TURNIOPERATORE");
            DT.Clear();
            DT.Columns.Add("IDOPERATORE", typeof(Int32));
            DT.Columns.Add("FromDayDate", typeof(string));          //[TABELLA ANA_TURNI] campi [OTCODTUR] 
            DT.Columns.Add("IDTurno", typeof(string));              //[TABELLA ANA_TURNI] campi [T2CODORA]
            DT.Columns.Add("DayNumber", typeof(Int16));             //[TABELLA ANA_TURNI] campi [T2ROWNUM] = problema con il SEQ
            DT.Columns.Add("StartDayNumber", typeof(Int16));        //[TABELLA ANA_TURNI] campi [OTORATUR]
            DT.Columns.Add("1-FromHour", typeof(string));           //[TABELLA ANA_ORARI] campi [TOORA1DA] [TOMIN1DA]
            DT.Columns.Add("1-ToHour", typeof(string));             //[TABELLA ANA_ORARI] campi [TOORA1_A] [TOMIN1_A]
            DT.Columns.Add("1-Duration", typeof(Int64));            //[TABELLA ANA_ORARI] campi [TOORA1_A] [TOMIN1_A] - [TOORA1DA] [TOMIN1DA]
            DT.Columns.Add("2-FromHour", typeof(string));           //[TABELLA ANA_ORARI] campi [TOORA2DA] [TOMIN2DA]
            DT.Columns.Add("2-ToHour", typeof(string));             //[TABELLA ANA_ORARI] campi [TOORA2_A] [TOMIN2_A]
            DT.Columns.Add("2-Duration", typeof(Int64));            //[TABELLA ANA_ORARI] campi [TOORA2_A] [TOMIN2_A] - [TOORA2DA] [TOMIN2DA]
            DT.Columns.Add("ASSENTE", typeof(byte));
            DT.Columns.Add("PERMESSO", typeof(byte));
            DT.Columns.Add("ECCEZIONE", typeof(byte));
            DT.Columns.Add("MaxElement", typeof(Int16));            // N. Max colonne tabella sovrapposte
            DT.Columns.Add("DayNumberTurno", typeof(Int16));

            DateTime DataStart = Convert.ToDateTime(pDtaStart);
            // The start date is rewritten as yyyy-MM-dd for the string literal in the WHERE
            // clause, which matches the SET dateformat YMD at the head of the query.
            // Convert.ToDateTime parses pDtaStart with the current culture, so the input must be
            // in a form that culture accepts.
            string TDataStart = Convert.ToDateTime(pDtaStart).ToString("yyyy-MM-dd");


            int OraMin = 0;     //Appoggio x calcolo durata turno
            string CodTurno = "";
            Int16 k = 0;        //Nr max di righe nel turno
            Int16 StartDay = 0; //Giorno di inizio turno
            Int16 ind_row2 = 0;
            Int16 kk = 0;       //Conta righe per turno
            Int16 ind_row = 0;

            try
            {
                if (pConnDB.State == ConnectionState.Closed)
                {
                    pConnDB.Open();
                }

                // Each table name is prefixed with lastAzienda. The joins link the operator's
                // shift assignments (OPER_TURN) to the shift's detail rows and each row's
                // timetable. Max_element is the highest T2ROWNUM of the assigned shift, which is
                // the number of day rows in its cycle. Only assignments whose end date is on or
                // after the start date are kept. The ORDER BY groups rows by assignment and shift
                // code in row-number order, and the day counters below rely on that order.
                string QryStringTurni = "SET dateformat YMD " +
                                        " SELECT " + lastAzienda + "OPER_TURN.OTCODOPE, " + lastAzienda + "OPER_TURN.OTCODTUR, " + lastAzienda + "OPER_TURN.OTORATUR, " +
                                        lastAzienda + "OPER_TURN.OTDAT_DA,  " + lastAzienda + "OPER_TURN.OTDAT__A, " + lastAzienda + "TAB_TURNI_DETT.T2ROWNUM, " +
                                        lastAzienda + "TAB_ORARI.TOORA1DA, " + lastAzienda + "TAB_ORARI.TOMIN1DA,  " +
                                        lastAzienda + "TAB_ORARI.TOORA1_A, " + lastAzienda + "TAB_ORARI.TOMIN1_A, " + lastAzienda + "TAB_ORARI.TOORA2DA, " +
                                        lastAzienda + "TAB_ORARI.TOMIN2DA,  " +
                                        lastAzienda + "TAB_ORARI.TOORA2_A, " + lastAzienda + "TAB_ORARI.TOMIN2_A, " + lastAzienda + "TAB_ORARI.TOFLRIPO, " +
                                        " (Select Max(T2ROWNUM) From " + lastAzienda + "TAB_TURNI_DETT Where T2CODICE = " + lastAzienda + "OPER_TURN.OTCODTUR) AS Max_element " +
                                        " FROM " + lastAzienda + "TAB_ORARI INNER JOIN (" + lastAzienda + "TAB_TURNI_DETT" +
                                        " INNER JOIN " + lastAzienda + "OPER_TURN ON " + lastAzienda + "TAB_TURNI_DETT.T2CODICE = " + lastAzienda + "OPER_TURN.OTCODTUR) " +
                                        " ON " + lastAzienda + "TAB_ORARI.TOCODICE = " + lastAzienda + "TAB_TURNI_DETT.T2CODORA " +
                                        " WHERE (" + lastAzienda + "OPER_TURN.OTCODOPE = " + pIDOperatore + " ) " +
                                        " AND (convert(datetime, " + lastAzienda + "OPER_TURN.OTDAT__A) >= '" + TDataStart + "') " +
                                        " ORDER BY " + lastAzienda + "OPER_TURN.OTDAT_DA, " + lastAzienda + "TAB_TURNI_DETT.T2CODICE," + lastAzienda + "TAB_TURNI_DETT.T2ROWNUM";

                SqlCommand cmdTurni = new SqlCommand();
                SqlDataReader rdrTurni = null;

                cmdTurni.CommandText = QryStringTurni;
                cmdTurni.Connection = pConnDB;

                using (rdrTurni = cmdTurni.ExecuteReader())
                {
                    if (rdrTurni.HasRows)
                    {
                        while (rdrTurni.Read())
                        {
                            // A row of this loop is one day of a shift assignment. Columns 3 and
                            // 14 receive values that the DataTable converts to the Int16 column
                            // type.
                            DataRow drTurni = DT.NewRow();
                            drTurni[0] = pIDOperatore;
                            drTurni[1] = Convert.ToString(rdrTurni["OTDAT_DA"]);
                            drTurni[2] = Convert.ToString(rdrTurni["OTCODTUR"]);
                            drTurni[3] = Convert.ToString(rdrTurni["T2ROWNUM"]);
                            drTurni[4] = Convert.ToInt16(rdrTurni["OTORATUR"]);
                            // N. Max colonne tabella sovrapposte agli eventi
                            drTurni[14] = (int)rdrTurni["Max_element"];

                            // The cycle counters reset only when the shift code differs from the
                            // previous row's. k takes the cycle length and StartDay takes the
                            // cycle row on which the assignment starts (OTORATUR).
                            if (CodTurno != (string)drTurni[2])
                            {
                                ind_row = 1;

                                // N. Max Element tabella di appoggio sovrapposizione anche multipla
                                k = (Int16)drTurni[14];
                                kk = 0;
                                ind_row2 = 0;
                                StartDay = (Int16)drTurni[4];
                            }

                            // This rotates the cycle so that row StartDay becomes day 1 and the
                            // rows before it wrap to the end. Example with k=7 and StartDay=3: row
                            // 1 gives 7-(3-2)+0=6, row 2 gives 7-1+1=7, row 3 gives 3-2=1, row 4
                            // gives 2, and so on up to row 7, which gives 5.
                            if (StartDay > ind_row)
                            {
                                ind_row2 = (Int16)(k - (StartDay - 2) + kk);
                                kk++;
                            }
                            else
                            {
                                ind_row2 = (Int16)(ind_row - kk);
                            }

                            // The rotated day number goes into DayNumberTurno, while DayNumber
                            // keeps the raw T2ROWNUM.
                            drTurni[15] = ind_row2;

                            // A timetable flagged as weekly rest produces "-1" for every time,
                            // zero durations and ASSENTE=1. The cast to byte requires TOFLRIPO to
                            // be stored as a single byte.
                            if ((byte)rdrTurni["TOFLRIPO"] == 1) //riposo settimanale
                            {
                                drTurni[5] = "-1";
                                drTurni[6] = "-1";
                                drTurni[7] = 0;
                                drTurni[8] = "-1";
                                drTurni[9] = "-1";
                                drTurni[10] = 0;
                                drTurni[11] = 1;
                                drTurni[12] = 0;
                                drTurni[13] = 0;
                            }
                            else
                            {
                                // GetOrario takes these values as minutes from midnight (it
                                // divides by 60), and the duration is worked out in the same
                                // units. Example: TOORA1DA=480, TOMIN1DA=0 and TOORA1_A=780,
                                // TOMIN1_A=30 give "08:00", "13:30" and a duration of 810-480=330.
                                if ((int)rdrTurni["TOORA1DA"] > 0)
                                {
                                    drTurni[5] = GetOrario((int)rdrTurni["TOORA1DA"], (int)rdrTurni["TOMIN1DA"]);
                                    OraMin = (int)rdrTurni["TOORA1DA"] + (int)rdrTurni["TOMIN1DA"];
                                }
                                else
                                {
                                    drTurni[5] = "0";
                                    OraMin = 0;
                                }

                                // OraMin still holds the start total here, so subtracting it from
                                // the end total gives the first segment's length.
                                if ((int)rdrTurni["TOORA1_A"] > 0)
                                {
                                    drTurni[6] = GetOrario((int)rdrTurni["TOORA1_A"], (int)rdrTurni["TOMIN1_A"]);
                                    OraMin = ((int)rdrTurni["TOORA1_A"] + (int)rdrTurni["TOMIN1_A"]) - OraMin;
                                }
                                else
                                {
                                    drTurni[6] = "0";
                                    OraMin = 0 - OraMin;
                                }

                                drTurni[7] = OraMin;

                                // OraMin is reset so the second segment's length is worked out
                                // without the first segment's values.
                                OraMin = 0;
                                if ((int)rdrTurni["TOORA2DA"] > 0)
                                {
                                    drTurni[8] = GetOrario((int)rdrTurni["TOORA2DA"], (int)rdrTurni["TOMIN2DA"]);
                                    OraMin = (int)rdrTurni["TOORA2DA"] + (int)rdrTurni["TOMIN2DA"];
                                }
                                else
                                {
                                    drTurni[8] = "0";
                                    OraMin = 0;
                                }

                                if ((int)rdrTurni["TOORA2_A"] > 0)
                                {
                                    drTurni[9] = GetOrario((int)rdrTurni["TOORA2_A"], (int)rdrTurni["TOMIN2_A"]);
                                    OraMin = ((int)rdrTurni["TOORA2_A"] + (int)rdrTurni["TOMIN2_A"]) - OraMin;
                                }
                                else
                                {
                                    drTurni[9] = "0";
                                    OraMin = 0 - OraMin;
                                }
                                drTurni[10] = OraMin;
                                // A working day is never marked absent, on leave or as an
                                // exception here; columns 11 to 13 stay 0.
                                drTurni[11] = 0;
                                drTurni[12] = 0;
                                drTurni[13] = 0;
                            }

                            DT.Rows.Add(drTurni);
                            OraMin = 0;
                            ind_row++;
                            // The current code is remembered so that the next row can tell whether
                            // a new shift starts.
                            CodTurno = (string)drTurni[2];
                        }
                    }
                }

                rdrTurni.Close();
                cmdTurni.Dispose();
                // The connection is closed here only when no exception occurs; the catch below
                // does not close it.
                pConnDB.Close();

            }
            catch (Exception ex)
            {
                String.Concat("errore: ", ex.Message);
                // The exception is logged and not rethrown, so the caller receives whatever rows
                // were added before the failure.
                Log.Write(ex, false, true, "ERRORE: (GetPlanning Turno Operatori - Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return DT;

        }

        /* converte valore numerico Ora o minuti in stringa HH:mm*/
        public string GetOrario(int pOra, int pMinuti)
        {
            string SHrs = "";

            int hrs = pOra / 60;
            hrs = hrs == 24 ? 0 : hrs;

            SHrs = Convert.ToString(hrs);
            // A zero minutes part is written as "00" so that the string has a minutes field the
            // parser can read.
            SHrs += ":" + (pMinuti == 0 ? "00" : Convert.ToString(pMinuti));
            SHrs = string.Format("{00:HH:mm}", Convert.ToDateTime(SHrs));

            return SHrs;
        }

        /// <summary>
        /// Entry point for one sync table. It stores pDtaSyncro in LastSyncroDatetime and then
        /// dispatches to one of four readers. _dt stays null only if the dispatch itself throws,
        /// because each reader catches its own errors.
        /// </summary>
        public DataTable GetDataForJson(string pNomeOrigine, string pDtaSyncro, string pSearchForCustomer = "", int pSearchID = 0)
        {
            DataTable _dt = null;

            LastSyncroDatetime = pDtaSyncro;

            try
            {
                // Per-table sync data is read only when MOD_OFFICE is not "T" and the table is not
                // COMPANY. Every other case, including any table while MOD_OFFICE is "T", goes to
                // the company readers.
                if (MOD_OFFICE != "T" && pNomeOrigine != "COMPANY")
                {
                    // TypeDB "0" selects the OleDb local connection; any other value selects the
                    // SQL Server connection.
                    _dt = TypeDB == "0" ? GetDataForSyncro(accessoDatabase.m_ConnectionLocal, pNomeOrigine, LastSyncroDatetime, pSearchForCustomer, pSearchID) :
                                GetDataForSyncro_SQL(accessoDatabase.m_ConnectionSQL, pNomeOrigine, LastSyncroDatetime, pSearchForCustomer, pSearchID);
                }
                else
                {
                    _dt = TypeDB == "0" ? GetDataForSyncroCompany(accessoDatabase.m_ConnectionLocal, pNomeOrigine) :
                            GetDataForSyncroCompany_SQL(accessoDatabase.m_ConnectionSQL, pNomeOrigine);
                }

            }
            catch (Exception ex)
            {
                string _errore = string.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (GetDataForJson Proc.) - Errore in estrazione dati", "< SYNCRO ERRORE >");
            }

            return _dt;
        }

        /// <summary>
        /// Loads one sync table from SQL Server, filtered from pDateSyncro on, and adds hex colour
        /// strings for the tables that have a colour column. It returns an empty table when the
        /// MOD_OFFICE and table-name pairing does not match, when the query returns no rows, or
        /// when an error occurs before Load.
        /// </summary>
        public static DataTable GetDataForSyncro_SQL(SqlConnection pConnDb, string pDTName, string pDateSyncro, string pSearchCustomer, int pSearchID = 0)
        {
            DataTable _dt = new DataTable(pDTName);
            try
            {
                // Gestione richieste Dati per vecchio Office (INFO e STATS) o per quello nuovo (COMPANY)
                if ((MOD_OFFICE != "T" && pDTName == "COMPANY") || (MOD_OFFICE == "T" && pDTName != "COMPANY")) { return _dt; }

                if (pConnDb.State == ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                /*query di base che filtra le tabelle per data ultimo aggiornamento */
                LastCalendarSyncro = pDateSyncro;
                // The "1" tells GetSQLQueryString to build the query for SQL Server; the OleDb
                // reader passes "0". The search customer and ID are passed through unchanged.
                string _qry = accessoDatabase.GetSQLQueryString(pDTName, lastAzienda, LastCalendarSyncro, "1", 7, pSearchCustomer, pSearchID);

                //Calcolo del colore RGB
                //Converto i colori per le agende in numeri esadecimali per Json
                String SCol1 = "";
                String SCol2 = "";
                String SSql = String.Empty;
                // Only OPERATORI and RISORSE name colour columns. For every other table SCol1
                // stays empty and the colour pass below is skipped.
                switch (pDTName)
                {
                    case "OPERATORI":
                        SCol1 = "int_color";
                        SCol2 = "hex_color";
                        break;
                    case "RISORSE":
                        SCol1 = "int_color";
                        SCol2 = "hex_color";
                        break;
                }

                SqlCommand cmd = new SqlCommand(_qry, pConnDb);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        // Load takes the table's schema from the reader, so the int_color and
                        // hex_color columns must come from the query itself.
                        _dt.Load(reader);

                        //Conversione colori solo per le tabelle che hanno il campo colore
                        if (!string.IsNullOrEmpty(SCol1.ToString()))
                        {
                            // Columns loaded from a reader may come in read-only, so they are
                            // unlocked before hex_color is rewritten.
                            foreach (DataColumn C2 in _dt.Columns) { C2.ReadOnly = false; }

                            // hex_color is widened to 50 characters so the converted string fits
                            // whatever length the loaded schema gave the column.
                            _dt.Columns[SCol2].MaxLength = 50;
                            foreach (DataRow R2 in _dt.Rows)
                            {
                                R2[SCol2] = string.Format("0x{0:X}", R2[SCol1]);

                                // Convert.ToInt32 throws on a DBNull colour. The catch then logs
                                // the error and the table returns with the rows already converted.
                                int LColor = Convert.ToInt32(R2[SCol1]);
                                R2[SCol2] = UtilityFunc.ConvertColorToHEX(LColor);
                            }
                        }
                    }
                    reader.Close();
                }
                cmd.Dispose();
                pConnDb.Close();

                if (_dt.Rows.Count > 0)
                {
                    // The row count is logged only for non-empty tables.
                    Log.Write(null, false, false, " - DT dati - [ " + pDTName + " (n." + _dt.Rows.Count.ToString() + ") ]", "< SYNCRO >");
                }

            }
            catch (Exception ex)
            {
                string _errore = String.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (GetDataForSyncro Proc.) - Errore in estrazione dati", "< SYNCRO ERRORE >");
            }

            return _dt;
        }

        /// <summary>
        /// OleDb twin of GetDataForSyncro_SQL: the same pairing guard, the query built with the "0"
        /// flag, and the same colour conversion, except that hex_color keeps the length the loaded
        /// schema gave it.
        /// </summary>
        public static DataTable GetDataForSyncro(OleDbConnection pConnDb, string pDTName, string pDateSyncro, string pSearchCustomer, int pSearchID = 0)
        {
            DataTable _dt = new DataTable(pDTName);
            try
            {
                // Gestione richieste Dati per vecchio Office (INFO e STATS) o per quello nuovo (COMPANY)
                if ((MOD_OFFICE != "T" && pDTName == "COMPANY") || (MOD_OFFICE == "T" && pDTName != "COMPANY")) { return _dt; }

                if (pConnDb.State == ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                /*query di base che filtra le tabelle per data ultimo aggiornamento */
                LastCalendarSyncro =pDateSyncro;
                // The "0" tells GetSQLQueryString to build the query for the OleDb database.
                string _qry = accessoDatabase.GetSQLQueryString(pDTName, lastAzienda, LastCalendarSyncro, "0", 7, pSearchCustomer, pSearchID);

                //Calcolo del colore RGB
                //Converto i colori per le agende in numeri esadecimali per Json
                String SCol1 = "";
                String SCol2 = "";
                String SSql = String.Empty;
                switch (pDTName)
                {
                    case "OPERATORI":
                        SCol1 = "int_color";
                        SCol2 = "hex_color";
                        break;
                    case "RISORSE":
                        SCol1 = "int_color";
                        SCol2 = "hex_color";
                        break;
                }

                OleDbCommand cmd = new OleDbCommand(_qry, pConnDb);
                using (OleDbDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        _dt.Load(reader);

						if (!string.IsNullOrEmpty(SCol1.ToString()))
                        {
                           foreach (DataColumn C2 in _dt.Columns) { C2.ReadOnly = false; }


                            foreach (DataRow R2 in _dt.Rows)
                            {
                                //Converto il colore da Formato Numerico a Hex decimale
                                int LColor = Convert.ToInt32(R2[SCol1]);
                                R2[SCol2] = UtilityFunc.ConvertColorToHEX(LColor);
                            }
                        }
                    }
                    reader.Close();
                }
                cmd.Dispose();
                pConnDb.Close();

                if (_dt.Rows.Count > 0)
                {
                    Log.Write(null, false, false, " - DT dati - [ " + pDTName + " (n." + _dt.Rows.Count.ToString() + ") ]", "< SYNCRO >");
                }

            }

            catch (Exception ex)
            {
                string _errore = String.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (GetDataForSyncro Proc.) - Errore in estrazione dati", "< SYNCRO ERRORE >");
            }

            return _dt;
        }

        /// <summary>
        /// Loads the COMPANY-style table through OleDb with no customer filter. It records today's
        /// date as LastCalendarSyncro and passes that date to the query builder instead of a
        /// caller-supplied date.
        /// </summary>
        public static DataTable GetDataForSyncroCompany(OleDbConnection pConnDb, string pDTName)
        {
            DataTable _dt = new DataTable(pDTName);

            try
            {
                if (pConnDb.State == ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                /*query di base che filtra le tabelle per data ultimo aggiornamento */
                LastCalendarSyncro = DateTime.Now.ToString("yyyy-MM-dd");

                // The search customer is empty and the search ID is 0, so every row that the built
                // query selects is returned.
                OleDbCommand cmd = new OleDbCommand(accessoDatabase.GetSQLQueryString(pDTName, lastAzienda, LastCalendarSyncro, "0", 7, "", 0), pConnDb);
                using (OleDbDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        _dt.Load(reader);
                    }

                    reader.Close();
                }

                cmd.Dispose();
                pConnDb.Close();

            }

            catch (Exception ex)
            {
                string _errore = String.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (GetDataForSyncro (Company) Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return _dt;
        }

        /// <summary>
        /// SQL Server twin of GetDataForSyncroCompany; it also uses today's date and no search
        /// filter.
        /// </summary>
        public static DataTable GetDataForSyncroCompany_SQL(SqlConnection pConnDb, string pDTName)
        {
            DataTable _dt = new DataTable(pDTName);

            try
            {
                if (pConnDb.State == ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                /*query di base che filtra le tabelle per data ultimo aggiornamento */
                LastCalendarSyncro = DateTime.Now.ToString("yyyy-MM-dd");

                // The "1" selects the SQL Server form of the query, as in GetDataForSyncro_SQL.
                SqlCommand cmd = new SqlCommand(accessoDatabase.GetSQLQueryString(pDTName, lastAzienda, LastCalendarSyncro, "1", 7, "", 0), pConnDb);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        _dt.Load(reader);
                    }

                    reader.Close();
                }

                cmd.Dispose();
                pConnDb.Close();

            }

            catch (Exception ex)
            {
                string _errore = String.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (GetDataForSyncro (Company) Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return _dt;
        }

        #region metodi aggiuntivi Application WEB
        /// <summary>
        /// Any non-zero AZATTHIDE value for the current company counts as true. A missing company
        /// or a read error gives 0, which makes this return false.
        /// </summary>
        public bool VerifyVisibleEvents()
        {
            byte _val_res = TypeDB == "0" ? IsVisibleEvents(accessoDatabase.m_ConnectionLocal, lastAzienda) : IsVisibleEvents_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda);

            if (_val_res != 0) { return true; } else { return false; }
        }

        /// <summary>
        /// Reads the AZATTHIDE flag for company pCodAz. If several rows match, the last one read
        /// wins; no rows or an error give 0.
        /// </summary>
        public static byte IsVisibleEvents(OleDbConnection pConnDb, string pCodAz)
        {
            byte _res = 0;
            try
            {

                string _qry = "Select AZATTHIDE from ANA_AZIENDE where [AZCODAZI]=?";
                OleDbCommand cmd = new OleDbCommand(_qry, pConnDb);
                // OleDb binds parameters by position, so the "?" name is only a label. A null code
                // is sent as an empty string.
                cmd.Parameters.AddWithValue("?", pCodAz ?? string.Empty);

                //Apro ovunque la connessione in quanto genera ERRORE quando si apre il piano
                //	turni settimanali
                //
                if (pConnDb.State == ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                using (OleDbDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            // Convert.ToByte throws on DBNull or on a value above 255. The catch
                            // below then returns 0.
                            _res = Convert.ToByte(reader["AZATTHIDE"]);
                        }
                    }

                    reader.Close();
                }
                cmd.Dispose();
                pConnDb.Close();

            }

            catch (Exception ex)
            {
                string _errore = String.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (IsVisibleEvents) - Accesso Dati Azienda-Primo", "ERRORE");
                return 0;
            }

            return _res;
        }

        public static byte IsVisibleEvents_SQL(SqlConnection pConnDb, string pCodAz)
        {
            byte _res = 0;
            try
            {

                string _qry = "Select AZATTHIDE from ANA_AZIENDE where [AZCODAZI]=@pCodAz";
                SqlCommand cmd = new SqlCommand(_qry, pConnDb);
                cmd.Parameters.AddWithValue("@pCodAz", pCodAz ?? string.Empty);

                //Apro ovunque la connessione in quanto genera ERRORE quando si apre il piano
                //	turni settimanali
                //
                if (pConnDb.State == ConnectionState.Closed)
                {
                    pConnDb.Open();
                }

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            _res = Convert.ToByte(reader["AZATTHIDE"]);
                        }
                    }

                    reader.Close();
                }
                cmd.Dispose();
                pConnDb.Close();
            }

            catch (Exception ex)
            {
                string _errore = String.Concat("errore: ", ex.Message);
                Log.Write(ex, false, true, "ERRORE: (IsVisibleEvents) - Accesso Dati Azienda-Primo", "ERRORE");
                return 0;
            }

            return _res;
        }
        #endregion

        //Metodo per la creazione del JSON attraverso la libreria
        //Newtonsoft.Json

        public string DataTableToJSONWithJSONNet(DataTable pTable)
        {
            string _json = string.Empty;
            String _result = String.Empty;
            try
            {
                Log.Write(null, false, false, " START - Crea - [ " + pTable.TableName + " ]", "< JSON >");

                //Se non è la vecchia versione di Office allora trasformo la DataTable in Json come
                //di consueto
                if (MOD_OFFICE != "T" || pTable.TableName != "COMPANY")
                {
                    // Newtonsoft writes the DataTable as an array of row objects.
                    // TypeNameHandling.Objects adds "$type" entries to the objects it writes, and
                    // loop handling is set to ignore self-references.
                    _json = JsonConvert.SerializeObject(pTable, Newtonsoft.Json.Formatting.Indented, new
                        JsonSerializerSettings
                    {
                        TypeNameHandling = TypeNameHandling.Objects,
                        ReferenceLoopHandling = ReferenceLoopHandling.Ignore
                    });

                    // The array is wrapped as { "COMPANY" : "<IDAzienda>", "DIVISION"
                    // :"<IDDIVISIONE>", "<TableName>" :[...]  }. The company and division values
                    // are inserted as quoted strings without escaping.
                    _result = "{  \"COMPANY\" : \"" + DatiAzienda.IDAzienda + "\",";
                    _result += " \"DIVISION\" :\"" + IDDIVISIONE + "\", ";
                    _json = _result + " \"" + pTable.TableName + "\" :" + _json;
                    _json = _json + "  }";
                }
                else
                {
                    DateTime? _licence_start_date = null;
                    DateTime? _licence_end_date = null;
                    String _licence_start_date_string = "";
                    String _licence_end_date_string = "";

                    //attraverso il seguente foreach
                    //creo il json per ogni riga
                    StringBuilder sb = new StringBuilder(@"{");
                    string sepForeach = "";
                    foreach (DataRow row in pTable.Rows)
                    {
                        // The licence dates are taken by position: the last column is the end date
                        // and the one before it is the start date. A non-null value that is not a
                        // DateTime makes the cast throw, and the method then returns "ERR".
                        for (int i = 0; i < pTable.Columns.Count; i++)
                        {
                            if (i == pTable.Columns.Count - 1)
                            {
                                //memorizzo la data di scadenza della licenza
                                _licence_end_date = row.ItemArray[i] != System.DBNull.Value ? (DateTime?)row.ItemArray[i] : null;
                            }
                            else if (i == pTable.Columns.Count - 2)
                            {
                                //memorizzo la data di inizio della licenza
                                _licence_start_date = row.ItemArray[i] != System.DBNull.Value ? (DateTime?)row.ItemArray[i] : null;
                            }
                        }

                        // A missing date is written as the quoted string "null", not as a JSON
                        // null; a present one is written as dd/MM/yyyy.
                        _licence_start_date_string = _licence_start_date == null ? "null" : ((DateTime)_licence_start_date).ToString("dd/MM/yyyy");
                        _licence_end_date_string = _licence_end_date == null ? "null" : ((DateTime)_licence_end_date).ToString("dd/MM/yyyy");

                        //inserisco le informazioni riguardante la data di scadenza licenza
                        sb.Append(@"").Append(@"""licence""").Append(@":")
                          .Append(@"{")
                          .Append(@"""start_date""")
                          .Append(@":")
                          .Append(@"""" + _licence_start_date_string + @"""");
                        sb.Append(@",");
                        sb.Append(@"""end_date""")
                         .Append(@":")
                         .Append(@"""" + _licence_end_date_string + @"""");
                        sb.Append(@"},")
                          .AppendLine();

                        // The row's fields go under "data", built by FromDataRow with the
                        // "company" filter.
                        sb.Append(@"""data""").Append(@":");
                        sb.Append(FromDataRow(row, "company"));


                        sepForeach = ",";
                        sb.Append(@"}")
                          .AppendLine();
                        sb.Append(sepForeach);
                        // The licence values are cleared so that one row's dates cannot carry over
                        // to the next.
                        _licence_start_date = null;
                        _licence_end_date = null;
                        _licence_start_date_string = "";
                        _licence_end_date_string = "";
                    }

                    // This drops the last character, which is the comma after the final row. A
                    // single row yields {"licence":{...},"data":{...}} followed by a line break.
                    // An empty table yields an empty string, because the only character, the
                    // opening brace, is removed.
                    sb.Remove(sb.Length - 1, 1);
                    _json = sb.ToString();
                }

                Log.Write(null, false, false, " END - Crea - [ " + pTable.TableName + " ]", "< JSON >");

                return _json;
            }
            catch (JsonException ex)
            {
                Log.Write(ex, false, true, "ERRORE: (ConvJSON Proc.) - JsonException", "ERRORE");
                return "ERR";
            }
            catch (Exception ex)
            {
                ex.Message.ToString();
                Log.Write(ex, false, true, "ERRORE: (ConvJSON Proc.) - Exception", "ERRORE");
                return "ERR";
            }
        }

        //metodo che prende una riga dalla DataTable e restituisce la stringa
        //sotto formato JSON, il metodo viene adoperato per creare un JSON per ogni riga presente
        //nella DataTable
        public string GetJSONFromDRow(DataRow pDRow, string pColumnValue, DataTable pDTMain, List<String> pAdditionalInfo = null)
        {
            string _json = string.Empty;
            String _result = string.Empty;
            try
            {
                Log.Write(null, false, false, " START - Crea - [ " + pDRow.Table + " ]", "< JSON >");

                if (MOD_OFFICE == "T")
                {
                    DateTime? _licence_start_date = null;
                    DateTime? _licence_end_date = null;
                    String _licence_start_date_string = "";
                    String _licence_end_date_string = "";

                    //creo il json per ogni riga
                    StringBuilder sb = new StringBuilder(@"{");
                    string sepForeach = "";

                    if (pColumnValue == "company")
                    {
                        // The loop counts pDTMain's columns but reads pDRow's values, so pDRow
                        // must have the same column layout as pDTMain. The last two columns are
                        // taken as the licence end and start dates.
                        for (int i = 0; i < pDTMain.Columns.Count; i++)
                        {
                            if (i == pDTMain.Columns.Count - 1)
                            {
                                //memorizzo la data di scadenza della licenza
                                _licence_end_date = pDRow.ItemArray[i] != System.DBNull.Value ? (DateTime?)pDRow.ItemArray[i] : null;
                            }
                            else if (i == pDTMain.Columns.Count - 2)
                            {
                                //memorizzo la data di inizio della licenza
                                _licence_start_date = pDRow.ItemArray[i] != System.DBNull.Value ? (DateTime?)pDRow.ItemArray[i] : null;
                            }
                        }

                        // As in the table version, missing dates become the quoted string "null"
                        // and present ones dd/MM/yyyy.
                        _licence_start_date_string = _licence_start_date == null ? "null" : ((DateTime)_licence_start_date).ToString("dd/MM/yyyy");
                        _licence_end_date_string = _licence_end_date == null ? "null" : ((DateTime)_licence_end_date).ToString("dd/MM/yyyy");

                        sb.Append(@"").Append(@"""licence""").Append(@":")
                         .Append(@"{")
                         .Append(@"""start_date""")
                         .Append(@":")
                         .Append(@"""" + _licence_start_date_string + @"""");
                        sb.Append(@",");
                        sb.Append(@"""end_date""")
                         .Append(@":")
                         .Append(@"""" + _licence_end_date_string + @"""");
                        sb.Append(@"},")
                          .AppendLine();
                    }

                    sb.Append(@"""info""").Append(@":");
                    if (pColumnValue == "section")
                    {
                        sb.Append(@"{")
                          .AppendLine()
                          .Append(@"""code""")
                          .Append(@":")
                          .Append(@"""PLAN1""")
                          .Append(@"}");
                    }
                    else
                    {
                        // pAdditionalInfo entries are copied verbatim into the info object by
                        // FromDataRow, so they must already be valid key:value fragments.
                        sb.Append(FromDataRow(pDRow, pColumnValue, pAdditionalInfo));
                    }

                    sepForeach = ",";
                    sb.Append(@"}")
                      .AppendLine();

                    // The comma appended here is removed again by the next Remove, so the result
                    // ends with the closing brace and a line break.
                    sb.Append(sepForeach);
                    sb.Remove(sb.Length - 1, 1);
                    _json = sb.ToString();

                    Log.Write(null, false, false, " END - Crea - [ " + pDTMain.TableName + " ]", "< JSON >");
                }

                return _json;
            }
            catch (JsonException ex)
            {
                Log.Write(ex, false, true, "ERRORE: (ConvJSON Proc.) - JsonException", "ERRORE");
                return "ERR";
            }
            catch (Exception ex)
            {
                ex.Message.ToString();
                Log.Write(ex, false, true, "ERRORE: (ConvJSON Proc.) - Exception", "ERRORE");
                return "ERR";
            }
        }

        /// <summary>
        /// Builds {"stats":{...}} followed by a line break for a "company" row when MOD_OFFICE is
        /// "T", taking only last_support_contact columns through FromDataRow's stats mode. Any
        /// other case returns an empty string.
        /// </summary>
        public string GetStatsJSONFromDataRow(DataRow pDRow, string pColumnValue)
        {
            string _json = string.Empty;
            String _result = string.Empty;
            try
            {
                if (MOD_OFFICE == "T")
                {
                    //creo il json per ogni riga
                    StringBuilder sb = new StringBuilder(@"{");
                    string sepForeach = "";

                    if (pColumnValue == "company")
                    {
                        sb.Append(@"""stats""").Append(@":");
                        sb.Append(FromDataRow(pDRow, pColumnValue, null, true));
                        sb.Append(@"}")
                          .AppendLine();

                        // sepForeach is still empty here, so this append adds nothing.
                        sb.Append(sepForeach);
                        _json = sb.ToString();
                    }
                }
                return _json;
            }
            catch (JsonException ex)
            {
                Log.Write(ex, false, true, "ERRORE: (ConvJSON-Stats Proc.) - JsonException", "ERRORE");
                return "ERR";
            }
            catch (Exception ex)
            {
                ex.Message.ToString();
                Log.Write(ex, false, true, "ERRORE: (ConvJSON-Stats Proc.) - Exception", "ERRORE");
                return "ERR";
            }
        }

        #region Converter
        //metodo per prendere la datatable e trasformarla in JSON
        public static string FromDataRow(DataRow row, string pColumnValue, List<string> pOtherInfo = null, bool pIsStats = false)
        {
            DataColumnCollection columns = row.Table.Columns;
            string sep = "";
            bool firstForm = false;
            bool secondForm = false;
            string softwareVer = "";
            StringBuilder sb = new StringBuilder("{");

            for (int i = 0; i < columns.Count; i++)
            {
                if (!pIsStats)
                {
                    // Matching is by substring, so a column is included when its name merely
                    // contains one of these fragments.
                    if ((columns[i].ColumnName.Contains(pColumnValue)) ||
                        (columns[i].ColumnName.Contains("installation")) ||
                        (columns[i].ColumnName.Contains("agenda")) ||
                        (columns[i].ColumnName.Contains("FE_status")) ||
                        (columns[i].ColumnName.Contains("FE_provider")) ||
                        (columns[i].ColumnName.Contains("tipo_contratto")))
                    {
                        if (!columns[i].ColumnName.Contains("last_support_contact"))
                        {
                            if (columns[i].ColumnName.Contains("telephone"))
                            {
                                if (!firstForm)
                                {
                                    // This first value is turned into a trimmed string before
                                    // conversion, so a DBNull first phone number comes out as ""
                                    // rather than null.
                                    sb.Append(sb.Length > 1 ? sep : "").AppendLine()
                                        .Append(@"""").Append(columns[i].ColumnName).Append(@""":")
                                        .Append(@"[")
                                        .Append(JSONValueFromDataRowObject(row[i].ToString().Trim(), columns[i].DataType));
                                    firstForm = true;
                                }
                                else
                                {
                                    sb.Append(sep).Append(JSONValueFromDataRowObject(row[i], columns[i].DataType));
                                }
                            }
                            else
                            {
                                if (firstForm && !secondForm)
                                {
                                    sb.Append(@"]");
                                    secondForm = true;
                                }

                                // A column whose name contains extra_property is written only if
                                // its name also contains FE_status or FE_provider, and it is given
                                // that fixed key. Any other extra_property column is dropped.
                                if (!columns[i].ColumnName.Contains("extra_property"))
                                {
                                    // For a version column, the converted version string is
                                    // written quoted in place of the raw value. If the conversion
                                    // returns an empty string, the raw value is written instead.
                                    if (columns[i].ColumnName.Contains("version"))
                                    {
                                        softwareVer = UtilityFunc.GetVersionSoftwareCompany(row[i].ToString());
                                    }

                                    // sb holds just "{" until the first field is added, so the
                                    // first field is written without a leading comma.
                                    if (sb.Length > 1)
                                    {
                                        sb.Append(sep).AppendLine()
                                                   .Append(@"""").Append(columns[i].ColumnName).Append(@""":")
                                        .Append((softwareVer.Length == 0) ? JSONValueFromDataRowObject(row[i], columns[i].DataType) : @"""" + softwareVer + @"""");
                                    }
                                    else
                                    {
                                        sb.AppendLine()
                                          .Append(@"""").Append(columns[i].ColumnName).Append(@""":")
                                          .Append((softwareVer.Length == 0) ? JSONValueFromDataRowObject(row[i], columns[i].DataType) : @"""" + softwareVer + @"""");
                                    }

                                }
                                else
                                {
                                    if (columns[i].ColumnName.Contains("FE_status"))
                                    {
                                        sb.Append(sep).AppendLine()
                                            .Append(@"""").Append("FE_status").Append(@"""").Append(@":")
                                            .Append(JSONValueFromDataRowObject(row[i], columns[i].DataType));
                                    }
                                    if (columns[i].ColumnName.Contains("FE_provider"))
                                    {
                                        sb.Append(sep).AppendLine()
                                            .Append(@"""").Append("FE_provider").Append(@"""").Append(@":")
                                            .Append(JSONValueFromDataRowObject(row[i], columns[i].DataType));
                                    }
                                }
                            }
                        }
                    }
                    // sep turns into a comma after the first column, whether or not that column
                    // was written; softwareVer is cleared so a version value affects only its own
                    // column.
                    sep = ",";
                    softwareVer = "";
                }
                else
                {
                    // Stats mode never sets sep, so each match is written without a leading comma.
                    // The output is valid JSON only when a single last_support_contact column
                    // matches.
                    if (columns[i].ColumnName.Contains("last_support_contact"))
                    {
                        sb.Append(sep).AppendLine()
                        .Append(@"""").Append("last_support_contact").Append(@""":")
                        .Append(JSONValueFromDataRowObject(row[i], columns[i].DataType));
                    }
                }
            }

            // This closes the telephone array when the telephone columns are the last included
            // ones.
            if (firstForm && !secondForm) { sb.Append(@"]"); secondForm = true; }

            // Extra entries are appended raw after a comma and are not escaped or quoted here.
            if (!pIsStats && pOtherInfo != null && pOtherInfo.Count > 0)
            {
                for (int i = 0; i < pOtherInfo.Count; i++)
                {
                    sb.Append(sep).AppendLine();
                    sb.Append(pOtherInfo[i].ToString().Trim());
                }
            }

            sb.Append("}");

            return sb.ToString();
        }

        // Il carattere "\" nel valore json verrebbe interpretato come carattere di escape,
        // quindi si effettua l'escape di backslash, a capo e virgolette
        private static string JSONValueFromDataRowObject(object value, Type DataType)
        {
            if (value == DBNull.Value) { return "null"; }
            // A value is written unquoted only when its column type appears in the numeric array;
            // any other type is quoted as text.
            if (Array.IndexOf(numeric, DataType) > -1) { return value.ToString(); }
            if (DataType == typeof(bool)) { return (bool)value ? "true" : "false"; }

            // Backslashes are escaped first, so the backslashes added for line breaks and quotes
            // are not doubled. The \r\n pair is turned into \n, and bare carriage returns, line
            // feeds and tabs are escaped as well.
            return "\"" + value.ToString().Trim()
                                          .Replace(@"\", @"\\")
                                          .Replace("\r\n"
                                                    , "\\n"
                                                    )
                                          .Replace("\r", "\\r")
                                          .Replace("\n", "\\n")
                                          .Replace("\t", "\\t")
                                          .Replace("\"", "\\\"") + "\"";
        }
        #endregion    
    }
}
