/*
 * Moves customer and event data between a web API, a local temporary OleDb database and the main
 * database, and reads planning and sales figures back out. Customers come from an API call and are
 * inserted into WEB_CUSTOMER, while single web events are written into WEB_MAST. VerifyTempDB adds
 * WEB_MAST's four booking columns when they are missing, so it has to run before any event insert
 * that fills them. SetTempSyncroDatetime later removes a processed WEB_MAST row and can stamp a
 * sync time in the main database's CAL_EVENTI tables, on either Access or SQL Server.
 * Main-database table names take the class's lastAzienda value as a prefix, and each method opens
 * the connection it is given if that connection is closed.
 */
using System.Data.OleDb;
namespace PRIMOSync_WebCalendar.DBManager 
{
    using System;
    using System.Linq;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;


    using PRIMOGetWeb.DBManager;

    using PRIMOSync_WebCalendar.Utils.Lib;
    using Utils;


    using System.Security;
    using System.Security.Cryptography;

    using Newtonsoft.Json;

    using System.Windows.Forms;
    using System.Net.NetworkInformation;



    public partial class PrimoParser
    {
        /// <summary>
        /// Fetches customers from the API and copies those with an IdmUserId into a staging table,
        /// then inserts each staged row into WEB_CUSTOMER. Returns the number of staged rows.
        /// Returns 0 when the response is not "OK" or its body is empty. Returns -1 on any
        /// exception. The rows are inserted one by one without a transaction, so rows written
        /// before a failure stay in the table.
        /// </summary>
        public int InsertNewCustomerFromWeb(OleDbConnection pTempConnection
                                            , string pUriAPI, NetDataManager pWebCust)
        {
            int numRecord = 0;

            string _LocalRunTime;
            DataTable _Customers_InsertTable;

            // One timestamp is taken for the whole run, so every customer inserted in this call
            // gets the same wmGetCustomerDT. It is formatted to whole seconds and parsed back
            // later, so a time of 14:05:07.832 is stored as 14:05:07.
            DateTime runTime = DateTime.Now;
            _LocalRunTime = runTime.ToString("yyyy-MM-dd HH:mm:ss");

            // Every staging column is a string, so values arrive exactly as the JSON model gives
            // them and are converted or defaulted only when the insert parameters are built.
            _Customers_InsertTable = new DataTable();
            _Customers_InsertTable.Columns.Add("IdmUserId", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("code", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("name", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("Surname", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("dateofbirth", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("sex", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("address", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("postalcode", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("city", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("area", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("telephone", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("email", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("fiscalcode", System.Type.GetType("System.String"));
            _Customers_InsertTable.Columns.Add("mobile", System.Type.GetType("System.String"));

            try
            {
                List<string> responseData = new List<string>();
                // The code reads only two entries of the returned list: entry 0 as the status and
                // entry 4 as the JSON body. An "OK" response must therefore carry at least five
                // entries.
                responseData = pWebCust.CallAPI_SendData("", pUriAPI, DatiAzienda.AZWToken, "", "company", "GET", false);

                if (responseData[0] == "OK")
                {
                    if (responseData[4].Length > 0)
                    {
                        // If the JSON has no Customers list, the foreach below throws, and the
                        // method returns -1.
                        CustomersNew_List Get_JSON_deserialized = JsonConvert.DeserializeObject<CustomersNew_List>(responseData[4].ToString());
                        if (Get_JSON_deserialized != null)
                        {
                            foreach (Customers_NewFromWeb item in Get_JSON_deserialized.Customers)
                            {
                                // Entries without an IdmUserId are skipped entirely, so they are
                                // neither counted nor inserted. Each kept entry must have a
                                // non-null Info, because all its other fields are read from it.
                                if ((item.IdmUserId != null) && (item.IdmUserId.Length > 0))
                                {
                                    DataRow _NewCustumersRow = _Customers_InsertTable.NewRow();
                                    _NewCustumersRow["IdmUserId"] = item.IdmUserId;
                                    _NewCustumersRow["code"] = item.Info.Code;
                                    _NewCustumersRow["name"] = item.Info.Name;
                                    _NewCustumersRow["Surname"] = item.Info.Surname;
                                    _NewCustumersRow["dateofbirth"] = item.Info.Dateofbirth;
                                    _NewCustumersRow["sex"] = item.Info.Sex;
                                    _NewCustumersRow["address"] = item.Info.address;
                                    _NewCustumersRow["postalcode"] = item.Info.Postalcode;
                                    _NewCustumersRow["city"] = item.Info.City;
                                    _NewCustumersRow["area"] = item.Info.Area;
                                    _NewCustumersRow["telephone"] = item.Info.Telephone;
                                    _NewCustumersRow["email"] = item.Info.Email;
                                    _NewCustumersRow["fiscalcode"] = item.Info.FiscalCode;
                                    _NewCustumersRow["mobile"] = item.Info.Mobile;
                                    _Customers_InsertTable.Rows.Add(_NewCustumersRow);
                                }
                            }
                        }
                    }

                    if (_Customers_InsertTable != null)
                    {
                        // The count is taken from the staged rows before any insert runs, so the
                        // return value equals the number of inserted rows only when every insert
                        // succeeds.
                        numRecord = _Customers_InsertTable.Rows.Count;
                        if (_Customers_InsertTable.Rows.Count > 0)
                        {
                            Log.Write(null, false, false, " INSERT new Customers from Web ", "< START >");

                            if (pTempConnection.State == ConnectionState.Closed) { pTempConnection.Open(); }

                            // One command object serves every row. On each pass its text and
                            // connection are set again and its parameters are cleared, so no
                            // values carry over from the previous customer.
                            OleDbCommand _Pri = new OleDbCommand();
                            _Pri.CommandType = CommandType.Text;
                            // OleDb ignores the @names and binds parameters by position. The Add
                            // calls below must therefore follow the column list exactly; an added,
                            // removed or reordered parameter would shift every value after it into
                            // the wrong column.
                            string query = "INSERT INTO WEB_CUSTOMER (wmWebIdmUserId, wmCodCliente, wmName, wmSurname, wmDateOfBirth, wmSex,  wmAddress, wmPostalCode, wmCity, wmArea, wmTelephone, wmEmail, wmFiscalCode, wmMobile, wmGetCustomerDT ) " +
                                " VALUES ( @wmWebIdmUserId, @wmCodCliente, @wmName, @wmSurname, @wmDateOfBirth, @wmSex,  @wmAddress, @wmPostalCode, @wmCity, @wmArea, @wmTelephone, @wmEmail, @wmFiscalCode, @wmMobile, @wmGetCustomerDT )";

                            foreach (System.Data.DataRow row_Cust in _Customers_InsertTable.Rows)
                            {
                                _Pri.CommandText = query;
                                _Pri.Connection = pTempConnection;
                                _Pri.Parameters.Clear();

                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = row_Cust["IdmUserId"].ToString();
                                // An empty customer code is stored as "0", while the other text
                                // fields below fall back to an empty string.
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["code"].ToString()) ? "0" : row_Cust["code"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["name"].ToString()) ? "" : row_Cust["name"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["Surname"].ToString()) ? "" : row_Cust["Surname"].ToString());

                                // A DBNull or empty date of birth reads as "" here and takes the
                                // else branch. Otherwise the value is parsed with
                                // Convert.ToDateTime and stored as text, so "1980-03-15T00:00:00"
                                // becomes "1980-03-15". A value that cannot be parsed throws, and
                                // the method returns -1.
                                if ((row_Cust["dateofbirth"] != null) && (row_Cust["dateofbirth"].ToString().Length > 0))
                                {
                                    DateTime _Temp = Convert.ToDateTime(row_Cust["dateofbirth"]);
                                    _Pri.Parameters.Add("?", OleDbType.VarChar).Value = _Temp.ToString("yyyy-MM-dd");
                                }
                                else
                                {
                                    // The null still takes up a parameter slot, which keeps sex,
                                    // address and the later values in their positions.
                                    _Pri.Parameters.AddWithValue("?", DBNull.Value);
                                }

                                // An empty sex field defaults to "F".
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["sex"].ToString()) ? "F" : row_Cust["sex"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["address"].ToString()) ? "" : row_Cust["address"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["postalcode"].ToString()) ? "" : row_Cust["postalcode"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["city"].ToString()) ? "" : row_Cust["city"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["area"].ToString()) ? "" : row_Cust["area"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["telephone"].ToString()) ? "" : row_Cust["telephone"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["email"].ToString()) ? "" : row_Cust["email"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["fiscalcode"].ToString()) ? "" : row_Cust["fiscalcode"].ToString());
                                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = (string.IsNullOrEmpty(row_Cust["mobile"].ToString()) ? "" : row_Cust["mobile"].ToString());

                                // The shared run time is parsed back from its string and bound as
                                // a real date for wmGetCustomerDT.
                                DateTime _ServerTime = Convert.ToDateTime(_LocalRunTime);
                                _Pri.Parameters.Add("?", OleDbType.Date).Value = _ServerTime;

                                _Pri.ExecuteNonQuery();

                                _Pri.Dispose();

                                Log.Write(null, false, false, " Customers Web IDM_ID: " + row_Cust["IdmUserId"].ToString(), "< INSERT >");
                            }
                        }

                        if (numRecord > 0) { Log.Write(null, false, false, $" (Customers_from_Web: N. {numRecord} inserted) ", " < END >"); }
                    }
                }
            }
            catch (Exception ex)
            {
                string s = "errore: " + ex.Message;
                Log.Write(ex, false, true, "ERRORE: (Insert_NewCustomerFromWeb - Proc.) - Errore in scrittura Nuovi Clienti", "ERRORE");

                // -1 lets callers tell a failure apart from a run that simply found no new
                // customers. The finally block still closes the temporary connection.
                return -1;
            }
            finally
            {
                // close
                if (pTempConnection.State == ConnectionState.Open) { pTempConnection.Close(); }
            }

            if (numRecord > 0)
            {
                // This line is only reached when no exception occurred and at least one customer
                // was staged.
                Log.Write(null, false, false, " INSERT new Customer from Web ", "< END >");
            }

            return numRecord;
        }

        /// <summary>
        /// Writes one WEB_MAST row for a web event and returns true, or logs the exception and
        /// returns false. pPosition selects the wmAzione letter, and pEvBookRef, when present,
        /// supplies the booking search range and confirmation. The booking columns must already
        /// exist, which VerifyTempDB ensures.
        /// </summary>
        public bool InsertEventTempFromWeb(EventsRow pEvRow, Booking pEvBookRef
                                            , OleDbConnection pTempConnection
                                            , string pCodPlanning, byte pPosition)
        {
            // The current time is kept as text and bound to the Date-typed wmGetEventDT parameter.
            string _ServerTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

            try
            {
                if (pTempConnection.State == ConnectionState.Closed) { pTempConnection.Open(); }

                OleDbCommand _Pri = new OleDbCommand();
                _Pri.CommandType = CommandType.Text;
                string query = "INSERT INTO WEB_MAST (wmWebSerial, wmEventID, wmStartDT, wmEndDT, wmCodPlanning, wmCodCliente,  wmCodOperatore, wmCodRisorsa, wmCodArticolo, wmDuration, wmSTATO, wmAzione, wmGetEventDT, wmEventNote,  wmBookingID, wmBookingSearchStart, wmBookingSearchEnd, wmBookingConfirmed ) " +
                        " VALUES ( @wmWebSerial, @wmEventID, @wmStartDT, @wmEndDT, @wmCodPlanning, @wmCodCliente,  @wmCodOperatore, @wmCodRisorsa, @wmCodArticolo, @wmDuration, @wmSTATO, @wmAzione, @wmGetEventDT, @wmEventNote,  @wmBookingID, @wmBookingSearchStart, @wmBookingSearchEnd, @wmBookingConfirmed )";

                _Pri.CommandText = query;
                _Pri.Connection = pTempConnection;
                _Pri.Parameters.Clear();

                // As with the customer insert, OleDb binds these by position, so they must stay in
                // the same order as the column list.
                _Pri.Parameters.Add("?", OleDbType.BigInt).Value = pEvRow.LocalEventId;
                // An empty remote id is sent as "0" to the BigInt column.
                _Pri.Parameters.Add("?", OleDbType.BigInt).Value = (string.IsNullOrEmpty(pEvRow.RemoteEventId) ? "0" : pEvRow.RemoteEventId);
                _Pri.Parameters.Add("?", OleDbType.Date).Value = pEvRow.StartDateTime;
                // The end time is the start plus Duration minutes; a start of 09:30 with Duration
                // 45 gives 10:15.
                DateTime _EndTime = pEvRow.StartDateTime.AddMinutes(pEvRow.Duration);
                _Pri.Parameters.Add("?", OleDbType.Date).Value = _EndTime;
                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = pCodPlanning;

                // The customer id "primo" is stored as an empty customer code, and any other id is
                // stored as given.
                _Pri.Parameters.Add("?", OleDbType.VarChar).Value = ((pEvRow.CustomerId == "primo") ? "" : pEvRow.CustomerId);
                _Pri.Parameters.Add("?", OleDbType.BigInt).Value = pEvRow.OperatorCode;
                _Pri.Parameters.Add("?", OleDbType.BigInt).Value = pEvRow.ResourceCode;
                _Pri.Parameters.Add("?", OleDbType.LongVarChar).Value = pEvRow.TreatmentId;
                // Duration is cast to int for wmDuration, which drops any fractional part.
                _Pri.Parameters.Add("?", OleDbType.BigInt).Value = (int)pEvRow.Duration;

                // Every inserted row starts with wmSTATO 0.
                _Pri.Parameters.Add("?", OleDbType.TinyInt).Value = 0;

                // Only pPosition values 1, 2 and 3 add a wmAzione parameter ("D", "U" and "I").
                // With any other value nothing is added here, so every later value moves one slot
                // earlier and the command has 17 parameters for 18 placeholders.
                switch (pPosition)
                {
                    case 1:
                        _Pri.Parameters.Add("?", OleDbType.VarChar).Value = "D";
                        break;
                    case 2:
                        _Pri.Parameters.Add("?", OleDbType.VarChar).Value = "U";
                        break;
                    case 3:
                        _Pri.Parameters.Add("?", OleDbType.VarChar).Value = "I";
                        break;
                }

                _Pri.Parameters.Add("?", OleDbType.Date).Value = _ServerTime;
                _Pri.Parameters.Add("?", OleDbType.LongVarChar).Value = (string.IsNullOrEmpty(pEvRow.EventNote) ? "" : pEvRow.EventNote);

                // Without a booking, zero and empty values are still added, so the last four
                // placeholders are always bound. With a booking, the booking id comes from the
                // event row and the other three values come from the booking.
                if (pEvBookRef != null)
                {
                    _Pri.Parameters.Add("?", OleDbType.BigInt).Value = pEvRow.BookingId;
                    _Pri.Parameters.Add("?", OleDbType.VarChar).Value = pEvBookRef.SearchStart;
                    _Pri.Parameters.Add("?", OleDbType.VarChar).Value = pEvBookRef.SearchEnd;
                    _Pri.Parameters.Add("?", OleDbType.BigInt).Value = (int)pEvBookRef.Confirmed;
                }
                else
                {
                    _Pri.Parameters.Add("?", OleDbType.BigInt).Value = 0;
                    _Pri.Parameters.Add("?", OleDbType.VarChar).Value = "";
                    _Pri.Parameters.Add("?", OleDbType.VarChar).Value = "";
                    _Pri.Parameters.Add("?", OleDbType.BigInt).Value = 0;   
                }

                _Pri.ExecuteNonQuery();

                _Pri.Dispose();

                return true;
            }
            catch (Exception ex)
            {
                string s = "errore: " + ex.Message;
                Log.Write(ex, false, true, "ERRORE: (InsertEventTempFromWeb - Proc.) - Errore in scrittura TempDB", "ERRORE");

                return false;
            }
            finally
            {
                // close
                if (pTempConnection.State == ConnectionState.Open) { pTempConnection.Close(); }
            }
        }

        // controlla se i campi booking di WEB_MAST sono presenti, in caso contrario li aggiunge
        public bool VerifyTempDB(OleDbConnection pTempConn)
        {
            // Reads the column schema once and adds each missing booking column with its own ALTER
            // TABLE. Columns that already exist are left alone, so calling this again on an
            // up-to-date database changes nothing.
            try
            {
                if (pTempConn.State == ConnectionState.Closed) { pTempConn.Open(); }

                DataTable _Schema;

                // The schema is a single snapshot taken before any ALTER runs, and the checks
                // below all test against it.
                _Schema = pTempConn.GetSchema("COLUMNS");

                OleDbCommand _Pri = new OleDbCommand();

                if (_Schema.Select("TABLE_NAME='WEB_MAST' AND COLUMN_NAME='wmBookingID'").Length == 0)
                {
                    _Pri.CommandType = CommandType.Text;
                    // LONG and Text(10) are Access/Jet column types, so this code targets an
                    // Access-style temporary database. The two search columns hold at most 10
                    // characters.
                    _Pri.CommandText = "ALTER TABLE WEB_MAST ADD COLUMN wmBookingID LONG";
                    _Pri.Connection = pTempConn;
                    _Pri.ExecuteNonQuery();
                }

                if (_Schema.Select("TABLE_NAME='WEB_MAST' AND COLUMN_NAME='wmBookingSearchStart'").Length == 0)
                {
                    _Pri.CommandType = CommandType.Text;
                    _Pri.CommandText = "ALTER TABLE WEB_MAST ADD COLUMN wmBookingSearchStart Text(10) ";
                    _Pri.Connection = pTempConn;
                    _Pri.ExecuteNonQuery();
                }

                if (_Schema.Select("TABLE_NAME='WEB_MAST' AND COLUMN_NAME='wmBookingSearchEnd'").Length == 0)
                {
                    _Pri.CommandType = CommandType.Text;
                    _Pri.CommandText = "ALTER TABLE WEB_MAST ADD COLUMN wmBookingSearchEnd Text(10) ";
                    _Pri.Connection = pTempConn;
                    _Pri.ExecuteNonQuery();
                }

                if (_Schema.Select("TABLE_NAME='WEB_MAST' AND COLUMN_NAME='wmBookingConfirmed'").Length == 0)
                {
                    _Pri.CommandType = CommandType.Text;
                    _Pri.CommandText = "ALTER TABLE WEB_MAST ADD COLUMN wmBookingConfirmed INT ";
                    _Pri.Connection = pTempConn;
                    _Pri.ExecuteNonQuery();
                }


                _Pri.Dispose();

                // Returns true both when columns were added and when none were needed; false is
                // returned only after a logged exception.
                return true;
            }
            catch (Exception exce)
            {
                Log.Write(exce, true, true, " ERRORE - Verifica struttura TempDB (VerifyTempDB) ", "< ERRORE >");

                return false;
            }
            finally
            {
                // close
                if (pTempConn.State == ConnectionState.Open) { pTempConn.Close(); }
            }
        }

        /// <summary>
        /// Removes a processed event from the temporary WEB_MAST table. When pAllDb is set, it also
        /// writes pTempDateTime into WSDT of the main database's CAL_EVENTI and CAL_EVENTI_DEL
        /// tables. pTypeDb "0" uses the OleDb main connection and "1" uses the SQL Server one.
        /// Returns false after logging any exception.
        /// </summary>
        public bool SetTempSyncroDatetime(OleDbConnection pTempConness, OleDbConnection pMainConness
                                            , SqlConnection pMainConness_SQL, string pTypeDb
                                            , long pWebSerial, long pEventSerial
                                            , string pTempDateTime, bool pAllDb, string pOperatTempDb
                                            )
        {
            try
            {
                string _QueryUpdate;
                OleDbCommand _Pri = new OleDbCommand();
                _Pri.CommandType = CommandType.Text;

                if (pTempConness.State == ConnectionState.Closed) { pTempConness.Open(); }

                // Only "D" gives the command a text. With any other pOperatTempDb the command has
                // no text, so the execute throws and the method returns false before it touches
                // the main database.
                if (pOperatTempDb == "D")
                {
                    // A non-zero pEventSerial deletes by wmEventID; otherwise the row is found by
                    // wmWebSerial. The parameter bound below follows the same choice, so with
                    // pEventSerial 0 and pWebSerial 57 the row with wmWebSerial 57 is deleted.
                    if (pEventSerial != 0) { 
                        _QueryUpdate = "DELETE FROM WEB_MAST WHERE wmEventID = @wmEventID ";
                        _Pri.CommandText = _QueryUpdate;
                    }
                    else {
                        _QueryUpdate = "DELETE FROM WEB_MAST WHERE wmWebSerial = @wmWebSerial ";
                        _Pri.CommandText = _QueryUpdate;
                    }
                }
                
                _Pri.Connection = pTempConness;
                _Pri.Parameters.Clear();

                _Pri.Parameters.Add("?", OleDbType.BigInt).Value = (pEventSerial != 0) ? pEventSerial : pWebSerial;

                _Pri.ExecuteNonQuery();
                _Pri.Dispose();

                if (pAllDb)
                {
                    // The main-database update uses the opposite order from the delete: the web
                    // serial is used whenever it is positive. With pWebSerial 57 and pEventSerial
                    // 12, the delete matches wmEventID 12, CAL_EVENTI matches W_EVENTID 57, and
                    // CAL_EVENTI_DEL matches EventID 12.
                    if (pWebSerial > 0)
                    {
                        _QueryUpdate = "UPDATE " + lastAzienda + "CAL_EVENTI SET WSDT=@WSDT WHERE W_EVENTID=@W_EVENTID";
                    }
                    else
                    {
                        _QueryUpdate = "UPDATE " + lastAzienda + "CAL_EVENTI SET WSDT=@WSDT WHERE EventID=@EventID";
                    }

                    // CAL_EVENTI_DEL is always matched on pEventSerial, whichever key CAL_EVENTI
                    // uses.
                    string _QueryUpdateDel = "UPDATE " + lastAzienda + "CAL_EVENTI_DEL SET WSDT=@WSDT WHERE EventID=@EventID ";

                    // A pTypeDb other than "0" or "1" skips both main-database updates and still
                    // returns true.
                    if (pTypeDb == "0") /// == 0 => OleDB - Access - else if == 1 == SQL
                    {
                        _Pri.CommandType = CommandType.Text;

                        if (pMainConness.State == ConnectionState.Closed) { pMainConness.Open(); }

                        _Pri.Connection = pMainConness;
                        _Pri.CommandText = _QueryUpdate;
                        _Pri.Parameters.Clear();

                        // pTempDateTime is passed as text into a Date parameter, so it must be in
                        // a form the provider can read as a date.
                        _Pri.Parameters.Add("?", OleDbType.Date).Value = pTempDateTime;
                        _Pri.Parameters.Add("?", OleDbType.BigInt).Value = (pWebSerial > 0) ? pWebSerial: pEventSerial;

                        _Pri.ExecuteNonQuery();

                        _Pri.Dispose();

                        _Pri.Connection = pMainConness;
                        _Pri.CommandText = _QueryUpdateDel;
                        _Pri.Parameters.Clear();

                        _Pri.Parameters.Add("?", OleDbType.Date).Value = pTempDateTime;
                        _Pri.Parameters.Add("?", OleDbType.BigInt).Value = pEventSerial;

                        _Pri.ExecuteNonQuery();

                        _Pri.Dispose();

                        pMainConness.Close();
                    }
                    else if (pTypeDb == "1")
                    {
                        SqlCommand _Pri_SQL = new SqlCommand();
                        _Pri_SQL.CommandType = CommandType.Text;

                        if (pMainConness_SQL.State == ConnectionState.Closed) { pMainConness_SQL.Open(); }

                        _Pri_SQL.Connection = pMainConness_SQL;
                        _Pri_SQL.CommandText = _QueryUpdate;
                        _Pri_SQL.Parameters.Clear();

                        _Pri_SQL.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = pTempDateTime;
                        // SQL Server binds by name, so the second parameter takes whichever name,
                        // @W_EVENTID or @EventID, appears in the query chosen above.
                        _Pri_SQL.Parameters.Add((pWebSerial > 0) ? "@W_EVENTID" : "@EventID", SqlDbType.BigInt).Value = (pWebSerial > 0) ? pWebSerial : pEventSerial;

                        _Pri_SQL.ExecuteNonQuery();

                        _Pri_SQL.Dispose();

                        _Pri_SQL.Connection = pMainConness_SQL;
                        _Pri_SQL.CommandText = _QueryUpdateDel;
                        _Pri_SQL.Parameters.Clear();

                        _Pri_SQL.Parameters.Add("@WSDT", SqlDbType.DateTime).Value = pTempDateTime;
                        _Pri_SQL.Parameters.Add("@EventID", SqlDbType.BigInt).Value = pEventSerial;

                        _Pri_SQL.ExecuteNonQuery();

                        _Pri_SQL.Dispose();

                        pMainConness_SQL.Close();
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                string s = "errore: " + ex.Message;
                Log.Write(ex, false, true, "ERRORE: (SetTempSyncroDatetime) - Aggiornamento TempDB", "ERRORE");

                return false;
            }
            finally
            {
                // close
                if (pTempConness.State == ConnectionState.Open) { pTempConness.Close(); }

                // The finally block reads the main connection that matches pTypeDb even when
                // pAllDb is false, so that connection must not be null whenever pTypeDb is "0" or
                // "1".
                if (pTypeDb == "0")
                {
                    // close
                    if (pMainConness.State == ConnectionState.Open) { pMainConness.Close(); }
                }
                else if (pTypeDb == "1")
                {
                    // close
                    if (pMainConness_SQL.State == ConnectionState.Open) { pMainConness_SQL.Close(); }
                }
            }
        }

        /// <summary>
        /// Returns the planning codes and descriptions from the prefixed TAB_PLANNING table,
        /// ordered by code, through OleDb. On an error the exception is logged and an empty table
        /// is returned, so callers see the same result as when there are no planning rows.
        /// </summary>
        public DataTable GetPlanningCompany(OleDbConnection pConnessDB)
        {
            DataTable _Planning_Company = new DataTable("PlanningCompany");
            _Planning_Company.Clear();

            // The two columns are declared up front, so callers can read PLCODICE and PLDESCRI
            // even when the query returns nothing. Load fills them by matching column names.
            _Planning_Company.Columns.Add("PLCODICE", typeof(string));
            _Planning_Company.Columns.Add("PLDESCRI", typeof(string));

            try
            {
                if (pConnessDB.State == ConnectionState.Closed) { pConnessDB.Open(); }

                string queryString = "SELECT " + lastAzienda + "TAB_PLANNING.PLCODICE" +
                                     ", " + lastAzienda + "TAB_PLANNING.PLDESCRI " +
                                     " FROM " + lastAzienda + "TAB_PLANNING " +
                                     " ORDER BY " + lastAzienda + "TAB_PLANNING.PLCODICE ";

                OleDbCommand _Pri = new OleDbCommand();
                OleDbDataReader _Source = null;

                _Pri.CommandText = queryString;
                _Pri.Connection = pConnessDB;

                using (_Source = _Pri.ExecuteReader())
                {
                    if (_Source.HasRows)
                    {
                        _Planning_Company.Load(_Source);
                    }
                }
                _Source.Close();

                _Pri.Dispose();

                pConnessDB.Close();
            }
            catch (Exception exc)
            {
                string s = "errore: " + exc.Message;
                Log.Write(exc, false, true, "ERRORE: (GetPlanning - Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return _Planning_Company;
        }

        /// <summary>
        /// Runs the same TAB_PLANNING query through SqlClient for a SQL Server main database and
        /// returns the same two-column table, which is also empty on error or when no rows exist.
        /// </summary>
        public DataTable GetPlanningCompany_SQL(SqlConnection pConnessDB)
        {
            DataTable _Planning_Company = new DataTable("PlanningCompany");
            _Planning_Company.Clear();

            _Planning_Company.Columns.Add("PLCODICE", typeof(string));
            _Planning_Company.Columns.Add("PLDESCRI", typeof(string));

            try
            {
                if (pConnessDB.State == ConnectionState.Closed) { pConnessDB.Open(); }

                string queryString = "SELECT " + lastAzienda + "TAB_PLANNING.PLCODICE" +
                                     ", " + lastAzienda + "TAB_PLANNING.PLDESCRI " +
                                     " FROM " + lastAzienda + "TAB_PLANNING " +
                                     " ORDER BY " + lastAzienda + "TAB_PLANNING.PLCODICE ";

                SqlCommand _Pri = new SqlCommand();
                SqlDataReader _Source = null;

                _Pri.CommandText = queryString;
                _Pri.Connection = pConnessDB;

                using (_Source = _Pri.ExecuteReader())
                {
                    if (_Source.HasRows)
                    {
                        _Planning_Company.Load(_Source);
                    }
                }
                _Source.Close();

                _Pri.Dispose();

                pConnessDB.Close();
            }
            catch (Exception exc)
            {
                string s = "errore: " + exc.Message;
                Log.Write(exc, false, true, "ERRORE: (GetPlanning - Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return _Planning_Company;
        }

        /// <summary>
        /// Returns, for each date, the total billed from sales documents and the total due from
        /// PAR_TITE schedules. The window runs from pDaysNumb days before pDataQuery up to
        /// pDataQuery itself. The query uses Access syntax (DateAdd('d', ...), # date literals and
        /// bracketed names), so it only fits an OleDb Access main database. For date-only values,
        /// pDaysNumb 7 covers 8 days, and 0 covers just the one day.
        /// </summary>
        public DataTable Get_BillHistory(OleDbConnection pConnessDB, byte pDaysNumb, string pDataQuery)
        {
            DataTable _Vendite = new DataTable("BillHistory");
            _Vendite.Clear();

            _Vendite.Columns.Add("DATE_BILL", typeof(System.String));
            // Load matches columns by name, so the query's DATAVALORE, T_FATTURATO and
            // T_INCASSATO are added beside these three, and BillHistory_Procedure reads those.
            _Vendite.Columns.Add("BILLED", typeof(float));
            _Vendite.Columns.Add("CASHED", typeof(float));

            try
            {
                if (pConnessDB.State == ConnectionState.Closed) { pConnessDB.Open(); }

                // Any # characters are removed, and the value is then wrapped in # once inside the
                // query, so callers may pass the date with or without them. A null becomes an
                // empty string.
                pDataQuery = (pDataQuery ?? "").Replace("#", "");

                // The first branch sums MVVALRNT per MVDATDOC for non-cancelled documents where
                // MVTIPCON is 'C' and MVFLVEAC is 'V', under the listed TIP_DOC conditions. It
                // skips documents whose MVRIFFAD points to an existing DOC_MAST row. The second
                // branch sums PTIMPORT per PTDATSCA for PTFLTIPO 'S' rows tied to 'V' document
                // types. Each branch puts 0 in the other branch's column, so the outer GROUP BY
                // merges a date found in both into one row. For example, billed 100 and cashed 40
                // on the same date give T_FATTURATO 100 and T_INCASSATO 40.
                string queryString = "SELECT TEMP_DB_TOTALI.DATAVALORE, SUM(TEMP_DB_TOTALI.FATTURATO) AS T_FATTURATO, SUM(TEMP_DB_TOTALI.INCASSATO) AS T_INCASSATO " +
                        " FROM (SELECT MVDATDOC as DATAVALORE, SUM([" + lastAzienda + "DOC_DETT].MVVALRNT) AS FATTURATO, 0 AS INCASSATO  " +
                        " FROM ((( " +
                        " [" + lastAzienda + "DOC_MAST] INNER JOIN [" + lastAzienda + "DOC_DETT] ON [" + lastAzienda + "DOC_MAST].MVSERIAL = [" + lastAzienda + "DOC_DETT].MVSERIAL)  " +
                        " LEFT JOIN  [" + lastAzienda + "ART_ICOL] ON [" + lastAzienda + "DOC_DETT].MVCODART = [" + lastAzienda + "ART_ICOL].ARCODICE)  " +
                        "  INNER JOIN [" + lastAzienda + "TIP_DOC] ON [" + lastAzienda + "DOC_MAST].MVTIPDOC = [" + lastAzienda + "TIP_DOC].TDTIPDOC)  " +
                        " WHERE ([" + lastAzienda + "DOC_MAST].MVDATDOC >= DateAdd('d', -" + pDaysNumb + ", #" + pDataQuery + "#)) AND ([" + lastAzienda + "DOC_MAST].MVDATDOC <= #" + pDataQuery + "#)  " +
                        "  AND ([" + lastAzienda + "DOC_MAST].MVTIPCON = 'C') AND ([" + lastAzienda + "DOC_MAST].MVFLVEAC = 'V')  " +
                        " AND ([" + lastAzienda + "DOC_MAST].MVANNULL = 0)" +
                        "  AND ([" + lastAzienda + "TIP_DOC].TDMOVVAL = '+' OR [" + lastAzienda + "TIP_DOC].TDMOVVAL = '-' OR ([" + lastAzienda + "TIP_DOC].TDFATDIF=1) )  " +
                        "  AND ([" + lastAzienda + "TIP_DOC].TDFLACCO <> 'S')  " +
                        " AND NOT EXISTS (SELECT  MVSERIAL FROM [" + lastAzienda + "DOC_MAST] DOCMAST_2 WHERE [" + lastAzienda + "DOC_MAST].MVRIFFAD = DOCMAST_2.MVSERIAL) " +
                        " AND (TDFORVAL = 0) " +
                        " GROUP BY MVDATDOC " +
                        " UNION " +
                        " SELECT " + lastAzienda + "PAR_TITE.PTDATSCA as DATAVALORE, 0 as FATTURATO, Sum(" + lastAzienda + "PAR_TITE.PTIMPORT) AS INCASSATO  " +
                        " FROM ((" + lastAzienda + "PAR_TITE LEFT JOIN " + lastAzienda + "DOC_MAST ON " + lastAzienda + "PAR_TITE.PTSERDOC = " + lastAzienda + "DOC_MAST.MVSERIAL) " +
                        " LEFT JOIN  " + lastAzienda + "TIP_DOC ON " + lastAzienda + "DOC_MAST.MVTIPDOC = " + lastAzienda + "TIP_DOC.TDTIPDOC) " +
                        "  LEFT JOIN " + lastAzienda + "CONTI ON (" + lastAzienda + "PAR_TITE.PTTIPCON = " + lastAzienda + "CONTI.ANTIPCON) AND (" + lastAzienda + "PAR_TITE.PTCODCON = " + lastAzienda + "CONTI.ANCODICE) " +
                        "  WHERE (((" + lastAzienda + "TIP_DOC.TDFLVEAC)='V') AND ((" + lastAzienda + "PAR_TITE.PTFLTIPO)='S') " +
                        "  AND ((" + lastAzienda + "PAR_TITE.PTDATSCA)>=  DateAdd('d', -" + pDaysNumb + ", #" + pDataQuery + "#) And (" + lastAzienda + "PAR_TITE.PTDATSCA)<=#" + pDataQuery + "#))  " +
                        " GROUP BY " + lastAzienda + "PAR_TITE.PTDATSCA) AS TEMP_DB_TOTALI " +
                        " GROUP BY TEMP_DB_TOTALI.DATAVALORE";

                OleDbCommand _Pri = new OleDbCommand();
                OleDbDataReader _Source = null;

                _Pri.CommandText = queryString;
                _Pri.Connection = pConnessDB;

                using (_Source = _Pri.ExecuteReader())
                {
                    if (_Source.HasRows)
                    {
                        _Vendite.Load(_Source);
                    }
                }
                _Source.Close();

                _Pri.Dispose();

                pConnessDB.Close();
            }
            catch (Exception exc)
            {
                string s = "errore: " + exc.Message;
                Log.Write(exc, false, true, "ERRORE: (Get_BillHistory - Proc.) - Errore in estrazione dati", "ERRORE");
            }

            // An error is logged and yields the table with only its three predeclared columns and
            // no rows, the same as an empty period.
            return _Vendite;
        }
    }
}
