/*
 * Turns operator scheduling data and website contact requests into records for the PRIMO
 * management database. GetJson_Operatori reads shift and exception DataTables and builds two JSON
 * strings for one operator. CreateNewContacts_FromWeb handles each downloaded contact row: it
 * calls GetIsNewContact to look for an existing STARTCONTI record, then either inserts a new
 * record or updates the matched one. When it inserts, it first takes a new code from
 * GetLastContactIndex. Every database call goes through the shared accessoDatabase.m_ConnectionSQL
 * connection. The insert and update commands do not open it themselves; they rely on
 * GetIsNewContact, which runs first for each row and opens the connection if it is closed.
 */
using Newtonsoft.Json;
using PRIMOGetWeb;
using PRIMOGetWeb.DBManager;
using PRIMOSync_WebCalendar.Utils.Lib;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace PRIMOSync_WebCalendar.DBManager
{
    public partial class PrimoParser
    {
        /// <summary>
        /// Returns exactly two strings, in order: the operator info object wrapped under an "info"
        /// key, then one text that joins the shift, exception and pause JSON fragments. Only rows
        /// whose IDOPERATORE equals pIdOperatore are used from both tables. pSezione, pSottosezione
        /// and pJsonCompleto are not read here. Field&lt;T&gt; throws if a column holds a different
        /// type or DBNull, for example a non-int IDOPERATORE or a NULL PERMESSO.
        /// </summary>
        public List<string> GetJson_Operatori(DataTable pDtTurni, DataTable pDtEccezioni, Operatori pObjOperatori, int pIdOperatore, string pSezione, string pSottosezione, bool pJsonCompleto)
        {
            string jsonParser = string.Empty;
            string jsonWorkTime = string.Empty;
            string jsonExceptions = string.Empty;
            string jsonPause = string.Empty;
            List<string> listJsonOperatori = new List<string>();
            string noorderBy = string.Empty;

            // CREAZIONE JSON OPERATORI
            jsonParser = JsonConvert.SerializeObject(pObjOperatori, Newtonsoft.Json.Formatting.Indented);
            // The indented serialization of pObjOperatori is wrapped as { "info" : <object> }, so
            // the first list element is a JSON object with a single key.
            noorderBy = "{  \"info\" :";
            jsonParser = noorderBy + jsonParser;
            jsonParser = jsonParser + "  }";
            listJsonOperatori.Add(jsonParser);

            // CREAZIONE JSON TURNI
            var elencoTurni = (from turni in pDtTurni.AsEnumerable()
                               where turni.Field<int>("IDOPERATORE") == pIdOperatore
                               orderby DateTime.Parse(turni.Field<string>("FromDayDate")), turni.Field<Int16>("DayNumberTurno")
                               select new OperatorWorktime
                               {
                                   WorkFromDate = Convert.ToString(turni.Field<string>("FromDayDate")),
                                   Work_DayNumber = Convert.ToString(turni.Field<Int16>("DayNumberTurno")),
                                   Work_StartFrom_1 = Convert.ToString(turni.Field<string>("1-FromHour")),
                                   Work_StartTo_1 = Convert.ToString(turni.Field<string>("1-ToHour")),
                                   Work_StartFrom_2 = Convert.ToString(turni.Field<string>("2-FromHour")),
                                   Work_StartTo_2 = Convert.ToString(turni.Field<string>("2-ToHour"))
                               }).ToList();
            // The shifts are ordered by FromDayDate parsed with DateTime.Parse under the current
            // culture, then by DayNumberTurno. For example, two shifts on the same date with
            // DayNumberTurno 2 and 1 come out as 1 then 2. A date string that does not parse
            // throws from inside the query.
            jsonWorkTime = WorkOperator_ToJSON(elencoTurni);

            // CREAZIONE JSON ECCEZIONI
            var elencoExceptions = (from eccezioni in pDtEccezioni.AsEnumerable()
                                    where eccezioni.Field<int>("IDOPERATORE") == pIdOperatore
                                        && eccezioni.Field<byte>("PERMESSO") == 0
                                    select new OperatorExceptions
                                    {
                                        // Exceptions and pauses come from the same table and are
                                        // split by PERMESSO: 0 marks an exception with two time
                                        // slots, and 1 marks a pause (handled below).
                                        ExpDate = eccezioni.Field<string>("FromDayDate"),
                                        StartFrom_1 = eccezioni.Field<string>("1-FromHour"),
                                        StartTo_1 = eccezioni.Field<string>("1-ToHour"),
                                        StartFrom_2 = eccezioni.Field<string>("2-FromHour"),
                                        StartTo_2 = eccezioni.Field<string>("2-ToHour")
                                    }).ToList();
            jsonExceptions = ExceptionOperator_ToJSON(elencoExceptions);

            // CREAZIONE JSON PAUSE
            var elencoPause = (from pause in pDtEccezioni.AsEnumerable()
                               where pause.Field<int>("IDOPERATORE") == pIdOperatore
                                     && pause.Field<byte>("PERMESSO") == 1
                               select new OperatorPause
                               {
                                   // A pause carries only the first time slot (1-FromHour /
                                   // 1-ToHour); the second-slot columns of PERMESSO = 1 rows are
                                   // ignored.
                                   PauseDate = pause.Field<string>("FromDayDate"),
                                   PauseFrom = pause.Field<string>("1-FromHour"),
                                   PauseTo = pause.Field<string>("1-ToHour"),
                               }).ToList();
            jsonPause = PauseOperator_ToJSON(elencoPause);

            // TUTTI I JSON DA ARRAY A STRINGA
            noorderBy = "{ " + jsonWorkTime + ", " + jsonExceptions + ", " + jsonPause; ;
            noorderBy = noorderBy + "  }";
            noorderBy = noorderBy + "  }";
            listJsonOperatori.Add(noorderBy);

            // RITORNO NELL'OPERATORE PRENOTAZIONI
            return listJsonOperatori;
        }


        /// <summary>
        /// Processes every row of pDTContacts. For each row, GetIsNewContact searches STARTCONTI by
        /// email and phone. With no match, a new "C" record is inserted under a freshly numbered,
        /// zero-padded code. With a match, the existing record's notes, flag and dates are updated.
        /// Each processed row adds one CompanyNewContacts entry that pairs its RegistrationId with
        /// the inserted or matched code. Any exception stops the loop, is logged, and the entries
        /// built so far are returned. An empty table returns an empty list and writes no log lines.
        /// </summary>
        public List<CompanyNewContacts> CreateNewContacts_FromWeb(DataTable pDTContacts)
        {
            // CREO I NUOVI NOMINATIVI NEL GESTIONALE PRIMO

            #region Query Inserimento Dati 
            string queryAdd = @"INSERT INTO STARTCONTI (ANTIPCON,ANCODICE,ANDESCRI,ANDESCR2,ANLOCALI,ANPROVIN,ANTELEFO,  ANNUMCEL,ANCODLIS,AN__NOTE,AN_EMAIL,UTCC,UTCV,UTDC,UTDV,ANCAUTRA,ANDATNAS,AN_SESSO,ANSMSCOM,ANSMSPRO,ANCONINC,  ANPROFES,ANSOCNET,ANORIGIN,ANSMSCNZ,ANPOTENZ,ANWHATSA,ANFLOBSO,  ANINDIRI,AN___CAP,ANTELFAX,ANCODFIS,ANPARIVA,ANCODPAG,ANCODBAN,ANINDWEB,ANCODIVA,ANCODSPE,AN_PORTO,ANSPEDIZ,  ANPRZIVA,ANFIDCAR,  ANFABOOK,ANTWITTE,AN_SKYPE,ANSCOSER,ANSCOART,ANFLESPR,ANPERS01,ANPERS02,ANPERS03,ANPERS04,ANPERS05,ANPERS06,ANPERS07,ANPERS08,ANPERS09, ANCONHOT,ANFATT_A,ANTELEF2,ANOPEPRE,ANMSGAPP,ANRIFERI,ANNOMEAN,ANCOGNAN,ANOPZ_01,ANOPZ_02,ANWToken,ANWMachine,ANWSUsr,ANWUPS,ANFL_WEB) " +
                " VALUES (@ANTIPCON,@ANCODICE,@ANDESCRI,@ANDESCR2,@ANLOCALI,@ANPROVIN,@ANTELEFO,  @ANNUMCEL,@ANCODLIS,@AN__NOTE,@AN_EMAIL,@UTCC,@UTCV,@UTDC,@UTDV,@ANCAUTRA,@ANDATNAS,@AN_SESSO,@ANSMSCOM,@ANSMSPRO,@ANCONINC,  @ANPROFES,@ANSOCNET,@ANORIGIN,@ANSMSCNZ,@ANPOTENZ,@ANWHATSA,@ANFLOBSO,  @ANINDIRI,@AN___CAP,@ANTELFAX,@ANCODFIS,@ANPARIVA,@ANCODPAG,@ANCODBAN,@ANINDWEB,@ANCODIVA,@ANCODSPE,@AN_PORTO,@ANSPEDIZ,  @ANPRZIVA,@ANFIDCAR,  @ANFABOOK, @ANTWITTE, @AN_SKYPE, @ANSCOSER, @ANSCOART, @ANFLESPR, @ANPERS01, @ANPERS02, @ANPERS03, @ANPERS04, @ANPERS05, @ANPERS06, @ANPERS07, @ANPERS08, @ANPERS09, @ANCONHOT,@ANFATT_A,@ANTELEF2,@ANOPEPRE,@ANMSGAPP,@ANRIFERI,@ANNOMEAN,@ANCOGNAN,@ANOPZ_01,@ANOPZ_02,@ANWToken,@ANWMachine,@ANWSUsr,@ANWUPS,@ANFL_WEB) ";
            #endregion

            #region UPDATE Dati  
            // The update only touches ANPOTENZ, notes, ANDATNAS and UTCV, and it finds the record
            // by the ANTIPCON/ANCODICE pair returned from GetIsNewContact.
            string queryUpdate = @"UPDATE STARTCONTI SET  ANPOTENZ=@ANPOTENZ, AN__NOTE=@AN__NOTE, ANDATNAS=@ANDATNAS, UTCV=@UTCV  WHERE ANTIPCON=@ANTIPCON AND ANCODICE=@ANCODICE ";
            #endregion

            int newPrimoContactCode = 0;
            // Counts inserts only, for the closing log line. As a byte with default unchecked
            // arithmetic, it wraps back to 0 after 255 inserts.
            byte newContactsCount = 0;
            string newContactCode = string.Empty;
            string sourceName = string.Empty;
            string note = string.Empty;
            List<string> retList = new List<string>();
            string regId = string.Empty;
            List<CompanyNewContacts> retListCompanyNewContacts = new List<CompanyNewContacts>();
            // One instance exists before the loop. After each row it is added to the result and
            // set to null, and the next row creates a new one, so no two list entries share the
            // same object.
            CompanyNewContacts itemCompanyNewContacts = new CompanyNewContacts();

            try
            {
                SqlCommand cmdUpdate = new SqlCommand();
                if (pDTContacts.Rows.Count > 0)
                {
                    Log.Write(null, false, false, " *** START - New Contacts - Web", " [ UFFICIO ] ");

                    foreach (DataRow row in pDTContacts.Rows)
                    {
                        // The same telefono value is passed as both the phone and the mobile
                        // argument, so that one number is compared against both the ANTELEFO and
                        // ANNUMCEL columns.
                        retList = GetIsNewContact(row["email"].ToString(), row["telefono"].ToString(), row["telefono"].ToString());

                        #region Composizione campo NOTE
                        // note grows by concatenation, so it must start empty for every row; the
                        // reset after each row makes sure of that.
                        note = note + "Dati contatto" + Environment.NewLine;
                        note = note + "Dati Nominativo: " + row["nome_cognome"].ToString() + Environment.NewLine;
                        note = note + "Azienda: " + row["azienda"].ToString() + Environment.NewLine;
                        note = note + "Email: " + row["email"].ToString() + Environment.NewLine;
                        note = note + "Telefono: " + row["telefono"].ToString() + Environment.NewLine;
                        note = note + "Città: " + row["citta"].ToString() + "(" + row["provincia"].ToString() + ")" + Environment.NewLine;

                        note = note + "Coupon: " + Environment.NewLine;

                        note = note + "Riferimento: " + row["versione"].ToString() + Environment.NewLine;
                        note = note + "Come ci hai conosciuti: " + row["analisi"].ToString() + Environment.NewLine;
                        note = note + "Data e ora: " + row["data_ora_download"].ToString() + Environment.NewLine;
                        // The checkbox fields become "V" only when the value is exactly "on"; any
                        // other value, including "ON", leaves them blank.
                        note = note + "Privacy: " + (row["pr_checkbox_privacy"].ToString() == "on" ? "V" : "") + Environment.NewLine;
                        note = note + "Marketing: " + (row["pr_checkbox_marketing"].ToString() == "on" ? "V" : "") + Environment.NewLine;
                        note = note + "Messaggio dal sito: " + row["richiesta"].ToString() + Environment.NewLine;
                        regId = row["RegistrationId"].ToString();
                        #endregion

                        // GetIsNewContact returns null when its query fails. Null is tested
                        // first, and such a row is handled as a new contact.
                        if (retList == null || retList.Count == 0)
                        {
                            // Each insert advances the STARTINDICI counter through
                            // GetLastContactIndex. This happens before the code is padded.
                            newPrimoContactCode = GetLastContactIndex();
                            // quanti is the number of leading zeros. For example, with AZLENCOD =
                            // 6 and counter 42, quanti = 6 - 2 = 4 and the code is "000042". If
                            // the number has more digits than AZLENCOD, quanti is negative,
                            // Enumerable.Repeat throws, and the outer catch ends processing.
                            int quanti = DatiAzienda.AZLENCOD - newPrimoContactCode.ToString().Length;
                            newContactCode = @String.Concat(Enumerable.Repeat("0", quanti)) + newPrimoContactCode.ToString();
                            if (row["versione"].ToString().Length > 0)
                            {
                                // The checks run in this order and the first substring that
                                // matches wins. For example, "Primo Food POS" lowercased contains
                                // "food" before "pos" is tested, so the result is PRMFD. Because
                                // "pos" is matched anywhere in the text, any version containing
                                // those three letters gets PRMPS. An empty versione falls to
                                // "ALTRO".
                                if (row["versione"].ToString().ToLower().Contains("doctor"))
                                {
                                    sourceName = "PRMDR";   // cod Canale di vendita
                                }

                                else if (row["versione"].ToString().ToLower().Contains("wellness"))
                                {
                                    sourceName = "PRMBW";   // cod Canale di vendita
                                }

                                else if (row["versione"].ToString().ToLower().Contains("food"))
                                {
                                    sourceName = "PRMFD";   // cod Canale di vendita
                                }

                                else if (row["versione"].ToString().ToLower().Contains("hair"))
                                {
                                    sourceName = "PRMHA";   // cod Canale di vendita
                                }

                                else if (row["versione"].ToString().ToLower().Contains("pos"))
                                {
                                    sourceName = "PRMPS";   // cod Canale di vendita
                                }

                                else
                                {
                                    sourceName = "ALTRO";
                                }

                            }
                            else
                                sourceName = "ALTRO";

                            // The insert command does not open the connection itself.
                            // GetIsNewContact and GetLastContactIndex, called earlier for this
                            // row, open it if it is closed.
                            cmdUpdate.CommandType = CommandType.Text;
                            cmdUpdate.Connection = accessoDatabase.m_ConnectionSQL;
                            cmdUpdate.CommandText = queryAdd;

                            // Clearing is needed because cmdUpdate is reused across rows and
                            // branches; leftover parameters from the previous row would otherwise
                            // collide with the new Add calls.
                            cmdUpdate.Parameters.Clear();


                            cmdUpdate.Parameters.Add("@ANTIPCON", SqlDbType.VarChar).Value = "C";
                            cmdUpdate.Parameters.Add("@ANCODICE", SqlDbType.VarChar).Value = newContactCode;
                            // The emptiness tests use the untrimmed values, so a field of spaces
                            // counts as present. The combined "azienda nome_cognome" is cut to 60
                            // characters. For example, a 50-character company plus a space plus a
                            // 20-character name (71 total) keeps only its first 60 characters.
                            if (row["azienda"].ToString().Length > 0 && row["nome_cognome"].ToString().Length > 0)
                            {
                                cmdUpdate.Parameters.Add("@ANDESCRI", SqlDbType.VarChar).Value = (((row["azienda"].ToString().Trim() + " " + row["nome_cognome"].ToString().Trim()).Length > 60) ? (row["azienda"].ToString().Trim() + " " + row["nome_cognome"].ToString().Trim()).Substring(0, 60) : row["azienda"].ToString().Trim() + " " + row["nome_cognome"].ToString().Trim());
                            }
                            else
                            {
                                // When either part is missing, only the trimmed company goes in,
                                // without the 60-character cut. An empty company with a present
                                // name gives an empty description.
                                cmdUpdate.Parameters.Add("@ANDESCRI", SqlDbType.VarChar).Value = (row["azienda"].ToString().Trim());
                            }

                            if (row["nome_cognome"].ToString().Length > 0)
                            {
                                // The name is trimmed, then cut to 40 characters. When it is
                                // empty, the fixed placeholder text is stored instead.
                                cmdUpdate.Parameters.Add("@ANDESCR2", SqlDbType.VarChar).Value = (((row["nome_cognome"].ToString().Trim()).Length > 40) ? row["nome_cognome"].ToString().Trim().Substring(0, 40) : row["nome_cognome"].ToString().Trim());
                            }
                            else
                            {
                                cmdUpdate.Parameters.Add("@ANDESCR2", SqlDbType.VarChar).Value = ("--- NON INDICATO ---");
                            }

                            if (row["citta"].ToString().Length > 0)
                            {
                                cmdUpdate.Parameters.Add("@ANLOCALI", SqlDbType.VarChar).Value = (((row["citta"].ToString().Trim()).Length > 30) ? row["citta"].ToString().Trim().Substring(0, 30) : row["citta"].ToString().Trim());
                            }
                            else
                            {
                                cmdUpdate.Parameters.Add("@ANLOCALI", SqlDbType.VarChar).Value = ("");
                            }

                            if (row["provincia"].ToString().Length > 0)
                            {
                                // Unlike the other fields, the province is cut to 3 characters
                                // before trimming. For example, " MI " (length 4) becomes " MI"
                                // and then "MI".
                                cmdUpdate.Parameters.Add("@ANPROVIN", SqlDbType.NVarChar).Value = (((row["provincia"].ToString().Trim()).Length > 3) ? row["provincia"].ToString().Substring(0, 3).Trim() : row["provincia"].ToString().Trim());
                            }
                            else
                            {
                                cmdUpdate.Parameters.Add("@ANPROVIN", SqlDbType.NVarChar).Value = ("");
                            }

                            if (row["telefono"].ToString().Length > 0)
                            {
                                // A number starting with "0" goes to the landline column; any
                                // other number goes to the mobile column, and the column not used
                                // gets "". Either way the value is cut to 25 characters. A
                                // telefono made only of spaces trims to "", so Substring(0, 1)
                                // throws and processing ends in the catch.
                                if (
                                    row["telefono"].ToString().Trim().Substring(0, 1) == "0")
                                {
                                    cmdUpdate.Parameters.Add("@ANTELEFO", SqlDbType.VarChar).Value = (((row["telefono"].ToString().Trim()).Length > 25) ? row["telefono"].ToString().Trim().Substring(0, 25) : row["telefono"].ToString().Trim());
                                    cmdUpdate.Parameters.Add("@ANNUMCEL", SqlDbType.VarChar).Value = ("");
                                }
                                else
                                {
                                    cmdUpdate.Parameters.Add("@ANTELEFO", SqlDbType.VarChar).Value = ("");
                                    cmdUpdate.Parameters.Add("@ANNUMCEL", SqlDbType.VarChar).Value = (((row["telefono"].ToString().Trim()).Length > 25) ? row["telefono"].ToString().Trim().Substring(0, 25) : row["telefono"].ToString().Trim());
                                }

                            }
                            else
                            {
                                cmdUpdate.Parameters.Add("@ANTELEFO", SqlDbType.VarChar).Value = ("");
                                cmdUpdate.Parameters.Add("@ANNUMCEL", SqlDbType.VarChar).Value = ("");
                            }

                            // The sales-channel code chosen from versione is stored in ANCODLIS.
                            cmdUpdate.Parameters.Add("@ANCODLIS", SqlDbType.VarChar).Value = sourceName;

                            // The full note built above is stored untruncated, so it holds every
                            // form field of the request.
                            cmdUpdate.Parameters.Add("@AN__NOTE", SqlDbType.VarChar).Value = note;
                            if (row["email"].ToString().Length > 0)
                            {
                                // The email is trimmed and cut to 254 characters.
                                cmdUpdate.Parameters.Add("@AN_EMAIL", SqlDbType.VarChar).Value = (((row["email"].ToString().Trim()).Length > 254) ? row["email"].ToString().Trim().Substring(0, 254) : row["email"].ToString().Trim());
                            }
                            else
                            {
                                cmdUpdate.Parameters.Add("@AN_EMAIL", SqlDbType.VarChar).Value = ("");
                            }

                            cmdUpdate.Parameters.Add("@UTCC", SqlDbType.Int).Value = 8;
                            cmdUpdate.Parameters.Add("@UTCV", SqlDbType.Int).Value = 0;
                            // The creation and change timestamps receive formatted date strings;
                            // SqlClient converts them to the DateTime parameter type.
                            cmdUpdate.Parameters.Add("@UTDC", SqlDbType.DateTime).Value = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                            cmdUpdate.Parameters.Add("@UTDV", SqlDbType.DateTime).Value = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

                            cmdUpdate.Parameters.Add("@ANCAUTRA", SqlDbType.VarChar).Value = "FREE";
                            // ANDATNAS is set to today's date, with no time part, on insert; the
                            // update branch sets it the same way.
                            cmdUpdate.Parameters.Add("@ANDATNAS", SqlDbType.DateTime).Value = DateTime.Now.ToString("yyyy-MM-dd");
                            cmdUpdate.Parameters.Add("@AN_SESSO", SqlDbType.VarChar).Value = "F";
                            cmdUpdate.Parameters.Add("@ANSMSCOM", SqlDbType.VarChar).Value = "S";
                            cmdUpdate.Parameters.Add("@ANSMSPRO", SqlDbType.VarChar).Value = "S";
                            cmdUpdate.Parameters.Add("@ANCONINC", SqlDbType.VarChar).Value = "NO";
                            cmdUpdate.Parameters.Add("@ANPROFES", SqlDbType.VarChar).Value = "DIRN";
                            cmdUpdate.Parameters.Add("@ANSOCNET", SqlDbType.VarChar).Value = "001";
                            cmdUpdate.Parameters.Add("@ANORIGIN", SqlDbType.VarChar).Value = "DOWNS";
                            cmdUpdate.Parameters.Add("@ANSMSCNZ", SqlDbType.VarChar).Value = "S";

                            cmdUpdate.Parameters.Add("@ANPOTENZ", SqlDbType.VarChar).Value = "S";
                            cmdUpdate.Parameters.Add("@ANWHATSA", SqlDbType.VarChar).Value = "S";

                            cmdUpdate.Parameters.Add("@ANFLOBSO", SqlDbType.VarChar).Value = "NO";
                            cmdUpdate.Parameters.Add("@ANINDIRI", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@AN___CAP", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANTELFAX", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCODFIS", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPARIVA", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCODPAG", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCODBAN", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANINDWEB", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCODIVA", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCODSPE", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@AN_PORTO", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANSPEDIZ", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPRZIVA", SqlDbType.TinyInt).Value = 0;

                            cmdUpdate.Parameters.Add("@ANFIDCAR", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANFABOOK", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANTWITTE", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@AN_SKYPE", SqlDbType.VarChar).Value = "";

                            cmdUpdate.Parameters.Add("@ANSCOSER", SqlDbType.Money).Value = 0;
                            cmdUpdate.Parameters.Add("@ANSCOART", SqlDbType.Money).Value = 0;
                            cmdUpdate.Parameters.Add("@ANFLESPR", SqlDbType.TinyInt).Value = 0;

                            cmdUpdate.Parameters.Add("@ANPERS01", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS02", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS03", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS04", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS05", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS06", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS07", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS08", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANPERS09", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCONHOT", SqlDbType.VarChar).Value = "N";
                            cmdUpdate.Parameters.Add("@ANFATT_A", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANTELEF2", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANOPEPRE", SqlDbType.Int).Value = 0;
                            cmdUpdate.Parameters.Add("@ANMSGAPP", SqlDbType.VarChar).Value = "N";

                            cmdUpdate.Parameters.Add("@ANRIFERI", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANNOMEAN", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANCOGNAN", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANOPZ_01", SqlDbType.VarChar).Value = "NO";
                            cmdUpdate.Parameters.Add("@ANOPZ_02", SqlDbType.VarChar).Value = "NO";

                            cmdUpdate.Parameters.Add("@ANWToken", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANWMachine", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANWSUsr", SqlDbType.VarChar).Value = "";
                            cmdUpdate.Parameters.Add("@ANWUPS", SqlDbType.VarChar).Value = "";

                            cmdUpdate.Parameters.Add("@ANFL_WEB", SqlDbType.TinyInt).Value = 0;

                            // One insert per new contact; an SQL error here goes to the catch and
                            // ends the whole batch.
                            cmdUpdate.ExecuteNonQuery();

                            // Chiusura del comando
                            cmdUpdate.Dispose();

                            // The insert is logged both as a general log line and, through
                            // WriteNewContact, with its note, new code and RegistrationId.
                            newContactsCount++;
                            Log.Write(null, false, false, " INSERT - New Contacts - Code: " + newContactCode, " [ UFFICIO ] ");
                            Log.WriteNewContact(note, newContactCode, regId, false, false, false);

                            // The null check is needed from the second row onward, because the
                            // object is set to null after every row.
                            if (itemCompanyNewContacts == null)
                            {
                                itemCompanyNewContacts = new CompanyNewContacts();
                            }

                            itemCompanyNewContacts.REG_ID = regId;
                            itemCompanyNewContacts.NEW_ANCODICE = newContactCode;
                            retListCompanyNewContacts.Add(itemCompanyNewContacts);
                            itemCompanyNewContacts = null;

                            // Resetting these keeps a later row from reusing this row's code,
                            // channel or registration id.
                            newContactCode = "";
                            sourceName = "";
                            regId = "";
                        }
                        else
                        {
                            // An existing contact was found: retList[0] is its ANCODICE and
                            // retList[1] is its stored AN__NOTE.
                            cmdUpdate.CommandType = CommandType.Text;
                            cmdUpdate.Connection = accessoDatabase.m_ConnectionSQL;
                            cmdUpdate.CommandText = queryUpdate;
                            cmdUpdate.Parameters.Clear();

                            // The new request text comes first, then a line of asterisks, then the
                            // existing notes. Each repeated request therefore adds a block in
                            // front of the older history.
                            note = note + "**************" + Environment.NewLine;
                            note += retList[1].ToString();
                            cmdUpdate.Parameters.Add("@ANPOTENZ", SqlDbType.VarChar).Value = "S";
                            cmdUpdate.Parameters.Add("@AN__NOTE", SqlDbType.VarChar).Value = note;
                            cmdUpdate.Parameters.Add("@ANDATNAS", SqlDbType.DateTime).Value = DateTime.Now.ToString("yyyy-MM-dd");
                            cmdUpdate.Parameters.Add("@UTCV", SqlDbType.Int).Value = 8;

                            cmdUpdate.Parameters.Add("@ANTIPCON", SqlDbType.VarChar).Value = "C";
                            // Only the record with type "C" and the matched code is updated.
                            cmdUpdate.Parameters.Add("@ANCODICE", SqlDbType.VarChar).Value = retList[0].ToString();
                            cmdUpdate.ExecuteNonQuery();

                            // Chiusura del comando
                            cmdUpdate.Dispose();

                            Log.Write(null, false, false, " UPDATE - Contacts - Code: " + retList[0].ToString(), " [ UFFICIO ] ");

                            if (itemCompanyNewContacts == null)
                            {
                                itemCompanyNewContacts = new CompanyNewContacts();
                            }

                            itemCompanyNewContacts.REG_ID = regId;
                            // For a matched contact, the result carries the existing code rather
                            // than a new one, so callers receive a code for every row whichever
                            // branch ran.
                            itemCompanyNewContacts.NEW_ANCODICE = retList[0].ToString();
                            retListCompanyNewContacts.Add(itemCompanyNewContacts);
                            itemCompanyNewContacts = null;


                            retList = null;
                            regId = "";
                        }

                        // Clears the accumulated note so the next row's text does not include this
                        // row's.
                        note = "";
                    }

                    // The end line reports only the inserts; updated rows are not counted.
                    Log.Write(null, false, false, " *** END - New Contacts-N. " + newContactsCount, " [ UFFICIO ] ");
                }


                // Entries appear in the same order as the rows of pDTContacts.
                return retListCompanyNewContacts;
            }

            catch (Exception ex)
            {
                // newContactCode holds the code of the row being inserted when the failure
                // occurred, or "" if it failed before a code was assigned or in the update branch.
                // The list returned holds only the rows finished before the failure.
                string errore = "errore: " + ex.Message;
                Log.Write(ex, false, true, "ERRORE: (CreateNewContacts_FromWeb) - (code:" + newContactCode + ")" + errore, "< ERRORE NUOVO CONTATTO >");
                return retListCompanyNewContacts;
            }
        }

        /// <summary>
        /// Reads the "C" counter from STARTINDICI, adds 1, writes the new value back and returns
        /// it. For example, a stored value of 41 returns 42 and leaves 42 in the table. If no "C"
        /// row exists, the result is 0 and the UPDATE matches no row. The read and the write are
        /// two separate commands.
        /// </summary>
        public int GetLastContactIndex()
        {
            int idLastCoupon = 0;

            try
            {
                string queryGetIndexPrimoUser = "Select [Progressivo] from STARTINDICI where [DesProgressivo]='C'";

                // Opens the shared connection only when it is closed, so a connection already open
                // is used as is.
                if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                    accessoDatabase.m_ConnectionSQL.Open();

                SqlCommand cmdGetIndexPrimoUser = new SqlCommand();
                SqlDataReader readerIndexGetIndexPrimoUser = null;

                cmdGetIndexPrimoUser.CommandText = queryGetIndexPrimoUser;
                cmdGetIndexPrimoUser.Connection = accessoDatabase.m_ConnectionSQL;

                using (readerIndexGetIndexPrimoUser = cmdGetIndexPrimoUser.ExecuteReader())
                {
                    if (readerIndexGetIndexPrimoUser.HasRows)
                    {
                        readerIndexGetIndexPrimoUser.Read();
                        // The column is cast straight to int, so it must be a non-null integer;
                        // otherwise the catch returns 0.
                        idLastCoupon = (int)readerIndexGetIndexPrimoUser["Progressivo"];

                        idLastCoupon = idLastCoupon + 1;
                    }
                }

                // Chiusura lettore dati
                readerIndexGetIndexPrimoUser.Close();
                cmdGetIndexPrimoUser.Dispose();

                // Aggiornamento Index di STARTINDICI per Utenti PrimoUser
                cmdGetIndexPrimoUser.CommandType = CommandType.Text;
                cmdGetIndexPrimoUser.Connection = accessoDatabase.m_ConnectionSQL;
                // The same command object is set up again with the UPDATE text, and the counter
                // value gets a new parameter.
                queryGetIndexPrimoUser = "UPDATE STARTINDICI Set Progressivo=@Progressivo where [DesProgressivo]='C'";
                cmdGetIndexPrimoUser.CommandText = queryGetIndexPrimoUser;

                cmdGetIndexPrimoUser.Parameters.Clear();
                cmdGetIndexPrimoUser.Parameters.Add("@Progressivo", System.Data.SqlDbType.Int).Value = idLastCoupon;
                // The incremented value is stored before it is returned, so the next call starts
                // from it.
                cmdGetIndexPrimoUser.ExecuteNonQuery();

                cmdGetIndexPrimoUser.Dispose();


                return idLastCoupon;
            }
            catch (Exception)
            {
                // On failure the method returns whatever value had been computed: 0 if the read
                // failed, or the incremented value if only the UPDATE failed.
                return idLastCoupon;
            }
        }

        /// <summary>
        /// Looks up one existing STARTCONTI record by email and phone. On a match it returns a
        /// two-item list, [ANCODICE, AN__NOTE]. With no match it returns an empty list, and on any
        /// exception it returns null. With several matches, TOP 1 with ORDER BY ANCODICE DESC picks
        /// the highest code in string order. Codes written by CreateNewContacts_FromWeb are
        /// zero-padded to one width, so among those the string order matches the numeric order.
        /// </summary>
        public List<string> GetIsNewContact(string pEmail, string pTelefono, string pCellulare)
        {
            List<string> ret = new List<string>();

            try
            {
                string query = "SELECT TOP 1 ANCODICE, AN__NOTE from STARTCONTI ";
                // The email clause, or an always-false one when the email is empty, always comes
                // first, so the optional phone clauses can be joined to it with OR.
                query = query + (pEmail.Length > 0 ? " WHERE (AN_EMAIL like @AN_EMAIL) " : " WHERE (1 = 0) ");

                // The phone clauses are added only for values longer than 6 characters. For
                // example, "3331234" (7 characters) also searches both phone columns, while
                // "123456" relies on the email alone.
                if (pTelefono.Length > 6)
                    query = query + " OR (ANTELEFO like @ANTELEFO) OR (ANNUMCEL like @ANNUMCEL) ";

                // Sorting descending by code makes TOP 1 return the highest matching code.
                query = query + " ORDER BY ANCODICE DESC";

                if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed)
                    accessoDatabase.m_ConnectionSQL.Open();

                SqlCommand cmdSelect = new SqlCommand();
                SqlDataReader readerIndexSelect = null;

                cmdSelect.CommandText = query;
                cmdSelect.Connection = accessoDatabase.m_ConnectionSQL;

                cmdSelect.Parameters.Clear();
                // LIKE with % on both sides matches the value anywhere in the column. An empty
                // email leaves the email clause out of the query, so it matches no record.
                cmdSelect.Parameters.AddWithValue("@AN_EMAIL", "%" + pEmail + "%");

                // The phone parameters are added whenever the phone is non-empty, which covers
                // every case where the phone clauses were added above.
                if (pTelefono.Length > 0)
                {
                    cmdSelect.Parameters.AddWithValue("@ANTELEFO", "%" + pTelefono + "%");
                    cmdSelect.Parameters.AddWithValue("@ANNUMCEL", "%" + pCellulare + "%");
                }

                using (readerIndexSelect = cmdSelect.ExecuteReader())
                {
                    if (readerIndexSelect.HasRows)
                    {
                        readerIndexSelect.Read();
                        // Both values are cast to string, so a NULL ANCODICE or AN__NOTE throws
                        // here and the catch returns null. The caller treats that as a new
                        // contact.
                        ret.Add((string)readerIndexSelect["ANCODICE"]);
                        ret.Add((string)readerIndexSelect["AN__NOTE"]);
                    }
                }

                // Chiusura lettore dati

                readerIndexSelect.Close();

                cmdSelect.Dispose();

                // An empty list means no record matched; the caller checks for it with Count == 0.
                return ret;
            }
            catch (Exception)
            {
                // Null tells the caller the lookup failed rather than found nothing.
                return null;
            }
        }
    }
}
