/*
 * Reads billing totals and operator shift plans from the company database into in-memory
 * DataTables for the calendar sync. GetDataTurni walks a table of operators and, for each row
 * whose state_active is "NO" and whose operator_id is set, calls the OleDb or SqlClient variant of
 * the plan or exception reader, chosen by PrimoParser.TypeDB, then merges each result into one
 * table. The three shift readers fill the same fourteen leading columns by position: operator,
 * date, shift code, day numbers, two time bands with durations, and the absence, permit and
 * exception flags. The plan reader adds two more columns. Every reader opens its connection if it
 * is closed, builds SQL by putting the lastAzienda prefix before each table name, and closes the
 * connection after reading. An exception raised inside a reader's try is logged, and the rows
 * built up to that point are still returned.
 */
using System.Data.OleDb;
using System;
using System.Data;
using System.Data.SqlClient;

using PRIMOSync_WebCalendar.Utils.Lib;

namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {
        #region Proprietà

        /// <summary>
        /// Returns one row per date inside a window of pDaysNumb days ending today, holding that
        /// date's summed invoiced amount and summed cashed amount. The inner UNION yields invoice
        /// totals grouped by document date, with the cashed amount set to 0. It also yields cash
        /// totals grouped by due date, with the invoiced amount set to 0. The outer query sums both
        /// per date, so a date with both kinds of amount becomes one combined row. pDaysNumb is a
        /// byte, so the window reaches back at most 255 days.
        /// </summary>
        public DataTable Get_BillHistory_SQL(SqlConnection pConnessDB, byte pDaysNumb, string pDataQuery)
        {
            // Load matches columns by name, so the query's DATAVALORE, T_FATTURATO and
            // T_INCASSATO, the names BillHistory_Procedure reads, are added beside these three.
            DataTable _dtBillHistory = new DataTable("BillHistory");
            _dtBillHistory.Clear();
            _dtBillHistory.Columns.Add("DATE_BILL", typeof(string));
            _dtBillHistory.Columns.Add("BILLED", typeof(float));
            _dtBillHistory.Columns.Add("CASHED", typeof(float));
            try
            {
                // Opens the connection only when it is closed, yet the end of the try closes it
                // even if the caller had it open on entry, so callers must not expect it to stay
                // open after a successful return.
                if (pConnessDB.State == ConnectionState.Closed) pConnessDB.Open();
                // The window always ends today: the incoming value is replaced by today's date as
                // yyyyMMdd, a form SQL Server reads as a date regardless of its language or
                // dateformat settings.
                pDataQuery = DateTime.Now.ToString("yyyyMMdd");
                // The invoice branch keeps documents with MVTIPCON 'C', MVFLVEAC 'V' and MVANNULL
                // 0 whose type has TDMOVVAL '+' or '-' or TDFATDIF 1, TDFLACCO other than 'S' and
                // TDFORVAL 0. It drops any document whose MVRIFFAD matches an existing MVSERIAL,
                // then sums detail MVVALRNT per MVDATDOC. The cash branch sums PTIMPORT per
                // PTDATSCA for PAR_TITE rows with PTFLTIPO 'S' on document types with TDFLVEAC
                // 'V'. Both branches bound the date from DateAdd(d, -pDaysNumb, today) up to
                // today; with pDaysNumb 30 that runs from 30 days before today through today.
                string
                    _sSQLTmp = "SELECT " +
                                    " TEMP_DB_TOTALI.DATAVALORE, " +
                                    " SUM(TEMP_DB_TOTALI.FATTURATO) AS T_FATTURATO, " +
                                    " SUM(TEMP_DB_TOTALI.INCASSATO) AS T_INCASSATO " +
                                    " FROM " +
                                    " (SELECT MVDATDOC as DATAVALORE, " +
                                    " SUM([" + lastAzienda + "DOC_DETT].MVVALRNT) AS FATTURATO, " +
                                    " 0 AS INCASSATO " +
                                    " FROM " +
                                    " ((( " +
                                    "  [" + lastAzienda + "DOC_MAST] INNER JOIN [" + lastAzienda + "DOC_DETT] ON [" + lastAzienda + "DOC_MAST].MVSERIAL = [" + lastAzienda + "DOC_DETT].MVSERIAL)  " +
                                    " LEFT JOIN [" + lastAzienda + "ART_ICOL] ON [" + lastAzienda + "DOC_DETT].MVCODART = [" + lastAzienda + "ART_ICOL].ARCODICE) " +
                                    " INNER JOIN [" + lastAzienda + "TIP_DOC] ON [" + lastAzienda + "DOC_MAST].MVTIPDOC = [" + lastAzienda + "TIP_DOC].TDTIPDOC)" +
                                    " WHERE ([" + lastAzienda + "DOC_MAST].MVDATDOC >= DateAdd(d, -" + pDaysNumb + ", '" + pDataQuery + "')) AND ([" + lastAzienda + "DOC_MAST].MVDATDOC <= '" + pDataQuery + "')" +
                                    " AND ([" + lastAzienda + "DOC_MAST].MVTIPCON = 'C') AND ([" + lastAzienda + "DOC_MAST].MVFLVEAC = 'V')" +
                                    " AND ([" + lastAzienda + "DOC_MAST].MVANNULL = 0) " +
                                    " AND ([" + lastAzienda + "TIP_DOC].TDMOVVAL = '+' OR [" + lastAzienda + "TIP_DOC].TDMOVVAL = '-' OR " +
                                    "    ([" + lastAzienda + "TIP_DOC].TDFATDIF=1) ) " +
                                    "   AND ([" + lastAzienda + "TIP_DOC].TDFLACCO <> 'S')" +
                                    "   AND NOT EXISTS (SELECT " +
                                    " MVSERIAL FROM [" + lastAzienda + "DOC_MAST] DOCMAST_2 WHERE [" + lastAzienda + "DOC_MAST].MVRIFFAD = DOCMAST_2.MVSERIAL)" +
                                    " AND (TDFORVAL = 0) " +
                                    " GROUP BY MVDATDOC " +
                                    " UNION " +
                                    " SELECT " + lastAzienda + "PAR_TITE.PTDATSCA as DATAVALORE, " +
                                    " 0 as FATTURATO, " +
                                    " Sum(" + lastAzienda + "PAR_TITE.PTIMPORT) AS INCASSATO " +
                                    "   FROM ((" + lastAzienda + "PAR_TITE LEFT JOIN " + lastAzienda + "DOC_MAST ON " + lastAzienda + "PAR_TITE.PTSERDOC = " + lastAzienda + "DOC_MAST.MVSERIAL) " +
                                    " LEFT JOIN " + lastAzienda + "TIP_DOC ON " + lastAzienda + "DOC_MAST.MVTIPDOC = " + lastAzienda + "TIP_DOC.TDTIPDOC) " +
                                    "   LEFT JOIN " + lastAzienda + "CONTI ON (" + lastAzienda + "PAR_TITE.PTTIPCON = " + lastAzienda + "CONTI.ANTIPCON) AND (" + lastAzienda + "PAR_TITE.PTCODCON = " + lastAzienda + "CONTI.ANCODICE)" +
                                    " WHERE (((" + lastAzienda + "TIP_DOC.TDFLVEAC)='V') AND ((" + lastAzienda + "PAR_TITE.PTFLTIPO)='S') " +
                                    " AND ((" + lastAzienda + "PAR_TITE.PTDATSCA)>=  DateAdd(d, -" + pDaysNumb + ", '" + pDataQuery + "') And (" + lastAzienda + "PAR_TITE.PTDATSCA)<='" + pDataQuery + "'))" +
                                    " GROUP BY " + lastAzienda + "PAR_TITE.PTDATSCA) AS TEMP_DB_TOTALI " +
                                    "GROUP BY TEMP_DB_TOTALI.DATAVALORE";
                SqlCommand cmdSel = new SqlCommand();
                SqlDataReader drdata = null;

                cmdSel.CommandText = _sSQLTmp;
                cmdSel.Connection = pConnessDB;
                using (drdata = cmdSel.ExecuteReader())
                {
                    // HasRows guards Load; on an empty result the table keeps only its three
                    // declared columns, so callers must check Rows.Count before reading
                    // DATAVALORE, T_FATTURATO or T_INCASSATO.
                    if (drdata.HasRows) _dtBillHistory.Load(drdata);
                }
                drdata.Close();
                cmdSel.Dispose();
                pConnessDB.Close();
            }
            catch (Exception e)
            {
                // A failure to open, query or load is logged and the table is still returned,
                // empty or partly filled, so the caller sees it the same way as a window with no
                // data.
                Log.Write(e, false, true, "ERRORE: (Get_BillHistory - Proc.) - Errore in estrazione dati", "ERRORE");
            }
            return _dtBillHistory;
        }

        /// <summary>
        /// Builds one table of shift plans, or of shift exceptions when pExtractException is true,
        /// covering every row of pDTOrigine whose state_active is "NO" and whose operator_id is
        /// non-empty, starting from today. A TypeDB of "0" selects the OleDb readers on
        /// m_ConnectionLocal; any other value selects the SqlClient readers on m_ConnectionSQL.
        /// </summary>
        public DataTable GetDataTurni(DataTable pDTOrigine, bool pExtractException = false)
        {
            // The result starts with no columns and takes its schema from the first non-empty
            // per-operator table that Merge brings in, so when no operator yields rows it is
            // returned without any columns.
            DataTable _dtturni = new DataTable(!pExtractException ? "TURNI" : "EXCEP_TURNI");
            DataTable _dttmpturni = new DataTable();
            // Today's date as yyyy-MM-dd is the start date passed to every reader; the SqlClient
            // readers reparse it, while the OleDb readers place its text into the Access date
            // literal.
            string _todaydata = DateTime.Now.ToString("yyyy-MM-dd");
            try
            {
                // When MOD_OFFICE is "T" no reader runs, and the empty, column-less table is
                // returned.
                if (PrimoParser.MOD_OFFICE != "T")
                {
                    foreach (DataRow _item in pDTOrigine.Rows)
                    {
                        // ToString on DBNull gives an empty string, so a null operator_id is
                        // skipped like an empty one. A non-numeric id makes Convert.ToInt32 throw,
                        // which ends the loop, and only the operators merged so far are returned.
                        if (_item["state_active"].ToString() == "NO" && _item["operator_id"].ToString() != "")
                        {
                            if (!pExtractException)
                                _dttmpturni = (PrimoParser.TypeDB == "0") ?
                                                    GetPlanTurni(PrimoParser.accessoDatabase.m_ConnectionLocal, Convert.ToInt32(_item["operator_id"]), _todaydata) :
                                                    GetPlanTurni_SQL(PrimoParser.accessoDatabase.m_ConnectionSQL, Convert.ToInt32(_item["operator_id"]), _todaydata);
                            else
                                _dttmpturni = (PrimoParser.TypeDB == "0") ?
                                                    GetPlanExcepTurni(PrimoParser.accessoDatabase.m_ConnectionLocal, Convert.ToInt32(_item["operator_id"]), _todaydata) :
                                                    GetPlanExcepTurni_SQL(PrimoParser.accessoDatabase.m_ConnectionSQL, Convert.ToInt32(_item["operator_id"]), _todaydata);
                            // Merge copies the rows into _dtturni, so clearing the per-operator
                            // table afterwards leaves the merged rows intact; neither table has a
                            // primary key, so rows are appended rather than matched.
                            if (_dttmpturni.Rows.Count > 0) _dtturni.Merge(_dttmpturni);
                            _dttmpturni.Clear();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Exceptions that escape a reader, such as a date conversion done outside that
                // reader's try, are caught and logged here.
                Log.Write(e, false, true, "ERRORE: (GetDataTurni Proc.) - Errore in estrazione dati", "< SYNCRO TURNI - ERRORE >");
            }
            return _dtturni;
        }

        // funzione per estrarre le eccezioni turno
        public DataTable GetPlanExcepTurni(OleDbConnection pConnessDB, int pIDOperatore, string pDtaStart)
        {
            // Returns one row per shift variation or permit of the operator dated on or after
            // pDtaStart, in the shared fourteen-column layout. The shift code and day-number
            // columns are filled with "" and 0, and ECCEZIONE is always 1.
            DataTable _dturnioperatore = new DataTable("ECCEZIONITURNI");
            _dturnioperatore.Clear();
            _dturnioperatore.Columns.Add("IDOPERATORE", typeof(int));
            _dturnioperatore.Columns.Add("FromDayDate", typeof(string));
            _dturnioperatore.Columns.Add("IDTurno", typeof(string));
            _dturnioperatore.Columns.Add("DayNumber", typeof(string));
            _dturnioperatore.Columns.Add("StartDayNumber", typeof(int));
            _dturnioperatore.Columns.Add("1-FromHour", typeof(string));
            _dturnioperatore.Columns.Add("1-ToHour", typeof(string));
            _dturnioperatore.Columns.Add("1-Duration", typeof(Int64));
            _dturnioperatore.Columns.Add("2-FromHour", typeof(string));
            _dturnioperatore.Columns.Add("2-ToHour", typeof(string));
            _dturnioperatore.Columns.Add("2-Duration", typeof(Int64));
            _dturnioperatore.Columns.Add("ASSENTE", typeof(byte));
            _dturnioperatore.Columns.Add("PERMESSO", typeof(byte));
            _dturnioperatore.Columns.Add("ECCEZIONE", typeof(byte));

            // variabile per la trasformazione delle date
            Convert.ToDateTime(pDtaStart);
            // An unparsable pDtaStart makes the conversion on the line above throw, and since that
            // line sits outside the try, the exception reaches the caller instead of this catch.
            // string.Format with a format string holding no placeholders returns it unchanged, so
            // the #...# literal carries pDtaStart exactly as passed.
            string _dtastring = string.Format(pDtaStart, "MM/dd/yyyy");

            // _durata carries a band's start sum into its end calculation and is zeroed between
            // bands and between rows.
            int _durata = 0;

            try
            {
                if (pConnessDB.State == ConnectionState.Closed) pConnessDB.Open();
                // Shift variations from TAB_VARTUR provide two time bands and the FLRIPO flag,
                // with PERMESSO fixed to 0; each column alias matches the permit branch so the
                // UNION lines up by position.
                string _sSQLTmp = "(SELECT " + lastAzienda + "TAB_VARTUR.VTCODOPE AS CODOPE, " + lastAzienda + "TAB_VARTUR.VTDATVAR AS DATVAR, " + lastAzienda + "TAB_VARTUR.VTORA1DA AS ORA1DA,  " +
                                                "" + lastAzienda + "TAB_VARTUR.VTMIN1DA AS MIN1DA, " + lastAzienda + "TAB_VARTUR.VTORA1_A AS ORA1_A, " + lastAzienda + "TAB_VARTUR.VTMIN1_A AS MIN1_A,  " +
                                                "" + lastAzienda + "TAB_VARTUR.VTORA2DA AS ORA2DA, " + lastAzienda + "TAB_VARTUR.VTMIN2DA AS MIN2DA, " + lastAzienda + "TAB_VARTUR.VTORA2_A AS ORA2_A,  " +
                                                "" + lastAzienda + "TAB_VARTUR.VTMIN2_A AS MIN2_A, " + lastAzienda + "TAB_VARTUR.VTFLRIPO AS FLRIPO, 0 AS PERMESSO  " +
                                                " FROM " + lastAzienda + "TAB_VARTUR  " +
                                                " WHERE (" + lastAzienda + "TAB_VARTUR.VTCODOPE = " + pIDOperatore + ") AND (" + lastAzienda + "TAB_VARTUR.VTDATVAR >= #" + _dtastring + "# )  ORDER BY " + lastAzienda + "TAB_VARTUR.VTDATVAR ) ";
                // Permits from TAB_PERME provide a single band, with the second band and FLRIPO as
                // literal 0 and PERMESSO as 1, which the mapping below uses to tell the two
                // sources apart.
                _sSQLTmp = _sSQLTmp + " UNION " + " (SELECT " + lastAzienda + "TAB_PERME.TPCODOPE AS CODOPE, " + lastAzienda + "TAB_PERME.TPDATPER AS DATVAR,  " +
                                                "" + lastAzienda + "TAB_PERME.TPORA_DA AS ORA1DA, " + lastAzienda + "TAB_PERME.TPMIN_DA AS MIN1DA, " + lastAzienda + "TAB_PERME.TPORA__A AS ORA1_A,  " +
                                                "" + lastAzienda + "TAB_PERME.TPMIN__A AS MIN1_A, 0 AS ORA2DA, 0 AS MIN2DA, 0 AS ORA2_A, 0 AS MIN2_A,  " +
                                                "0 AS FLRIPO, 1 AS PERMESSO FROM " + lastAzienda + "TAB_PERME  WHERE (" + lastAzienda + "TAB_PERME.TPCODOPE = " + pIDOperatore + ") AND (" + lastAzienda + "TAB_PERME.TPDATPER >= # " + _dtastring + "#)) ";

                OleDbCommand cmdSel = new OleDbCommand();
                OleDbDataReader drdata = null;

                cmdSel.CommandText = _sSQLTmp;
                cmdSel.Connection = pConnessDB;
                using (drdata = cmdSel.ExecuteReader())
                {
                    if (drdata.HasRows)
                    {
                        while (drdata.Read())
                        {
                            // Each (int) unboxing below requires the provider to return that
                            // column as Int32; any other numeric type throws InvalidCastException,
                            // which stops the loop and lands in the catch.
                            DataRow _dtroww = _dturnioperatore.NewRow();
                            _dtroww[0] = pIDOperatore;
                            _dtroww[1] = Convert.ToString(drdata["DATVAR"]);
                            _dtroww[2] = "";
                            _dtroww[3] = "";
                            _dtroww[4] = 0;
                            // FLRIPO 1 marks the whole day as absent: both bands become "-1" with
                            // zero duration and ASSENTE is 1. Only variation rows can reach this
                            // branch, since permits carry FLRIPO 0.
                            if ((int)drdata["FLRIPO"] == 1)
                            {
                                _dtroww[5] = "-1";
                                _dtroww[6] = "-1";
                                _dtroww[7] = 0;
                                _dtroww[8] = "-1";
                                _dtroww[9] = "-1";
                                _dtroww[10] = 0;
                                _dtroww[11] = 1; // assenza
                                _dtroww[12] = Convert.ToByte(drdata["PERMESSO"]);
                                _dtroww[13] = 1; // eccezioni
                            }
                            else
                            {
                                // An hour of 0 counts as no time: the column gets 0, which the
                                // string column stores as "0", and the start sum is 0, so a band
                                // starting at midnight is recorded as unset.
                                if ((int)drdata["ORA1DA"] > 0)
                                {
                                    _dtroww[5] = GetOrario((int)drdata["ORA1DA"], (int)drdata["MIN1DA"]);
                                    _durata = (int)drdata["ORA1DA"] + (int)drdata["MIN1DA"];
                                }
                                else
                                {
                                    _dtroww[5] = 0;
                                    _durata = 0;
                                }
                                if ((int)drdata["ORA1_A"] > 0)
                                {
                                    _dtroww[6] = GetOrario((int)drdata["ORA1_A"], (int)drdata["MIN1_A"]);
                                    // The duration is the end hour plus end minute minus the start
                                    // hour plus start minute; when the end hour is 0, it is the
                                    // negated start sum.
                                    _durata = (int)drdata["ORA1_A"] + (int)drdata["MIN1_A"] - _durata;
                                }
                                else
                                {
                                    _dtroww[6] = 0;
                                    _durata = (0 - _durata);
                                }
                                _dtroww[7] = _durata;
                                // Zeroed so the second band's arithmetic does not start from the
                                // first band's duration.
                                _durata = 0;
                                // Permits have a single band, so their second band is written as
                                // "-1" with zero duration instead of being computed.
                                if ((int)drdata["PERMESSO"] == 0)
                                {
                                    if ((int)drdata["ORA2DA"] > 0)
                                    {
                                        _dtroww[8] = GetOrario((int)drdata["ORA2DA"], (int)drdata["MIN2DA"]);
                                        _durata = (int)drdata["ORA2DA"] + (int)drdata["MIN2DA"];
                                    }
                                    else
                                    {
                                        _dtroww[8] = 0;
                                        _durata = 0;
                                    }

                                    if ((int)drdata["ORA2_A"] > 0)
                                    {
                                        _dtroww[9] = GetOrario((int)drdata["ORA2_A"], (int)drdata["MIN2_A"]);
                                        _durata = (int)drdata["ORA2_A"] + (int)drdata["MIN2_A"] - _durata;
                                    }
                                    else
                                    {
                                        _dtroww[9] = 0;
                                        _durata = (0 - _durata);
                                    }
                                    _dtroww[10] = _durata;

                                    _dtroww[11] = 0;
                                }
                                else
                                {
                                    _dtroww[8] = "-1";
                                    _dtroww[9] = "-1";
                                    _dtroww[10] = 0;
                                    // FLRIPO is not 1 on this branch, so ASSENTE takes its value,
                                    // which is 0 for the permit rows the query produces.
                                    _dtroww[11] = Convert.ToByte(drdata["FLRIPO"]);
                                }
                                _dtroww[12] = Convert.ToByte(drdata["PERMESSO"]);
                                _dtroww[13] = 1; // eccezioni
                            }

                            _dturnioperatore.Rows.Add(_dtroww);
                            _durata = 0;
                        }
                    }
                }
                drdata.Close();
                cmdSel.Dispose();
                pConnessDB.Close();
            }
            catch (Exception e)
            {
                // Errors during open, query or row mapping are logged, and the rows added before
                // the failure are still returned.
                Log.Write(e, false, true, "ERRORE: (GetPlanning - Eccezioni Turno Operatori - Proc.) - Errore in estrazione dati", "ERRORE");
            }
            return _dturnioperatore;
        }

        // funzione per estrarre le eccezioni turno SQL
        public DataTable GetPlanExcepTurni_SQL(SqlConnection pConnessDB, int pIDOperatore, string pDtaStart)
        {
            // Maps rows exactly like the OleDb exception reader, but queries SQL Server; the
            // differences lie in how the start date is formatted and compared.
            DataTable _dturnioperatore = new DataTable("ECCEZIONITURNI");
            _dturnioperatore.Clear();
            _dturnioperatore.Columns.Add("IDOPERATORE", typeof(int));
            _dturnioperatore.Columns.Add("FromDayDate", typeof(string));
            _dturnioperatore.Columns.Add("IDTurno", typeof(string));
            _dturnioperatore.Columns.Add("DayNumber", typeof(string));
            _dturnioperatore.Columns.Add("StartDayNumber", typeof(int));
            _dturnioperatore.Columns.Add("1-FromHour", typeof(string));
            _dturnioperatore.Columns.Add("1-ToHour", typeof(string));
            _dturnioperatore.Columns.Add("1-Duration", typeof(Int64));
            _dturnioperatore.Columns.Add("2-FromHour", typeof(string));
            _dturnioperatore.Columns.Add("2-ToHour", typeof(string));
            _dturnioperatore.Columns.Add("2-Duration", typeof(Int64));
            _dturnioperatore.Columns.Add("ASSENTE", typeof(byte));
            _dturnioperatore.Columns.Add("PERMESSO", typeof(byte));
            _dturnioperatore.Columns.Add("ECCEZIONE", typeof(byte));

            // variabile per la trasformazione delle date
            Convert.ToDateTime(pDtaStart);
            // Here pDtaStart is parsed with the current culture and re-emitted as yyyy-MM-dd. An
            // unparsable value throws to the caller, because this parse and the one above sit
            // outside the try.
            string _dtastring = Convert.ToDateTime(pDtaStart).ToString("yyyy-MM-dd");

            int _durata = 0;

            try
            {
                if (pConnessDB.State == ConnectionState.Closed) pConnessDB.Open();
                // SET dateformat YMD runs in the same batch so the yyyy-MM-dd literals are read as
                // year-month-day when compared against the stored dates converted by
                // convert(datetime, ...).
                string _sSQLTmp = "SET dateformat YMD " +
                                    " SELECT " + lastAzienda + "TAB_VARTUR.VTCODOPE AS CODOPE, " + lastAzienda + "TAB_VARTUR.VTDATVAR AS DATVAR, " + lastAzienda + "TAB_VARTUR.VTORA1DA AS ORA1DA,  " +
                                    "" + lastAzienda + "TAB_VARTUR.VTMIN1DA AS MIN1DA, " + lastAzienda + "TAB_VARTUR.VTORA1_A AS ORA1_A, " + lastAzienda + "TAB_VARTUR.VTMIN1_A AS MIN1_A,  " +
                                    "" + lastAzienda + "TAB_VARTUR.VTORA2DA AS ORA2DA, " + lastAzienda + "TAB_VARTUR.VTMIN2DA AS MIN2DA, " + lastAzienda + "TAB_VARTUR.VTORA2_A AS ORA2_A,  " +
                                    "" + lastAzienda + "TAB_VARTUR.VTMIN2_A AS MIN2_A, " + lastAzienda + "TAB_VARTUR.VTFLRIPO AS FLRIPO, 0 AS PERMESSO  " +
                                    " FROM " + lastAzienda + "TAB_VARTUR  " +
                                    " WHERE (" + lastAzienda + "TAB_VARTUR.VTCODOPE = " + pIDOperatore + ") AND " +
                                    " convert(datetime, " + lastAzienda + "TAB_VARTUR.VTDATVAR) >= '" + _dtastring + "'  ";
                // The trailing ORDER BY DATVAR sorts the whole UNION, so variation and permit rows
                // come back interleaved by date.
                _sSQLTmp = _sSQLTmp +
                                    " UNION " +
                                    " SELECT " + lastAzienda + "TAB_PERME.TPCODOPE AS CODOPE, " + lastAzienda + "TAB_PERME.TPDATPER AS DATVAR,  " +
                                    "" + lastAzienda + "TAB_PERME.TPORA_DA AS ORA1DA, " + lastAzienda + "TAB_PERME.TPMIN_DA AS MIN1DA, " + lastAzienda + "TAB_PERME.TPORA__A AS ORA1_A,  " +
                                    "" + lastAzienda + "TAB_PERME.TPMIN__A AS MIN1_A, 0 AS ORA2DA, 0 AS MIN2DA, 0 AS ORA2_A, 0 AS MIN2_A,  " +
                                    "0 AS FLRIPO, 1 AS PERMESSO FROM " + lastAzienda + "TAB_PERME  WHERE (" + lastAzienda + "TAB_PERME.TPCODOPE = " + pIDOperatore + ") AND " +
                                    " convert(datetime, " + lastAzienda + "TAB_PERME.TPDATPER) >= ' " + _dtastring + "'  " +
                                    " ORDER BY DATVAR  ";

                SqlCommand cmdSel = new SqlCommand();
                SqlDataReader drdata = null;

                cmdSel.CommandText = _sSQLTmp;
                cmdSel.Connection = pConnessDB;
                using (drdata = cmdSel.ExecuteReader())
                {
                    if (drdata.HasRows)
                    {
                        while (drdata.Read())
                        {
                            DataRow _dtroww = _dturnioperatore.NewRow();
                            _dtroww[0] = pIDOperatore;
                            _dtroww[1] = Convert.ToString(drdata["DATVAR"]);
                            _dtroww[2] = "";
                            _dtroww[3] = "";
                            _dtroww[4] = 0;
                            // The same all-day absence rule applies: FLRIPO 1 yields "-1" bands,
                            // ASSENTE 1 and ECCEZIONE 1, and only variation rows can carry that
                            // flag.
                            if ((int)drdata["FLRIPO"] == 1)
                            {
                                _dtroww[5] = "-1";
                                _dtroww[6] = "-1";
                                _dtroww[7] = 0;
                                _dtroww[8] = "-1";
                                _dtroww[9] = "-1";
                                _dtroww[10] = 0;
                                _dtroww[11] = 1; // assenza
                                _dtroww[12] = Convert.ToByte(drdata["PERMESSO"]);
                                _dtroww[13] = 1; // eccezioni
                            }
                            else
                            {
                                // Band times keep the OleDb rules: an hour of 0 stores "0", and
                                // duration is the end sum minus the start sum, or the negated
                                // start sum when the end hour is 0.
                                if ((int)drdata["ORA1DA"] > 0)
                                {
                                    _dtroww[5] = GetOrario((int)drdata["ORA1DA"], (int)drdata["MIN1DA"]);
                                    _durata = (int)drdata["ORA1DA"] + (int)drdata["MIN1DA"];
                                }
                                else
                                {
                                    _dtroww[5] = 0;
                                    _durata = 0;
                                }
                                if ((int)drdata["ORA1_A"] > 0)
                                {
                                    _dtroww[6] = GetOrario((int)drdata["ORA1_A"], (int)drdata["MIN1_A"]);
                                    _durata = (int)drdata["ORA1_A"] + (int)drdata["MIN1_A"] - _durata;
                                }
                                else
                                {
                                    _dtroww[6] = 0;
                                    _durata = (0 - _durata);
                                }
                                _dtroww[7] = _durata;
                                _durata = 0;
                                // A permit row skips the second band, which gets "-1" with zero
                                // duration.
                                if ((int)drdata["PERMESSO"] == 0)
                                {
                                    if ((int)drdata["ORA2DA"] > 0)
                                    {
                                        _dtroww[8] = GetOrario((int)drdata["ORA2DA"], (int)drdata["MIN2DA"]);
                                        _durata = (int)drdata["ORA2DA"] + (int)drdata["MIN2DA"];
                                    }
                                    else
                                    {
                                        _dtroww[8] = 0;
                                        _durata = 0;
                                    }
                                    if ((int)drdata["ORA2_A"] > 0)
                                    {
                                        _dtroww[9] = GetOrario((int)drdata["ORA2_A"], (int)drdata["MIN2_A"]);
                                        _durata = (int)drdata["ORA2_A"] + (int)drdata["MIN2_A"] - _durata;
                                    }
                                    else
                                    {
                                        _dtroww[9] = 0;
                                        _durata = (0 - _durata);
                                    }
                                    _dtroww[10] = _durata;
                                    _dtroww[11] = 0;
                                }
                                else
                                {
                                    _dtroww[8] = "-1";
                                    _dtroww[9] = "-1";
                                    _dtroww[10] = 0;
                                    _dtroww[11] = Convert.ToByte(drdata["FLRIPO"]);
                                }
                                _dtroww[12] = Convert.ToByte(drdata["PERMESSO"]);
                                _dtroww[13] = 1; // eccezioni
                            }

                            _dturnioperatore.Rows.Add(_dtroww);
                            _durata = 0;
                        }
                    }
                }
                drdata.Close();
                cmdSel.Dispose();
                pConnessDB.Close();
            }
            catch (Exception e)
            {
                // On failure the rows already mapped are returned after logging.
                Log.Write(e, false, true, "ERRORE: (GetPlanning - Eccezioni Turno Operatori - Proc.) - Errore in estrazione dati", "ERRORE");
            }
            return _dturnioperatore;
        }

        // funzione per estrarre il planning turni
        public DataTable GetPlanTurni(OleDbConnection pConnDB, int pIDOperatore, string pDtaStart)
        {
            // Returns the operator's planned shift rows: one row per detail day of each shift
            // assigned by an OPER_TURN record ending on or after pDtaStart, carrying the time
            // bands of that day's schedule. Beyond the shared columns it adds MaxElement, the
            // shift's highest T2ROWNUM, and DayNumberTurno, the rotated day number computed in the
            // loop.
            DataTable _dturnioperatore = new DataTable("TURNIOPERATORE");
            _dturnioperatore.Clear();
            _dturnioperatore.Columns.Add("IDOPERATORE", typeof(int));
            _dturnioperatore.Columns.Add("FromDayDate", typeof(string));
            _dturnioperatore.Columns.Add("IDTurno", typeof(string));
            // Here DayNumber and StartDayNumber are short, while the exception readers declare
            // them as string and int, so plan tables and exception tables differ in those column
            // types.
            _dturnioperatore.Columns.Add("DayNumber", typeof(short));
            _dturnioperatore.Columns.Add("StartDayNumber", typeof(short));
            _dturnioperatore.Columns.Add("1-FromHour", typeof(string));
            _dturnioperatore.Columns.Add("1-ToHour", typeof(string));
            _dturnioperatore.Columns.Add("1-Duration", typeof(Int64));
            _dturnioperatore.Columns.Add("2-FromHour", typeof(string));
            _dturnioperatore.Columns.Add("2-ToHour", typeof(string));
            _dturnioperatore.Columns.Add("2-Duration", typeof(Int64));
            _dturnioperatore.Columns.Add("ASSENTE", typeof(byte));
            _dturnioperatore.Columns.Add("PERMESSO", typeof(byte));
            _dturnioperatore.Columns.Add("ECCEZIONE", typeof(byte));
            _dturnioperatore.Columns.Add("MaxElement", typeof(short));
            _dturnioperatore.Columns.Add("DayNumberTurno", typeof(short));

            // variabile per la trasformazione delle date
            Convert.ToDateTime(pDtaStart);
            string _dtastring = string.Format(pDtaStart, "MM/dd/yyyy");

            int _durata = 0;
            // _oldturno, _maxrownum, _recordSeg, _rownum, _youwantthis and _startnum carry the
            // day-numbering state from row to row; they reset only when the shift code differs
            // from the previous row's.
            string _oldturno = "";
            short _maxrownum = 0;
            short _recordSeg = 0;
            short _rownum = 0;
            short _youwantthis = 0;
            short _startnum = 0;
            try
            {
                if (pConnDB.State == ConnectionState.Closed) pConnDB.Open();
                // Joins each OPER_TURN assignment to every TAB_TURNI_DETT row of its shift and to
                // the TAB_ORARI schedule each row names; Max_element is a correlated subquery
                // returning the shift's highest T2ROWNUM. The numbering below depends on the ORDER
                // BY by start date, shift code and row number, which delivers a shift's rows
                // together and in row order.
                string _sSQLTmp = "SELECT " + lastAzienda + "OPER_TURN.OTCODOPE, " + lastAzienda + "OPER_TURN.OTCODTUR, " + lastAzienda + "OPER_TURN.OTORATUR, " + lastAzienda + "OPER_TURN.OTDAT_DA,  " +
                                            "" + lastAzienda + "OPER_TURN.OTDAT__A, " + lastAzienda + "TAB_TURNI_DETT.T2ROWNUM, " + lastAzienda + "TAB_ORARI.TOORA1DA, " + lastAzienda + "TAB_ORARI.TOMIN1DA,  " +
                                            "" + lastAzienda + "TAB_ORARI.TOORA1_A, " + lastAzienda + "TAB_ORARI.TOMIN1_A, " + lastAzienda + "TAB_ORARI.TOORA2DA, " + lastAzienda + "TAB_ORARI.TOMIN2DA,  " +
                                            "" + lastAzienda + "TAB_ORARI.TOORA2_A, " + lastAzienda + "TAB_ORARI.TOMIN2_A, " + lastAzienda + "TAB_ORARI.TOFLRIPO,  " +
                                            "(Select Max(T2ROWNUM) From " + lastAzienda + "TAB_TURNI_DETT Where T2CODICE = " + lastAzienda + "OPER_TURN.OTCODTUR) AS Max_element  " +
                                            "FROM " + lastAzienda + "TAB_ORARI INNER JOIN (" + lastAzienda + "TAB_TURNI_DETT INNER JOIN " + lastAzienda + "OPER_TURN ON " + lastAzienda + "TAB_TURNI_DETT.T2CODICE = " + lastAzienda + "OPER_TURN.OTCODTUR)  " +
                                            "ON " + lastAzienda + "TAB_ORARI.TOCODICE = " + lastAzienda + "TAB_TURNI_DETT.T2CODORA  " +
                                        "WHERE (" + lastAzienda + "OPER_TURN.OTCODOPE = " + pIDOperatore + " )  AND (" + lastAzienda + "OPER_TURN.OTDAT__A >= #" + _dtastring + "#)  " +
                                        "ORDER BY " + lastAzienda + "OPER_TURN.OTDAT_DA, " + lastAzienda + "TAB_TURNI_DETT.T2CODICE," + lastAzienda + "TAB_TURNI_DETT.T2ROWNUM";

                OleDbCommand cmdSel = new OleDbCommand();
                OleDbDataReader drdata = null;

                cmdSel.CommandText = _sSQLTmp;
                cmdSel.Connection = pConnDB;
                using (drdata = cmdSel.ExecuteReader())
                {
                    if (drdata.HasRows)
                    {
                        while (drdata.Read())
                        {
                            DataRow _dtroww = _dturnioperatore.NewRow();
                            _dtroww[0] = pIDOperatore;
                            _dtroww[1] = Convert.ToString(drdata["OTDAT_DA"]);
                            _dtroww[2] = Convert.ToString(drdata["OTCODTUR"]);
                            _dtroww[3] = Convert.ToString(drdata["T2ROWNUM"]);
                            _dtroww[4] = Convert.ToInt16(drdata["OTORATUR"]);
                            // The Int32 from Max_element is stored in the short MaxElement column,
                            // which converts it on assignment; a value above 32767 would throw.
                            _dtroww[14] = (int)drdata["Max_element"];

                            // A new shift code starts a numbering segment: the counters reset, and
                            // _rownum takes the OTORATUR of the segment's first row.
                            if (_oldturno != (string)_dtroww[2])
                            {
                                _recordSeg = 1;
                                _maxrownum = (short)_dtroww[14];
                                _youwantthis = 0;
                                _startnum = 0;
                                _rownum = (short)_dtroww[4];
                            }

                            // Rows at positions below _rownum are numbered after the cycle's tail,
                            // and rows from _rownum onward count from 1. With Max_element 5 and
                            // OTORATUR 3, positions 1 and 2 get 5-1+0=4 and 5-1+1=5, then
                            // positions 3, 4 and 5 get 3-2=1, 4-2=2 and 5-2=3, giving 4,5,1,2,3.
                            // An OTORATUR of 0 or 1 leaves each number equal to its position.
                            if (_rownum > _recordSeg)
                            {
                                _startnum = (short)(_maxrownum - (_rownum - 2) + _youwantthis);
                                _youwantthis++;
                            }
                            else
                                _startnum = (short)(_recordSeg - _youwantthis);
                            _dtroww[15] = _startnum;

                            // TOFLRIPO is unboxed as byte, unlike the int time columns, so the
                            // provider must return it as a byte. A value of 1 marks an absence day
                            // with both bands "-1" and ASSENTE 1, while PERMESSO and ECCEZIONE
                            // stay 0 in planned rows.
                            if ((byte)drdata["TOFLRIPO"] == 1)
                            {
                                _dtroww[5] = "-1";
                                _dtroww[6] = "-1";
                                _dtroww[7] = 0;
                                _dtroww[8] = "-1";
                                _dtroww[9] = "-1";
                                _dtroww[10] = 0;
                                _dtroww[11] = 1; // assenza
                                _dtroww[12] = 0;
                                _dtroww[13] = 0;
                            }
                            else
                            {
                                // Band times follow the exception readers' rules: an hour of 0
                                // counts as unset and is stored as "0", and duration is end hour
                                // plus end minute minus start hour plus start minute.
                                if ((int)drdata["TOORA1DA"] > 0)
                                {
                                    _dtroww[5] = GetOrario((int)drdata["TOORA1DA"], (int)drdata["TOMIN1DA"]);
                                    _durata = (int)drdata["TOORA1DA"] + (int)drdata["TOMIN1DA"];
                                }
                                else
                                {
                                    _dtroww[5] = "0";
                                    _durata = 0;
                                }
                                if ((int)drdata["TOORA1_A"] > 0)
                                {
                                    _dtroww[6] = GetOrario((int)drdata["TOORA1_A"], (int)drdata["TOMIN1_A"]);
                                    _durata = (int)drdata["TOORA1_A"] + (int)drdata["TOMIN1_A"] - _durata;
                                }
                                else
                                {
                                    _dtroww[6] = "0";
                                    _durata = (0 - _durata);
                                }
                                _dtroww[7] = _durata;
                                _durata = 0;

                                // Both bands are always computed for planned rows, since the plan
                                // query has no permit case.
                                if ((int)drdata["TOORA2DA"] > 0)
                                {
                                    _dtroww[8] = GetOrario((int)drdata["TOORA2DA"], (int)drdata["TOMIN2DA"]);
                                    _durata = (int)drdata["TOORA2DA"] + (int)drdata["TOMIN2DA"];
                                }
                                else
                                {
                                    _dtroww[8] = "0";
                                    _durata = 0;
                                }
                                if ((int)drdata["TOORA2_A"] > 0)
                                {
                                    _dtroww[9] = GetOrario((int)drdata["TOORA2_A"], (int)drdata["TOMIN2_A"]);
                                    _durata = (int)drdata["TOORA2_A"] + (int)drdata["TOMIN2_A"] - _durata;
                                }
                                else
                                {
                                    _dtroww[9] = "0";
                                    _durata = (0 - _durata);
                                }
                                _dtroww[10] = _durata;
                                _dtroww[11] = 0;
                                _dtroww[12] = 0;
                                _dtroww[13] = 0;
                            }
                            _dturnioperatore.Rows.Add(_dtroww);
                            _durata = 0;
                            // _recordSeg advances once per row, so it counts positions within the
                            // segment rather than reading T2ROWNUM.
                            _recordSeg++;

                            // Stores the code so the next row can tell whether it starts a new
                            // segment; because of this, two consecutive assignments of the same
                            // shift code continue one numbering sequence.
                            _oldturno = (string)_dtroww[2];
                        }
                    }
                }
                drdata.Close();
                cmdSel.Dispose();
                pConnDB.Close();
            }
            catch (Exception e)
            {
                // On failure the rows added so far, with their day numbers, are returned after
                // logging.
                Log.Write(e, false, true, "ERRORE: (GetPlanning Turno Operatori - Proc.) - Errore in estrazione dati", "ERRORE");
            }
            return _dturnioperatore;
        }

        #endregion

    }
}
