/*
 * Links a local accounting database, either an Access file over OleDb or SQL Server, to a remote
 * web service for electronic invoices. ParseDB must run first. It reads the INI configuration and
 * opens the connection held in the shared static accessoDatabase. It then loads the company record
 * and, unless demo or office mode is on, registers the machine with the server and reconciles the
 * access token, before it loads timers and connects the temporary database. Later methods branch
 * on the static TypeDB ("0" Access, "1" SQL Server) and use lastAzienda as a table-name prefix, so
 * they depend on ParseDB having set both. Invoices go out as JSON, and server replies come back as
 * purchase-invoice rows and as status updates written to the document table, together with a
 * bookmark that GetNextTimeID reads.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Configuration;
using System.Linq;
using System.Data.OleDb;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;
using ConnectorFE.Utils.Lib;
using ConnectorFE.SettingsINI;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ConnectorFE.DBManager
{
    /// <summary>
    /// Mixes per-instance results (the retry fields, the update lists, iVA) with static state
    /// shared by every instance. A value set by ParseDB on one instance, such as TypeDB,
    /// lastAzienda or DatiAzienda, is therefore seen by the static query helpers and by any other
    /// instance.
    /// </summary>
    public class PrimoParser
    {
        #region Variables
        /// <summary>
        /// Holds element 2 of a failed token call that returned no body. ParseDB clears it only on
        /// success, so a value from an earlier failed call stays until ParseDB succeeds.
        /// </summary>
        public string ConnectToServerError = "";
        /// <summary>
        /// Set to the current time plus five minutes, as "yyyy-MM-dd HH:mm:ss", when the token call
        /// fails without a body; ParseDB resets it to empty on success.
        /// </summary>
        public string NextRequestAccess = "";

        /// <summary>
        /// A single shared database manager; its m_ConnectionLocal (OleDb), m_ConnectionSQL
        /// (SqlClient) and m_ConnectTemp (OleDb temporary file) connections are opened and closed
        /// by the methods below around each operation.
        /// </summary>
        public static WDataManager accessoDatabase = new WDataManager();
        /// <summary>
        /// Shared HTTP helper; its _mainUri and _adminToken build and authorise every call here,
        /// and CallAPI_SendData returns a string list whose element 4 is read as the JSON body.
        /// </summary>
        public static NetDataManager accessoWeb = new NetDataManager();

        /// <summary>
        /// Set only when the temporary-database path setting is empty, to the file name of the
        /// configured database path without its extension.
        /// </summary>
        private static string nomeFileDatabaseLocale = "";
        /// <summary>
        /// Full path of the temporary Access file, always ending in \DB\WConnect.mdb once ParseDB
        /// succeeds.
        /// </summary>
        public static string nomeFileDatabaseTemp = "";


        /// <summary>
        /// Company code read from the INI AZIENDA section; queries prepend it to table names, e.g.
        /// code "X" makes DOC_MAST become XDOC_MAST.
        /// </summary>
        public static string lastAzienda = "";
        /// <summary>
        /// Not read or written anywhere in this class.
        /// </summary>
        public static string LastInvoiceSyncro = "";
        /// <summary>
        /// "1" selects SQL Server in ParseDB; the other methods treat "0" as Access and, in most
        /// places, anything else as SQL Server.
        /// </summary>
        public static string TypeDB = "";

        //Caricamento variabili per Modalità Demo/Office
        public static string MOD_OFFICE = "";
        /// <summary>
        /// Both mode flags are compared only with "T"; any other value, including empty, counts as
        /// off.
        /// </summary>
        public static string MOD_DEMO = "";

        //Risposta chiamata API
        static List<string> _resAPI = new List<string>();

        //Dati proprietà Azienda selezionata
        public static Azienda DatiAzienda = new Azienda();

        //Impostazioni allineamento
        public static int TimerSyncro = 0;
        /// <summary>
        /// Both timers are copied from the settings file only when ParseDB succeeds; until then
        /// they stay 0.
        /// </summary>
        public static int TimerSyncroBills = 0;

        //Dati informazioni IVA
        public static string DefaultAliquotaIva = "22";

        /// <summary>
        /// Typed lists for callers to fill; UpdateStateInvoices takes such a list as its argument.
        /// </summary>
        public List<TableStructure.objINVOICE> listInvoiceTOUpdate = new List<TableStructure.objINVOICE>();
        public List<TableStructure.objCUSTOMER> listCustomerTOUpdate = new List<TableStructure.objCUSTOMER>();

        /// <summary>
        /// Static initializer: runs once when the class is first used, so before any sync call it
        /// holds that start time; GetDataForJson and GetDataForSyncro overwrite it with each sync
        /// date.
        /// </summary>
        public static string LastSyncroDatetime = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

        //Dati informazioni IVA
        public TableStructure.objIVA iVA = new TableStructure.objIVA();



        #endregion

        #region Methods
        /// <summary>
        /// Returns true when the connector may start, false otherwise, and may end the whole
        /// process with Environment.Exit(0). The local variable stato drives the outcome. 0 means a
        /// fatal check failed, 1 means the server could not be reached and a retry is due, and 2
        /// means started. Any other value, including the initial 111, falls through to a false
        /// return.
        /// </summary>
        public bool ParseDB()
        {
            // Keeps the server's error message so the fourth-attempt notice near the end can
            // repeat it.
            string errTemp = "";
            try
            {

                //Read the ini file.

                var parser = new IniParser.Parser.IniDataParser();
                var configuration = parser.Configuration;
                // With duplicates allowed, a configuration that repeats a key or a section is
                // parsed instead of rejected.
                configuration.AllowDuplicateKeys = true;
                configuration.AllowDuplicateSections = true;

                // The whole INI file is read into memory once; every section below comes from this
                // single parse.
                var lines = File.ReadAllText(PrimoDB.myParGenConfig);
                var iniData = parser.Parse(lines);
                var sectionData = iniData["CONN_SQL"];

                //Setta il path del DB e il tipo di connessione, 
                string accessDbPath = sectionData["PATH_DB"];
                // TYPE decides both the connection opened here and every later Access-or-SQL
                // branch in the class.
                TypeDB = sectionData["TYPE"];


                //Dichiarazione variabili Connessione Server
                string NameServer = "";
                string NameDbGen = "";
                string PasswordSa = "";

                List<string> _Res = new List<string>();

                // 111 is the starting value; unless a branch below sets 0, 1 or 2 it reaches the
                // final else and ParseDB returns false.
                byte stato = 111;


                // Only the exact text "1" selects SQL Server with server name, database name and
                // password; every other value opens the Access file at PATH_DB.
                if (TypeDB == "1")
                {

                    NameServer = sectionData["NAME_SERVER"];
                    NameDbGen = sectionData["NAME_DB_GEN"];
                    PasswordSa = sectionData["PASSWORD_SA"];
                    accessoDatabase.ConnectDataSQL(NameServer, NameDbGen, PasswordSa);

                }
                else
                {

                    accessoDatabase.ConnectData(accessDbPath);
                }


                // Empties the parsed CONN_SQL section in memory before the variable is pointed at
                // the next section; nothing is written back to the file here.
                sectionData.RemoveAllKeys();

                //Legge codice ultima azienda usata...
                sectionData = iniData["AZIENDA"];
                // This code becomes lastAzienda, the table prefix for every later query, so it
                // must match the prefixed tables in the database.
                lastAzienda = sectionData["CODICE_ULTIMA_USATA"];

                //Identifica i parametri azienda...
                DatiAzienda = (TypeDB == "0") ? accessoDatabase.ReturnIDAZIENDA(accessoDatabase.m_ConnectionLocal, lastAzienda) : accessoDatabase.ReturnIDAZIENDA_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda);

                //Controlla l'errore
                if (DatiAzienda.MsgToPrimo.Contains("errore"))
                {
                    // The check is a case-sensitive search for lowercase "errore" in the loader's
                    // message; on a match the user is warned and start-up stops with false.
                    Log.Write(null, false, false, "Verifica attivazione <Azienda>: " + DatiAzienda.IDAzienda, "INFO WEB");
                    MessageBox.Show("Si è verificato un errore nella lettura dati Azienda." + Environment.NewLine + "Consultare il Log oppure contattare supporto tecnico.", "Web Syncro Service", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }


                sectionData.RemoveAllKeys();

                //Legge le opzioni Office/Demo...
                sectionData = iniData["OPZIONI"];
                // Demo mode takes precedence: with MOD_DEMO "T" the office flag is not examined,
                // and both modes skip the server check and set stato to 2.
                MOD_OFFICE = sectionData["MOD_OFFICE"];
                MOD_DEMO = sectionData["MOD_DEMO"];

                if (MOD_DEMO != "T")
                {
                    if (MOD_OFFICE != "T") //Se NON è attivata la Modalità Office..
                    {
                        //Inizializza l'oggetto NetService per il collegamento al Server remoto
                        accessoWeb.InizializeNetManager();


                        // The machine identifier stored with the company; when it is empty the
                        // process terminates right below, so the token call never runs without
                        // one.
                        string FindMac = DatiAzienda.AZWMachine;

                        //Controlla che sia stato trovato l'ID macchina
                        if (FindMac.Length == 0)
                        {
                            Log.Write(null, false, false, "Verifica attivazione <Azienda>: <Seriale Installazione> NON presente! ", "INFO WEB");
                            stato = 0;
                            MessageBox.Show("ATTENZIONE! Verifica attivazione <Azienda> - <Seriale Installazione> NON presente!" + Environment.NewLine + "Contattare supporto Syvivan.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            Environment.Exit(0);

                        }

                        // Since an empty machine identifier already ended the process, this holds
                        // whenever execution reaches it; the else branch exits without a dialog.
                        if (DatiAzienda.AZWToken.Length > 0 || FindMac.Length > 0)
                        {

                            //Info Token Connector
                            MacchinaPC_Azienda MyMachineInfo = new MacchinaPC_Azienda();
                            // Machine information for the server: the MAC addresses plus the
                            // versions of two executables; the IP lists stay empty and fixed text
                            // is passed for the addresses instead.
                            MyMachineInfo.PC_MacAddress = UtilityFunc.GetMACAddress();
                            MyMachineInfo.PC_IPv4 = new List<string>();
                            MyMachineInfo.PC_IPv6 = new List<string>();
                            MyMachineInfo.PCPrimoExe_Version = UtilityFunc.GetFileExeVersion(PrimoDB.MainPathExe, true);
                            MyMachineInfo.PCExe_Version = UtilityFunc.GetFileExeVersion(Application.ExecutablePath, false);


                            //Data
                            string pJsonData = MachineInformation_ToJSON(MyMachineInfo, "non disponibile", "non disponibile");
                            // The company ID and machine identifier form the path, e.g. company 5
                            // and machine M1 give _mainUri + "company/token/primo/5/M1"; the call
                            // is a PUT with the admin token.
                            string pUri = accessoWeb._mainUri + "company/token/primo/" + DatiAzienda.IDAzienda + "/" + FindMac;

                            // The response is kept in the static _resAPI; element 0 tells success,
                            // elements 2 and 3 carry failure details and element 4 the JSON body.
                            _resAPI = accessoWeb.CallAPI_SendData(pJsonData, pUri, accessoWeb._adminToken, "", "", "PUT", false);
                            _Res.Clear();


                            // A reply of "OK" with an empty body leaves _Res empty, which later
                            // ends in the not-enabled exit below.
                            if (_resAPI[0] == "OK")
                            {
                                if (_resAPI[4].Length != 0)
                                {
                                    // _Res becomes [company_token, user_account, user_psw] in that
                                    // order; the indexes 0, 1 and 2 used below depend on it.
                                    _Res = Result_GetToken(_resAPI[4]);
                                }
                            }
                            else
                            {
                                // Two failure shapes. If a JSON body came back, its error_msg is
                                // the message and stato is left alone. If there was no body,
                                // element 3 is the message and element 2 goes to
                                // ConnectToServerError. A retry time is also set and stato becomes
                                // 1.
                                string messageError = "";
                                if (_resAPI[4].Length != 0)
                                {
                                    messageError = GetKeyValue_FromJson(_resAPI[4], "error_msg");
                                }
                                else
                                {
                                    messageError = _resAPI[3].ToString();
                                    ConnectToServerError = _resAPI[2].ToString();
                                    // Example: a failure at 10:00:00 stores "...10:05:00" as the
                                    // earliest next request.
                                    NextRequestAccess = System.DateTime.Now.AddMinutes(5).ToString("yyyy-MM-dd HH:mm:ss");
                                    stato = 1;
                                }

                                errTemp = messageError;

                                Log.Write(null, false, false, "Verifica attivazione <Azienda>: " + messageError + "!", "ERRORE WEB");
                                Log.Write(null, false, false, "Probabile assenza di connessione Internet!", "ERRORE WEB");
                                Log.Write(null, false, false, "Tentativo di accesso n. " + PrimoDB.TentativiConnessione.ToString() + "/4", "ERRORE WEB");
                                Log.Write(null, false, false, "URI: " + pUri, "INFO WEB");
                                // With no stored server error, stato drops to 0 and the process
                                // exits just below, so a failure with a JSON error body always
                                // ends the program unless ConnectToServerError still holds an
                                // earlier value.
                                if (ConnectToServerError == "")
                                {
                                    stato = 0;
                                }

                                // The attempt counter is kept outside this class; the dialog
                                // appears only on the fourth attempt so that earlier transient
                                // failures are only logged.
                                if (PrimoDB.TentativiConnessione == 4)
                                {
                                    MessageBox.Show("ATTENZIONE! Errore nella verifica attivazione <Azienda>: " + Environment.NewLine + messageError + Environment.NewLine + "Probabile assenza di connessione Internet!", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);

                                }
                                if (stato == 0)
                                {
                                    Environment.Exit(0);

                                }
                            }


                            // _Res has entries only after a successful call with a body, so this
                            // block reconciles the server's credentials with the stored ones.
                            if (_Res.Count > 0)
                            {
                                // An empty token from the server terminates the process after
                                // warning the user.
                                if (_Res[0].ToString() == "")
                                {
                                    Log.Write(null, false, false, "Verifica attivazione <Azienda>: Token Non presente! ", "INFO WEB");
                                    stato = 0;
                                    MessageBox.Show("ATTENZIONE! TOKEN di accesso non conforme." + Environment.NewLine + "Contattare supporto Syvivan.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    Environment.Exit(0);

                                }

                                // Matching tokens mark the company as web-synchronised ("1") and
                                // set stato to 2.
                                if (_Res[0] == DatiAzienda.AZWToken)
                                {
                                    DatiAzienda.AZSYNCROWEB = "1";
                                    Log.Write(null, false, false, "Verifica attivazione <Azienda> : Token ATTIVO.", "INFO WEB");
                                    stato = 2;


                                }
                                else { 

                                        // A mismatch against a non-empty stored token warns and
                                        // sets stato 0 without exiting; because a mismatch also
                                        // satisfies the comparison below, a successful database
                                        // write then raises stato to 2.
                                        if (_Res[0] != DatiAzienda.AZWToken && DatiAzienda.AZWToken.Length > 0)
                                        {
                                            Log.Write(null, false, false, "Verifica attivazione <Azienda> : Token NON CORRISPONDENTE.", "INFO WEB");
                                            stato = 0;
                                            MessageBox.Show("ATTENZIONE! TOKEN NON CORRISPONDENTE." + Environment.NewLine + "Contattare supporto Syvivan.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                        }

                                }
                                //Controlla se è necessario AGGIORNARE LOS TATO del PRIMO su DataBase


                                if (DatiAzienda.AZWToken != _Res[0] || DatiAzienda.AZWSUsr != _Res[1] || DatiAzienda.AZWUPS != _Res[2])
                                {
                                    // Runs when any of token, user or password differs from the
                                    // stored value, and writes all three to the company record
                                    // through the Access or SQL setter. Example: the stored token
                                    // is empty and the server returns T1. The warning above is
                                    // skipped because the stored token is empty, the write runs,
                                    // and stato becomes 2.
                                    if ((TypeDB == "0") ? accessoDatabase.SetDatiAzienda(accessoDatabase.m_ConnectionLocal, lastAzienda, _Res[0], _Res[1], _Res[2]) : accessoDatabase.SetDatiAzienda_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda, _Res[0], _Res[1], _Res[2]))
                                    {
                                        stato = 2;
                                    }
                                }

                                //AGGIORNA PROPRTERTY DatiAzienda per MYConnect_FE
                                DatiAzienda.AZWToken = _Res[0];
                                // Together with the token assignment just above, the in-memory
                                // company record takes the server's values whether or not the
                                // database write succeeded.
                                DatiAzienda.AZWSUsr = _Res[1];
                                DatiAzienda.AZWUPS = _Res[2];
                            }
                            else if (stato != 1)
                            {

                                // Reached when no credentials were obtained and the failure was
                                // not the retry case (stato 1); the user is told the account is
                                // not enabled and the process ends.
                                Log.Write(null, false, false, "Verifica attivazione <Azienda>: Utente non Abilitato! ", "INFO WEB");
                                stato = 0;
                                MessageBox.Show("ATTENZIONE! Utente non Abilitato." + Environment.NewLine + "Contattare supporto Syvivan.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                Environment.Exit(0);
                            }
                        }
                        else
                        {
                            // Neither token nor machine identifier is associated with the company,
                            // so the process ends without showing a dialog.
                            Log.Write(null, false, false, "Verifica attivazione <Azienda>: Token / Seriale Non associato all'Azienda! ", "INFO WEB");
                            stato = 0;
                            Environment.Exit(0);
                        }
                    }
                    else //Se E' attivata la Modalità Office..
                    {
                        // Office mode counts as started without any server check.
                        stato = 2;
                    }
                }
                else //Se E' attivata la Modalità DEMO..
                {
                    // Demo mode counts as started without any server check.
                    stato = 2;
                }



                // Success path: clears the retry fields, loads sync settings and opens the
                // temporary database before returning true.
                if (stato == 2)
                {
                    Log.Write(null, false, false, "ConnettoreFE correttamente avviato...", "INFO");
                    // Clearing these two fields tells callers that the server may be contacted
                    // normally again.
                    ConnectToServerError = "";
                    NextRequestAccess = "";

                    //Carica i dati per Allineamento PRIMO/WEB
                    ConnectorFE.SettingsINI.IniSettingsUtils.ParConnect ObjSettINI = new ConnectorFE.SettingsINI.IniSettingsUtils.ParConnect();
                    ConnectorFE.SettingsINI.IniSettingsManager ObjSetMngWSS = new ConnectorFE.SettingsINI.IniSettingsManager();
                    // IniReader returns the connector settings; the timers, VAT default and
                    // temporary path below all come from this one object.
                    ObjSettINI = ObjSetMngWSS.IniReader();
                    // TimerSyncro is set from AllTimer and TimerSyncroBills from BillsTimer.
                    TimerSyncro = ObjSettINI.AllTimer.Value;
                    TimerSyncroBills = ObjSettINI.BillsTimer.Value;

                    //Applica i dati IVA
                    //IVA informazioni di default
                    DefaultAliquotaIva = ObjSettINI.TempAliqIva;

                    // The temporary database path is derived from this setting in both cases by
                    // appending \DB\WConnect.mdb.
                    nomeFileDatabaseTemp = ObjSettINI.TempFilePath;
                    // Empty setting: the file sits under the executable's folder, e.g.
                    // C:\App\Conn.exe gives C:\App\DB\WConnect.mdb.
                    if (nomeFileDatabaseTemp.Length == 0)
                    {
                        nomeFileDatabaseLocale = Path.GetFileNameWithoutExtension(accessDbPath);
                        // FileInfo.DirectoryName gives the executable's folder without a trailing
                        // separator, which is why the appended part starts with a backslash.
                        nomeFileDatabaseTemp = new FileInfo(Application.ExecutablePath).DirectoryName + @"\DB\" + "WConnect.mdb";
                    }
                    else
                    { nomeFileDatabaseTemp = nomeFileDatabaseTemp + @"\DB\" + "WConnect.mdb"; }

                    //Connessione al database TEMP specificato in file CFG
                    ConnectStringTemp(nomeFileDatabaseTemp);
                    // The temporary connection is set up before returning, so callers of
                    // SetPurchaseInvoices rely on ParseDB having succeeded.
                    return true;

                }
                else if (stato == 1)
                {
                    // True here only if both retry fields are empty; otherwise start-up is
                    // postponed and false is returned.
                    if (ConnectToServerError == "" && NextRequestAccess == "")
                    {
                        return true;

                    }
                    else
                    {
                        // At the fourth attempt the error is logged and shown, and the shared
                        // counter is reset to 0 so the next four attempts are counted afresh.
                        if (PrimoDB.TentativiConnessione == 4)
                        {

                            Log.Write(null, false, false, "Verifica attivazione <Azienda>: " + errTemp + "!", "ERRORE WEB");
                            Log.Write(null, false, false, "Probabile assenza di connessione Internet!", "ERRORE WEB");
                            Log.Write(null, false, false, "Azzeramento tentativi di connessione!", "ERRORE WEB");

                            MessageBox.Show("ATTENZIONE! Errore nella verifica attivazione <Azienda>: " + Environment.NewLine + errTemp + Environment.NewLine + "Probabile assenza di connessione Internet!" + Environment.NewLine + Environment.NewLine +
                                            "Negli ultimi 15 minuti NON è stato possibile effettuare il collegamento con il server remoto. " + Environment.NewLine +
                                            "La procedura, pertanto, eseguirà un nuovo tentativo di sincronizzazione. ", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            // The reset happens before the false return, so the caller sees a
                            // failed start but restarts counting.
                            PrimoDB.TentativiConnessione = 0;
                        }

                    }

                    return false;
                }
                else
                {
                    return false;

                }

            }
            catch (Exception x)
            {
                // Any exception during parsing, connecting or calling the server is logged with
                // its details and reported as a failed start; Environment.Exit calls above end the
                // process instead of reaching here.
                Log.Write(x, false, true, "ERRORE: (PARSEDB Proc.) - Lettura configurazione Primo", "ERRORE");
                return false;
            }
        }
        #endregion

        #region  Function

        /// <summary>
        /// Reads fixed keys from a JSON object string and returns them in a fixed order: three
        /// credential values by default, or two dates when pSearchFidelity is true. A key that is
        /// absent from the JSON gives a null element, not a shorter list.
        /// </summary>
        public static List<string> Result_GetToken(string pResultString, bool pSearchFidelity = false)
        {
            List<string> VetRes = new List<string>();
            // Default mode gives [company_token, user_account, user_psw], the order ParseDB
            // indexes as 0, 1, 2.
            if (!pSearchFidelity)
            {
                VetRes.Add(GetKeyValue_FromJson(pResultString, "company_token"));
                VetRes.Add(GetKeyValue_FromJson(pResultString, "user_account"));
                VetRes.Add(GetKeyValue_FromJson(pResultString, "user_psw"));
            }
            else
            {
                // Fidelity mode gives [start_date, end_date].
                VetRes.Add(GetKeyValue_FromJson(pResultString, "start_date"));
                VetRes.Add(GetKeyValue_FromJson(pResultString, "end_date"));

            }

            return VetRes;

        }

        /// <summary>
        /// Only forwards the path to the database manager; the temporary connection it sets up is
        /// the m_ConnectTemp used by SetPurchaseInvoices.
        /// </summary>
        public void ConnectStringTemp(string mPathTempDb)
        {
            //Se non sono stati connessi i database, la creazione del path + file avviene durante la creazione del file di configurazione del connettore
            accessoDatabase.ConnectTempData(mPathTempDb);
        }


        /// <summary>
        /// Writes a JSON object with one property per non-empty MAC address. Each property is an
        /// object holding the two address strings given as arguments and, when not empty, the two
        /// executable versions. Example: MACs ["AA", ""] give {"AA": {"ipv6_local_addr": ...,
        /// "ipv4_local_addr": ..., ...}}, and the empty entry is skipped. With no usable MAC the
        /// result is an empty object.
        /// </summary>
        public string MachineInformation_ToJSON(MacchinaPC_Azienda pMachineInfo, string pIPV6, string pIPV4)
        {
            StringBuilder strb = new StringBuilder();
            // The writer streams into strb, so the returned text is whatever was written by the
            // time the outer object is closed.
            JsonWriter jsonWriter = new JsonTextWriter(new StringWriter(strb));
            // Indented formatting only affects whitespace in the sent text.
            jsonWriter.Formatting = Formatting.Indented;
            jsonWriter.WriteStartObject();
            for (int cnt = 0; cnt < pMachineInfo.PC_MacAddress.Count; cnt++)
            {
                // Empty MAC entries are skipped, so no property with an empty name is written.
                if (pMachineInfo.PC_MacAddress[cnt].ToString() != string.Empty)
                {
                    jsonWriter.WritePropertyName(pMachineInfo.PC_MacAddress[cnt].ToString());
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("ipv6_local_addr");
                    jsonWriter.WriteValue(pIPV6);
                    jsonWriter.WritePropertyName("ipv4_local_addr");
                    jsonWriter.WriteValue(pIPV4);

                    // The version properties are omitted, not written empty, when the version text
                    // is empty.
                    if (pMachineInfo.PCPrimoExe_Version.ToString() != string.Empty)
                    {
                        jsonWriter.WritePropertyName("primo_version");
                        jsonWriter.WriteValue(pMachineInfo.PCPrimoExe_Version.ToString());
                    }

                    if (pMachineInfo.PCExe_Version.ToString() != string.Empty)
                    {
                        jsonWriter.WritePropertyName("connectfe_version");
                        jsonWriter.WriteValue(pMachineInfo.PCExe_Version.ToString());
                    }

                    jsonWriter.WriteEndObject();
                }
            }

            // Closes the root object; writing it is what makes strb hold complete JSON before it
            // is returned.
            jsonWriter.WriteEndObject();


            return strb.ToString();
        }

        /// <summary>
        /// Builds the invoice upload document as nested JSON in the field layout of the
        /// electronic-invoice format. The root has PrimoHeader.XmlIndex listing the document
        /// serials and an "xml" array with one invoice object per serial. Every invoice object is
        /// written from the same pInvoiceHeader and pInvoiceBody; the serial only sets how many
        /// there are. Many sections are always written as empty objects or empty strings, and
        /// optional fields are written only when present. Amounts are formatted with
        /// ToString("0.00") and any decimal comma is replaced by a dot. Example: 1234.5 under an
        /// Italian culture gives "1234,50", then "1234.50".
        /// </summary>
        public string FatturaElettronica_ToJSON(Invoices pInvoiceHeader, InvoiceBody pInvoiceBody, List<long> pMVSerialList)
        {
            StringBuilder strb = new StringBuilder();
            // strbLog and jsonWriterLog are created, but nothing in this method writes to them or
            // returns them.
            StringBuilder strbLog = new StringBuilder();
            JsonWriter jsonWriter = new JsonTextWriter(new StringWriter(strb));
            JsonWriter jsonWriterLog = new JsonTextWriter(new StringWriter(strbLog));

            // Flags that steer which optional parts are written; the ones used per invoice are
            // reset at the top of the loop.
            bool _foundScontoMaggiorazioneDettLinee = false;
            bool _foundRiepilogo = false;
            bool _foundTrasmittenteEmail = false;
            bool _foundTrasmittenteTel = false;
            bool _foundPopulate = false;


            //***************************
            //**** Oggetto Principale
            //***************************
            jsonWriter.Formatting = Formatting.Indented;
            // Root object; it is closed only after the whole "xml" array, right before the return.
            jsonWriter.WriteStartObject();

            //***********************
            //**** PrimoHeader ****//
            //***********************
            jsonWriter.WritePropertyName("PrimoHeader");
            jsonWriter.WriteStartObject();

            // With a list of serials 101 and 102 this writes "XmlIndex": ["101","102"]; a null
            // list leaves PrimoHeader empty.
            if (pMVSerialList != null)
            {
                jsonWriter.WritePropertyName("XmlIndex");
                jsonWriter.WriteStartArray();
                for (int cnt = 0; cnt < pMVSerialList.Count; cnt++)
                {
                    jsonWriter.WriteValue(pMVSerialList[cnt].ToString());

                }
                jsonWriter.WriteEndArray();
            }
            jsonWriter.WriteEndObject();

            //***********************
            //**** Invoive XML ****//
            //***********************
            jsonWriter.WritePropertyName("xml");
            // The "xml" array holds the invoice objects; it is closed after the loop.
            jsonWriter.WriteStartArray();

            // One invoice object per serial; the loop index is not used inside, so the entries
            // differ only if the shared inputs change.
            for (int cnt = 0; cnt < pMVSerialList.Count; cnt++)

            {
                // Opens one invoice entry; it is closed at the end of the iteration, after
                // FatturaElettronicaBody.
                jsonWriter.WriteStartObject();
                // Each serial gets its own invoice object, so the flags start over.
                _foundRiepilogo = false;
                // Recomputed from the PEC address below for each invoice.
                _foundTrasmittenteTel = false;
                // Tracks whether CodiceDestinatario has been written, so that exactly one is
                // written per invoice.
                _foundPopulate = false;

                //***********************
                //**** FatturaElettronicaHeader ****//
                //***********************
                jsonWriter.WritePropertyName("FatturaElettronicaHeader");
                jsonWriter.WriteStartObject();

                //***** DatiTrasmissione *****//
                jsonWriter.WritePropertyName("DatiTrasmissione");
                jsonWriter.WriteStartObject();


                //***** IdTrasmittente *****//
                if (pInvoiceHeader.DatiTrasmissione.IDTrasmittente_Type.Trasmittente_IDCodice.Length > 0)
                {
                    // The transmitter ID object is written only when its code is not empty.
                    jsonWriter.WritePropertyName("IdTrasmittente");
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("IdPaese");
                    jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.IDTrasmittente_Type.Trasmittente_IDPaese);
                    jsonWriter.WritePropertyName("IdCodice");
                    jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.IDTrasmittente_Type.Trasmittente_IDCodice);
                    jsonWriter.WriteEndObject();
                }

                jsonWriter.WritePropertyName("ProgressivoInvio");
                // Written as stored, without formatting.
                jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.ProgressivoInvio);
                jsonWriter.WritePropertyName("FormatoTrasmissione");
                jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.FormatoTrasmissione);

                // Any recipient code other than "0000000" is written as is. "0000000" means the
                // PEC address, if any, carries the routing instead.
                if (pInvoiceHeader.DatiTrasmissione.CodiceDestinatario != "0000000")
                { _foundTrasmittenteEmail = true; }
                else if (pInvoiceHeader.DatiTrasmissione.CodiceDestinatario == "0000000") { _foundTrasmittenteEmail = false; }

                // A non-empty PEC address sets the flag that later writes PECDestinatario, unless
                // a real recipient code cancels it below.
                if (pInvoiceHeader.DatiTrasmissione.PECDestinatario.ToString().Length > 0)
                { _foundTrasmittenteTel = true; }


                // A real recipient code wins: it is written and the PEC flag is cleared, so the
                // PEC address is not sent alongside it.
                if (_foundTrasmittenteEmail == true)
                {
                    jsonWriter.WritePropertyName("CodiceDestinatario");
                    jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.CodiceDestinatario);
                    _foundTrasmittenteTel = false;
                    _foundPopulate = true;
                }

                // Neither a real code nor a PEC address: "0000000" is written.
                if (_foundTrasmittenteEmail == false && _foundTrasmittenteTel == false)
                {
                    jsonWriter.WritePropertyName("CodiceDestinatario");
                    jsonWriter.WriteValue("0000000");
                    _foundPopulate = true;
                }

                // Covers the remaining case, "0000000" together with a PEC address. The code is
                // written here and PECDestinatario follows. Example: code "0000000" with a PEC set
                // writes CodiceDestinatario "0000000" and then PECDestinatario.
                if (_foundPopulate == false)
                {
                    jsonWriter.WritePropertyName("CodiceDestinatario");
                    jsonWriter.WriteValue("0000000");
                    _foundPopulate = true;
                }

                // The contacts object appears only when a phone or email exists, and each of the
                // two is written only if not empty.
                if (pInvoiceHeader.DatiTrasmissione.ContattiTrasmittente_Type.ContattiTrasmittente_Telefono.Length > 0 || pInvoiceHeader.DatiTrasmissione.ContattiTrasmittente_Type.ContattiTrasmittente_Email.Length > 0)
                {
                    jsonWriter.WritePropertyName("ContattiTrasmittente");
                    jsonWriter.WriteStartObject();

                    if (pInvoiceHeader.DatiTrasmissione.ContattiTrasmittente_Type.ContattiTrasmittente_Telefono.Length > 0)
                    {
                        jsonWriter.WritePropertyName("Telefono");
                        jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.ContattiTrasmittente_Type.ContattiTrasmittente_Telefono);
                    }
                    if (pInvoiceHeader.DatiTrasmissione.ContattiTrasmittente_Type.ContattiTrasmittente_Email.Length > 0)
                    {
                        jsonWriter.WritePropertyName("Email");
                        jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.ContattiTrasmittente_Type.ContattiTrasmittente_Email);
                    }

                    jsonWriter.WriteEndObject();
                }

                // Set only in the "0000000"-plus-PEC case, so PECDestinatario and a real recipient
                // code never appear together.
                if (_foundTrasmittenteTel == true)
                {
                    jsonWriter.WritePropertyName("PECDestinatario");
                    jsonWriter.WriteValue(pInvoiceHeader.DatiTrasmissione.PECDestinatario.ToString());
                }

                // Closes DatiTrasmissione.
                jsonWriter.WriteEndObject();

                //***********************
                // CedentePrestatore //
                //***********************
                jsonWriter.WritePropertyName("CedentePrestatore");
                // Seller block: DatiAnagrafici, Sede and the fixed empty or optional sub-objects.
                jsonWriter.WriteStartObject();

                //***** DatiAnagrafici *****//
                jsonWriter.WritePropertyName("DatiAnagrafici");
                jsonWriter.WriteStartObject();


                //***** IdFiscaleIVA *****//
                if (pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.IDCodice.Length > 0)
                {
                    // Written only when the VAT code is not empty; CodiceFiscale below is always
                    // written.
                    jsonWriter.WritePropertyName("IdFiscaleIVA");
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("IdPaese");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.IDPaese);
                    jsonWriter.WritePropertyName("IdCodice");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.IDCodice);
                    jsonWriter.WriteEndObject();
                }

                //***** Codice Fiscale *****//
                jsonWriter.WritePropertyName("CodiceFiscale");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.CodiceFiscale);

                //***** Anagrafica *****//
                jsonWriter.WritePropertyName("Anagrafica");
                // Company name when present, otherwise first and last name; Anagrafica holds one
                // form or the other, never both.
                if (pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.Denominazione.Length > 0)
                {
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("Denominazione");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.Denominazione);
                    jsonWriter.WriteEndObject();
                }
                else
                {
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("Nome");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.Nome);
                    jsonWriter.WritePropertyName("Cognome");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.Cognome);
                    jsonWriter.WriteEndObject();
                }

                //***** AlboProfessionale *****//
                jsonWriter.WritePropertyName("AlboProfessionale");
                // The professional-register fields are always written, as stored, even when empty.
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.AlboProfessionale);

                //***** ProvinciaAlbo *****//
                jsonWriter.WritePropertyName("ProvinciaAlbo");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.ProvinciaAlbo);

                //***** NumeroIscrizioneAlbo *****//
                jsonWriter.WritePropertyName("NumeroIscrizioneAlbo");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.NumeroIscrizioneAlbo);

                //***** DataIscrizioneAlbo *****//
                jsonWriter.WritePropertyName("DataIscrizioneAlbo");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.DataIscrizioneAlbo);

                //***** RegimeFiscale *****//
                jsonWriter.WritePropertyName("RegimeFiscale");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.DatiAnagrafici_CedentePrestatore.RegimeFiscale);

                // Closes the seller's DatiAnagrafici.
                jsonWriter.WriteEndObject();



                //***** Sede *****//
                jsonWriter.WritePropertyName("Sede");
                // Address values are copied as stored.
                jsonWriter.WriteStartObject();
                jsonWriter.WritePropertyName("Indirizzo");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.Sede_CedentePrestatore.Indirizzo);
                jsonWriter.WritePropertyName("CAP");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.Sede_CedentePrestatore.CAP);
                jsonWriter.WritePropertyName("Comune");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.Sede_CedentePrestatore.Comune);
                jsonWriter.WritePropertyName("Provincia");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.Sede_CedentePrestatore.Provincia);
                jsonWriter.WritePropertyName("Nazione");
                jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.Sede_CedentePrestatore.Nazione);
                jsonWriter.WriteEndObject();


                //***** Stabile Organizzazione *****//
                jsonWriter.WritePropertyName("StabileOrganizzazione");
                // Written as an empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                // The register entry is written only when both office and number are present; the
                // capital amount uses the comma-to-dot format.
                if (pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.Ufficio.Length > 0 && pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.NumeroREA.Length > 0)
                {
                    //***** Iscrizione REA *****//
                    jsonWriter.WritePropertyName("IscrizioneREA");
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("Ufficio");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.Ufficio);
                    jsonWriter.WritePropertyName("NumeroREA");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.NumeroREA);
                    jsonWriter.WritePropertyName("CapitaleSociale");
                    // Example: capital 10000 gives "10000.00".
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.CapitaleSociale.ToString("0.00").Replace(",", "."));
                    jsonWriter.WritePropertyName("SocioUnico");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.SocioUnico);
                    jsonWriter.WritePropertyName("StatoLiquidazione");
                    jsonWriter.WriteValue(pInvoiceHeader.CedentePrestatore.IscrizioneREA_CedentePrestatore.StatoLiquidazione);
                    jsonWriter.WriteEndObject();
                }


                //***** Contatti *****//
                jsonWriter.WritePropertyName("Contatti");
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                //***** RiferimentoAmministrazione *****//
                jsonWriter.WritePropertyName("RiferimentoAmministrazione");
                // Written as an empty string in every case.
                jsonWriter.WriteValue("");

                // Closes CedentePrestatore.
                jsonWriter.WriteEndObject();

                //***** RappresentanteFiscale *****//
                jsonWriter.WritePropertyName("RappresentanteFiscale");
                // Empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();


                //***********************
                // CessionarioCommittente //
                //***********************
                jsonWriter.WritePropertyName("CessionarioCommittente");
                // Buyer block with the same structure as the seller's, read from
                // CessionarioCommittente.
                jsonWriter.WriteStartObject();

                //***** DatiAnagrafici *****//
                jsonWriter.WritePropertyName("DatiAnagrafici");
                jsonWriter.WriteStartObject();


                //***** IdFiscaleIVA *****//
                if (pInvoiceHeader.CessionarioCommittente.IDCodice.Length > 0)
                {
                    // IdFiscaleIVA is written only when the buyer's VAT code is not empty.
                    jsonWriter.WritePropertyName("IdFiscaleIVA");
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("IdPaese");
                    jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.IDPaese);
                    jsonWriter.WritePropertyName("IdCodice");
                    jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.IDCodice);
                    jsonWriter.WriteEndObject();
                }

                //***** Codice Fiscale *****//
                jsonWriter.WritePropertyName("CodiceFiscale");
                jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.CodiceFiscale);

                //***** Anagrafica *****//
                jsonWriter.WritePropertyName("Anagrafica");
                // Same choice as for the seller: company name, otherwise first and last name.
                if (pInvoiceHeader.CessionarioCommittente.Denominazione.Length > 0)
                {
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("Denominazione");
                    jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.Denominazione);
                    jsonWriter.WriteEndObject();
                }
                else
                {
                    jsonWriter.WriteStartObject();
                    jsonWriter.WritePropertyName("Nome");
                    jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.Nome);
                    jsonWriter.WritePropertyName("Cognome");
                    jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.Cognome);
                    jsonWriter.WriteEndObject();
                }

                // Closes the buyer's DatiAnagrafici.
                jsonWriter.WriteEndObject();

                //***** Sede *****//
                jsonWriter.WritePropertyName("Sede");
                jsonWriter.WriteStartObject();
                jsonWriter.WritePropertyName("Indirizzo");
                jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.CessionarioSede.Indirizzo);
                jsonWriter.WritePropertyName("CAP");
                jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.CessionarioSede.CAP);
                jsonWriter.WritePropertyName("Comune");
                jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.CessionarioSede.Comune);
                jsonWriter.WritePropertyName("Provincia");
                jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.CessionarioSede.Provincia);
                jsonWriter.WritePropertyName("Nazione");
                jsonWriter.WriteValue(pInvoiceHeader.CessionarioCommittente.CessionarioSede.Nazione);
                jsonWriter.WriteEndObject();

                //***** Stabile Organizzazione *****//
                jsonWriter.WritePropertyName("StabileOrganizzazione");
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                //***** RappresentanteFiscale *****//
                jsonWriter.WritePropertyName("RappresentanteFiscale");
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                // Closes CessionarioCommittente.
                jsonWriter.WriteEndObject();

                //***********************
                // TerzoIntermediarioOSoggettoEmittente //
                //***********************
                jsonWriter.WritePropertyName("TerzoIntermediarioOSoggettoEmittente");
                // Empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                //***********************
                // SoggettoEmittente //
                //***********************
                jsonWriter.WritePropertyName("SoggettoEmittente");


                // Closes FatturaElettronicaHeader.
                jsonWriter.WriteEndObject();


                //***********************
                //**** FatturaElettronicaBody ****//
                //***********************
                jsonWriter.WritePropertyName("FatturaElettronicaBody");
                // Body of the invoice: general data, goods and services, vehicles, payment and
                // attachments, in that order.
                jsonWriter.WriteStartObject();

                //**********************************************
                //******* DatiGenerali ***********************//
                //**********************************************
                jsonWriter.WritePropertyName("DatiGenerali");
                jsonWriter.WriteStartObject();

                //***** DatiGeneraliDocumento *****//
                jsonWriter.WritePropertyName("DatiGeneraliDocumento");
                jsonWriter.WriteStartObject();

                jsonWriter.WritePropertyName("TipoDocumento");
                // The document type, currency, date and number are written as stored.
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.TipoDocumento);
                jsonWriter.WritePropertyName("Divisa");
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.Divisa);
                jsonWriter.WritePropertyName("Data");
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.Data);
                jsonWriter.WritePropertyName("Numero");
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.Numero);

                //***** DatiRitenuta *****//
                jsonWriter.WritePropertyName("DatiRitenuta");
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                // DatiBollo is always present. It has values only when both the stamp object and
                // its BolloVirtuale are set, and otherwise it is an empty object.
                if (pInvoiceBody.Body_DatiGenerali.DatiBollo != null)
                {
                    if (pInvoiceBody.Body_DatiGenerali.DatiBollo.BolloVirtuale != null)
                    {
                        //***** DatiBollo *****//
                        jsonWriter.WritePropertyName("DatiBollo");
                        jsonWriter.WriteStartObject();
                        jsonWriter.WritePropertyName("BolloVirtuale");
                        // The text of BolloVirtuale is upper-cased before writing.
                        jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiBollo.BolloVirtuale.ToString().ToUpper());
                        jsonWriter.WritePropertyName("ImportoBollo");
                        // Example: 2 gives "2.00".
                        jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiBollo.ImportoBollo.ToString("0.00").Replace(",", "."));
                        jsonWriter.WriteEndObject();
                    }
                    else
                    {
                        //***** DatiBollo *****//
                        jsonWriter.WritePropertyName("DatiBollo");
                        jsonWriter.WriteStartObject();
                        jsonWriter.WriteEndObject();
                    }
                }
                else
                {
                    //***** DatiBollo *****//
                    jsonWriter.WritePropertyName("DatiBollo");
                    jsonWriter.WriteStartObject();
                    jsonWriter.WriteEndObject();
                }
                //***** DatiCassaPrevidenziale *****//
                jsonWriter.WritePropertyName("DatiCassaPrevidenziale");
                // Empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                // Three outcomes: null gives an empty object, an empty list writes nothing, and a
                // non-empty list gives an array.
                if (pInvoiceBody.Body_DatiGenerali.ScontoMaggiorazione != null)
                {
                    if (pInvoiceBody.Body_DatiGenerali.ScontoMaggiorazione.Count > 0)
                    {
                        //***** ScontoMaggiorazione *****//
                        jsonWriter.WritePropertyName("ScontoMaggiorazione");
                        jsonWriter.WriteStartArray();
                        foreach (var Vet in pInvoiceBody.Body_DatiGenerali.ScontoMaggiorazione)
                        {
                            jsonWriter.WriteStartObject();
                            // Each discount entry is an object; Tipo appears only when a
                            // percentage or amount is positive, and an entry with neither stays an
                            // empty object.
                            if (Vet.Percentuale > 0 || Vet.Importo > 0)
                            {
                                jsonWriter.WritePropertyName("Tipo");
                                jsonWriter.WriteValue(Vet.Tipo);
                            }
                            if (Vet.Percentuale > 0)
                            {
                                jsonWriter.WritePropertyName("Percentuale");
                                // The percentage and the amount are each written only when greater
                                // than zero.
                                jsonWriter.WriteValue(Vet.Percentuale.ToString("0.00").Replace(",", "."));
                            }
                            if (Vet.Importo > 0)
                            {
                                jsonWriter.WritePropertyName("Importo");
                                jsonWriter.WriteValue(Vet.Importo.ToString("0.00").Replace(",", "."));
                            }
                            jsonWriter.WriteEndObject();
                        }
                        jsonWriter.WriteEndArray();
                    }
                }
                else
                {
                    //***** ScontoMaggiorazione *****//
                    jsonWriter.WritePropertyName("ScontoMaggiorazione");
                    // The null case writes an object, not an array.
                    jsonWriter.WriteStartObject();
                    jsonWriter.WriteEndObject();

                }

                //***** ImportoTotaleDocumento *****//
                jsonWriter.WritePropertyName("ImportoTotaleDocumento");
                // Example: total 122 gives "122.00".
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.ImportoTotaleDocumento.ToString("0.00").Replace(",", "."));

                //***** Arrotondamento *****//
                jsonWriter.WritePropertyName("Arrotondamento");
                // Rounding is written raw, without the two-decimal formatting used for the total.
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.Arrotondamento);

                //***** Causale *****//
                jsonWriter.WritePropertyName("Causale");
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.Causale);


                //***** Art73 *****//
                jsonWriter.WritePropertyName("Art73");
                // Written as stored.
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.Art73);


                // Closes DatiGeneraliDocumento.
                jsonWriter.WriteEndObject();

                //***** DatiOrdineAcquisto *****//
                jsonWriter.WritePropertyName("DatiOrdineAcquisto");
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                //***** DatiContratto *****//
                jsonWriter.WritePropertyName("DatiContratto");
                // DatiContratto, DatiConvenzione, DatiRicezione and DatiFattureCollegate are empty
                // strings in every case.
                jsonWriter.WriteValue("");

                //***** DatiConvezione *****//
                jsonWriter.WritePropertyName("DatiConvenzione");
                jsonWriter.WriteValue("");

                //***** DatiRicezione *****//
                jsonWriter.WritePropertyName("DatiRicezione");
                jsonWriter.WriteValue("");

                //***** DatiFattureCollegate *****//
                jsonWriter.WritePropertyName("DatiFattureCollegate");
                jsonWriter.WriteValue("");

                //***** DatiSAL *****//
                jsonWriter.WritePropertyName("DatiSAL");
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                // Transport documents: a non-empty list gives an array of number and date, while
                // null or empty gives an empty object.
                if (pInvoiceBody.Body_DatiGenerali.DatiDDT != null)
                {
                    if (pInvoiceBody.Body_DatiGenerali.DatiDDT.Count > 0)
                    {
                        //***** DatiDDT *****//
                        jsonWriter.WritePropertyName("DatiDDT");
                        jsonWriter.WriteStartArray();
                        foreach (var Vet in pInvoiceBody.Body_DatiGenerali.DatiDDT)
                        {
                            jsonWriter.WriteStartObject();
                            jsonWriter.WritePropertyName("NumeroDDT");
                            jsonWriter.WriteValue(Vet.NumeroDDT);
                            jsonWriter.WritePropertyName("DataDDT");
                            // The stored date is parsed with Convert.ToDateTime and rewritten as
                            // yyyy-MM-dd, so a value that cannot be parsed throws here.
                            jsonWriter.WriteValue(Convert.ToDateTime(Vet.DataDDT).ToString("yyyy-MM-dd"));
                            jsonWriter.WriteEndObject();
                        }
                        jsonWriter.WriteEndArray();
                    }
                    else
                    {
                        //***** DatiDDT *****//
                        jsonWriter.WritePropertyName("DatiDDT");
                        // Empty-list case.
                        jsonWriter.WriteStartObject();
                        jsonWriter.WriteEndObject();

                    }
                }
                else
                {
                    //***** DatiDDT *****//
                    jsonWriter.WritePropertyName("DatiDDT");
                    // Null case.
                    jsonWriter.WriteStartObject();
                    jsonWriter.WriteEndObject();

                }
                //***** Dati Trasporto *****//
                jsonWriter.WritePropertyName("DatiTrasporto");
                // DatiTrasporto is always written; it stays an empty object when the transport
                // data is null.
                jsonWriter.WriteStartObject();
                //***** DatiAnagraficiVettore *****//
                if (pInvoiceBody.Body_DatiGenerali.DatiTrasporto != null)
                {
                    // DatiAnagraficiVettore is opened whenever transport data exists, but is
                    // filled only when the fiscal code or the VAT code is not null.
                    jsonWriter.WritePropertyName("DatiAnagraficiVettore");
                    jsonWriter.WriteStartObject();
                    // The inner writes below also read Denominazione and IDCodice lengths.
                    if (pInvoiceBody.Body_DatiGenerali.DatiTrasporto.CodiceFiscale != null || pInvoiceBody.Body_DatiGenerali.DatiTrasporto.IDCodice != null)
                    {
                        //***** IdFiscaleIVA *****//
                        if (pInvoiceBody.Body_DatiGenerali.DatiTrasporto.IDCodice.Length > 0)
                        {
                            // The carrier's IdFiscaleIVA is written only when its VAT code is not
                            // empty.
                            jsonWriter.WritePropertyName("IdFiscaleIVA");
                            jsonWriter.WriteStartObject();
                            jsonWriter.WritePropertyName("IdPaese");
                            jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.IDPaese);
                            jsonWriter.WritePropertyName("IdCodice");
                            jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.IDCodice);
                            jsonWriter.WriteEndObject();
                        }

                        //***** Codice Fiscale *****//
                        jsonWriter.WritePropertyName("CodiceFiscale");
                        jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.CodiceFiscale);

                        //***** Anagrafica *****//
                        if (pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Denominazione.Length > 0)
                        {
                            // Carrier name: company name when present, otherwise first and last
                            // name.
                            jsonWriter.WritePropertyName("Anagrafica");
                            jsonWriter.WriteStartObject();
                            jsonWriter.WritePropertyName("Denominazione");
                            jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Denominazione);
                            jsonWriter.WriteEndObject();
                        }
                        else
                        {
                            jsonWriter.WritePropertyName("Anagrafica");
                            jsonWriter.WriteStartObject();
                            jsonWriter.WritePropertyName("Nome");
                            jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Nome);
                            jsonWriter.WritePropertyName("Cognome");
                            jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Cognome);
                            jsonWriter.WriteEndObject();
                        }

                        //***** NumeroLicenzaGuida *****//
                        jsonWriter.WritePropertyName("NumeroLicenzaGuida");
                        // A missing licence number is written as an empty string, so the property
                        // is always present.
                        if (pInvoiceBody.Body_DatiGenerali.DatiTrasporto.NumeroLicenzaGuida != null && pInvoiceBody.Body_DatiGenerali.DatiTrasporto.NumeroLicenzaGuida.Length > 0)
                        {
                            jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.NumeroLicenzaGuida);
                        }
                        else
                        {
                            jsonWriter.WriteValue("");
                        }
                    };
                    // Closes DatiAnagraficiVettore.
                    jsonWriter.WriteEndObject();


                    //***** MezzoTrasporto *****//
                    jsonWriter.WritePropertyName("MezzoTrasporto");
                    // The remaining transport fields are written raw, without null checks or
                    // number formatting.
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.MezzoTrasporto);


                    //***** CausaleTrasporto *****//
                    jsonWriter.WritePropertyName("CausaleTrasporto");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.CausaleTrasporto);


                    //***** NumeroColli *****//
                    jsonWriter.WritePropertyName("NumeroColli");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.NumeroColli);


                    //***** Descrizione *****//
                    jsonWriter.WritePropertyName("Descrizione");
                    // Both branches write the same value, so a null description is written as JSON
                    // null.
                    if (pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Descrizione != null)
                    {
                        jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Descrizione);
                    }
                    else { jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.Descrizione); }


                    //***** UnitaMisuraPeso *****//
                    jsonWriter.WritePropertyName("UnitaMisuraPeso");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.UnitaMisuraPeso);


                    //***** PesoLordo *****//
                    jsonWriter.WritePropertyName("PesoLordo");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.PesoLordo);


                    //***** PesoNetto *****//
                    jsonWriter.WritePropertyName("PesoNetto");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.PesoNetto);


                    //***** DataOraRitiro *****//
                    jsonWriter.WritePropertyName("DataOraRitiro");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.DataOraRitiro);


                    //***** DataInizioTrasporto *****//
                    jsonWriter.WritePropertyName("DataInizioTrasporto");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.DataInizioTrasporto);


                    //***** TipoResa *****//
                    jsonWriter.WritePropertyName("TipoResa");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.TipoResa);

                    //***** IndirizzoResa *****//
                    jsonWriter.WritePropertyName("IndirizzoResa");
                    // Empty object in every case.
                    jsonWriter.WriteStartObject();
                    jsonWriter.WriteEndObject();

                    //***** DataOraConsegna *****//
                    jsonWriter.WritePropertyName("DataOraConsegna");
                    jsonWriter.WriteValue(pInvoiceBody.Body_DatiGenerali.DatiTrasporto.DataOraConsegna);

                }//Se DatiTrasporto è valido
                // Closes DatiTrasporto.
                jsonWriter.WriteEndObject();


                //***** FatturaPrincipale *****//
                jsonWriter.WritePropertyName("FatturaPrincipale");
                // Empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                // Closes DatiGenerali.
                jsonWriter.WriteEndObject();



                //********************************
                //*****  DatiBeniServizi *********//
                //********************************
                jsonWriter.WritePropertyName("DatiBeniServizi");
                // Goods-and-services section: the detail lines array, then the summary array.
                jsonWriter.WriteStartObject();

                //***** DettaglioLinee *****//
                jsonWriter.WritePropertyName("DettaglioLinee");
                // The array is written even when there are no lines, and then stays empty.
                jsonWriter.WriteStartArray();
                if (pInvoiceBody.Body_DatiBeniServizi.Count > 0)
                {
                    // One object per line, in list order.
                    foreach (var Vet in pInvoiceBody.Body_DatiBeniServizi)
                    {
                        // Each line writes its own discounts.
                        _foundScontoMaggiorazioneDettLinee = false;
                        jsonWriter.WriteStartObject();
                        //***** NumeroLinea *****//
                        jsonWriter.WritePropertyName("NumeroLinea");
                        // The line number is written as text.
                        jsonWriter.WriteValue(Vet.NumeroLinea.ToString());

                        //***** TipoCessionePrestazione *****//
                        jsonWriter.WritePropertyName("TipoCessionePrestazione");
                        jsonWriter.WriteValue(Vet.TipoCessionePrestazione);

                        //***** CodiceArticolo *****//
                        if (Vet.CodiceArticolo_Tipo != null && Vet.CodiceArticolo_Tipo.Length > 0)
                        {
                            // CodiceArticolo is written only when the code type is present; its
                            // value is written alongside it without its own check.
                            jsonWriter.WritePropertyName("CodiceArticolo");
                            jsonWriter.WriteStartObject();
                            jsonWriter.WritePropertyName("CodiceTipo");
                            jsonWriter.WriteValue(Vet.CodiceArticolo_Tipo);
                            jsonWriter.WritePropertyName("CodiceValore");
                            jsonWriter.WriteValue(Vet.CodiceArticolo_Valore);
                            jsonWriter.WriteEndObject();
                        }

                        //***** Descrizione *****//
                        jsonWriter.WritePropertyName("Descrizione");
                        jsonWriter.WriteValue(Vet.Descrizione);

                        jsonWriter.WritePropertyName("Quantita");
                        // Example: quantity 3 gives "3.00".
                        jsonWriter.WriteValue(Vet.Quantita.ToString("0.00").Replace(",", "."));

                        jsonWriter.WritePropertyName("UnitaMisura");
                        jsonWriter.WriteValue(Vet.UnitaMisura);

                        // Each period date is written only when present.
                        if (Vet.DataInizioPeriodo != null && Vet.DataInizioPeriodo.Length > 0)
                        {
                            jsonWriter.WritePropertyName("DataInizioPeriodo");
                            jsonWriter.WriteValue(Vet.DataInizioPeriodo);
                        }

                        if (Vet.DataFinePeriodo != null && Vet.DataFinePeriodo.Length > 0)
                        {
                            //***** DataFinePeriodo *****//
                            jsonWriter.WritePropertyName("DataFinePeriodo");
                            jsonWriter.WriteValue(Vet.DataFinePeriodo);
                        }

                        //***** PrezzoUnitario *****//
                        jsonWriter.WritePropertyName("PrezzoUnitario");
                        // Unit price keeps seven decimals, e.g. 12.5 gives "12.5000000".
                        jsonWriter.WriteValue(Vet.PrezzoUnitario.ToString("0.0000000").Replace(",", "."));


                        //***** ScontoMaggiorazione *****//
                        if (Vet.ScontoMaggiorazione != null && _foundScontoMaggiorazioneDettLinee == false)
                        {
                            // The line's discounts, each with Tipo and Percentuale only, are
                            // written once per line; the flag stops a second array for the same
                            // line.
                            if (Vet.ScontoMaggiorazione.Count > 0)
                            {
                                jsonWriter.WritePropertyName("ScontoMaggiorazione");
                                jsonWriter.WriteStartArray();
                                foreach (var Item in Vet.ScontoMaggiorazione)
                                {
                                    jsonWriter.WriteStartObject();
                                    jsonWriter.WritePropertyName("Tipo");
                                    jsonWriter.WriteValue(Item.Tipo);
                                    jsonWriter.WritePropertyName("Percentuale");
                                    jsonWriter.WriteValue(Item.Percentuale.ToString("0.00").Replace(",", "."));
                                    jsonWriter.WriteEndObject();
                                }

                                jsonWriter.WriteEndArray();
                                _foundScontoMaggiorazioneDettLinee = true;
                            }
                        }


                        //***** PrezzoTotale *****//
                        jsonWriter.WritePropertyName("PrezzoTotale");
                        // Line total also keeps seven decimals.
                        jsonWriter.WriteValue(Vet.PrezzoTotale.ToString("0.0000000").Replace(",", "."));

                        //***** AliquotaIVA *****//
                        jsonWriter.WritePropertyName("AliquotaIVA");
                        // Example: rate 22 gives "22.00".
                        jsonWriter.WriteValue(Vet.AliquotaIVA.ToString("0.00").Replace(",", "."));



                        //***** Ritenuta *****//
                        if (Vet.Ritenuta != null && Vet.Ritenuta.Length > 0)
                        {
                            // Ritenuta, Natura and RiferimentoAmministrazione are each written
                            // only when present.
                            jsonWriter.WritePropertyName("Ritenuta");
                            jsonWriter.WriteValue(Vet.Ritenuta);
                        }

                        if (Vet.Natura != null && Vet.Natura.Length > 0)
                        {
                            //***** Natura *****//
                            jsonWriter.WritePropertyName("Natura");
                            jsonWriter.WriteValue(Vet.Natura);
                        }

                        if (Vet.RiferimentoAmministrazione != null && Vet.RiferimentoAmministrazione.Length > 0)
                        {
                            //***** RiferimentoAmministrazione *****//
                            jsonWriter.WritePropertyName("RiferimentoAmministrazione");
                            jsonWriter.WriteValue(Vet.RiferimentoAmministrazione);
                        }

                        //***** AltriDatiGestionali *****//
                        jsonWriter.WritePropertyName("AltriDatiGestionali");
                        jsonWriter.WriteStartObject();
                        jsonWriter.WriteEndObject();

                        // Closes the line object; AltriDatiGestionali just above is always an
                        // empty object.
                        jsonWriter.WriteEndObject();
                    } //For each dei dati di dettaglio linee

                }

                // Closes DettaglioLinee.
                jsonWriter.WriteEndArray();

                //***** DatiRiepilogo *****//
                jsonWriter.WritePropertyName("DatiRiepilogo");
                // Summary rows are written once per invoice, not once per line.
                jsonWriter.WriteStartArray();

                foreach (var Vet in pInvoiceBody.Body_DatiBeniServizi)
                {
                    // Only the first line's DatiRiepilogo is written, because the flag is set
                    // after it and reset only for the next invoice. Example: lines A and B with
                    // summaries [22%] and [10%] produce only the 22% row.
                    if (_foundRiepilogo == false)
                    {
                        // Each summary row gives one object.
                        foreach (var Vet2 in Vet.DatiRiepilogo)
                        {
                            jsonWriter.WriteStartObject();

                            jsonWriter.WritePropertyName("AliquotaIVA");
                            // The rate uses two decimals with a dot.
                            jsonWriter.WriteValue(Vet2.AliquotaIVA.ToString("0.00").Replace(",", "."));

                            if (Vet2.Natura != null && Vet2.Natura.Length > 0)
                            {
                                jsonWriter.WritePropertyName("Natura");
                                jsonWriter.WriteValue(Vet2.Natura);
                            }

                            // SpeseAccessorie and Arrotondamento are written when their text is
                            // not empty.
                            if (Vet2.SpeseAccessorie.ToString().Length > 0)
                            {
                                jsonWriter.WritePropertyName("SpeseAccessorie");
                                jsonWriter.WriteValue(Vet2.SpeseAccessorie.ToString("0.00").Replace(",", "."));
                            }

                            if (Vet2.Arrotondamento.ToString().Length > 0)
                            {
                                jsonWriter.WritePropertyName("Arrotondamento");
                                jsonWriter.WriteValue(Vet2.Arrotondamento.ToString("0.00").Replace(",", "."));
                            }

                            jsonWriter.WritePropertyName("ImponibileImporto");
                            jsonWriter.WriteValue(Vet2.ImponibileImporto.ToString("0.00").Replace(",", "."));


                            jsonWriter.WritePropertyName("Imposta");
                            jsonWriter.WriteValue(Vet2.Imposta.ToString("0.00").Replace(",", "."));

                            jsonWriter.WritePropertyName("EsigibilitaIVA");
                            jsonWriter.WriteValue(Vet2.EsigibilitaIVA);

                            // The normative reference is written only when both it and Natura are
                            // non-empty.
                            if (Vet2.RiferimentoNormativo != null && Vet2.Natura != null && Vet2.RiferimentoNormativo.ToString().Length > 0 && Vet2.Natura.Length > 0)
                            {
                                jsonWriter.WritePropertyName("RiferimentoNormativo");
                                jsonWriter.WriteValue(Vet2.RiferimentoNormativo);
                            }

                            jsonWriter.WriteEndObject();
                        }
                        // Set after the first line, whether or not it had summary rows.
                        _foundRiepilogo = true;
                    }

                }

                // Closes DatiRiepilogo; the next call closes DatiBeniServizi.
                jsonWriter.WriteEndArray();
                jsonWriter.WriteEndObject();

                /******************************************
                *************  DatiVeicoli ****************
                ******************************************/
                jsonWriter.WritePropertyName("DatiVeicoli");
                // Empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();



                //************************************
                //************DatiPagamento ***********
                //************************************
                jsonWriter.WritePropertyName("DatiPagamento");
                jsonWriter.WriteStartObject();

                jsonWriter.WritePropertyName("CondizioniPagamento");
                // A null payment condition is written as an empty string, so the property is
                // always present.
                jsonWriter.WriteValue(pInvoiceBody.Body_DatiPagamento.CondizionePagamento == null ? "" : pInvoiceBody.Body_DatiPagamento.CondizionePagamento);

                // DettaglioPagamento is omitted when the detail list is null, and it is an empty
                // array when the list is empty.
                if (pInvoiceBody.Body_DatiPagamento.Pagamento_Dettaglio != null)
                {
                    jsonWriter.WritePropertyName("DettaglioPagamento");
                    jsonWriter.WriteStartArray();
                    if (pInvoiceBody.Body_DatiPagamento.Pagamento_Dettaglio.Count > 0)
                    {
                        foreach (var Dett in pInvoiceBody.Body_DatiPagamento.Pagamento_Dettaglio)
                        {
                            jsonWriter.WriteStartObject();


                            // Most payment fields are written only when present.
                            // ModalitaPagamento, DataScadenzaPagamento and ImportoPagamento are
                            // always written.
                            if (Dett.Beneficiario != null && Dett.Beneficiario.Length > 0)
                            {
                                jsonWriter.WritePropertyName("Beneficiario");
                                jsonWriter.WriteValue(Dett.Beneficiario);
                            }

                            jsonWriter.WritePropertyName("ModalitaPagamento");
                            jsonWriter.WriteValue(Dett.ModalitaPagamento);


                            if (Dett.DatiRiferimentoTerminiPagamento != null && Dett.DatiRiferimentoTerminiPagamento.Length > 0)
                            {
                                jsonWriter.WritePropertyName("DatiRiferimentoTerminiPagamento");
                                jsonWriter.WriteValue(Dett.DatiRiferimentoTerminiPagamento);
                            }

                            if (Dett.GiorniTerminiPagamento != null && Dett.GiorniTerminiPagamento.Length > 0)
                            {
                                jsonWriter.WritePropertyName("GiorniTerminiPagamento");
                                jsonWriter.WriteValue(Dett.GiorniTerminiPagamento);

                            }

                            jsonWriter.WritePropertyName("DataScadenzaPagamento");
                            jsonWriter.WriteValue(Dett.DataScadenzaPagamento);

                            jsonWriter.WritePropertyName("ImportoPagamento");
                            // Example: 61 gives "61.00".
                            jsonWriter.WriteValue(Dett.ImportoPagamento.ToString("0.00").Replace(",", "."));

                            if (Dett.CodUfficioPostale != null && Dett.CodUfficioPostale.Length > 0)
                            {
                                jsonWriter.WritePropertyName("CodUfficioPostale");
                                jsonWriter.WriteValue(Dett.CodUfficioPostale);
                            }

                            if (Dett.CognomeQuietanzante != null && Dett.CognomeQuietanzante.Length > 0)
                            {
                                jsonWriter.WritePropertyName("CognomeQuietanzante");
                                jsonWriter.WriteValue(Dett.CognomeQuietanzante);
                            }

                            if (Dett.NomeQuietanzante != null && Dett.NomeQuietanzante.Length > 0)
                            {
                                jsonWriter.WritePropertyName("NomeQuietanzante");
                                jsonWriter.WriteValue(Dett.NomeQuietanzante);
                            }

                            if (Dett.CFQuietanzante != null && Dett.CFQuietanzante.Length > 0)
                            {
                                jsonWriter.WritePropertyName("CFQuietanzante");
                                jsonWriter.WriteValue(Dett.CFQuietanzante);
                            }

                            if (Dett.TitoloQuietanzante != null && Dett.TitoloQuietanzante.Length > 0)
                            {
                                jsonWriter.WritePropertyName("TitoloQuietanzante");
                                jsonWriter.WriteValue(Dett.TitoloQuietanzante);
                            }

                            if (Dett.IstitutoFinanziario != null && Dett.IstitutoFinanziario.Length > 0)
                            {
                                jsonWriter.WritePropertyName("IstitutoFinanziario");
                                jsonWriter.WriteValue(Dett.IstitutoFinanziario);
                            }

                            if (Dett.IBAN != null && Dett.IBAN.Length > 0)
                            {
                                jsonWriter.WritePropertyName("IBAN");
                                jsonWriter.WriteValue(Dett.IBAN);
                            }

                            if (Dett.ABI != null && Dett.ABI.Length > 0)
                            {
                                jsonWriter.WritePropertyName("ABI");
                                jsonWriter.WriteValue(Dett.ABI);
                            }

                            if (Dett.CAB != null && Dett.CAB.Length > 0)
                            {
                                jsonWriter.WritePropertyName("CAB");
                                jsonWriter.WriteValue(Dett.CAB);
                            }

                            if (Dett.ScontoPagamentoAnticipato != null && Dett.ScontoPagamentoAnticipato.Length > 0)
                            {
                                jsonWriter.WritePropertyName("ScontoPagamentoAnticipato");
                                jsonWriter.WriteValue(Dett.ScontoPagamentoAnticipato);
                            }

                            if (Dett.DataLimitePagamentoAnticipato != null && Dett.DataLimitePagamentoAnticipato.Length > 0)
                            {
                                jsonWriter.WritePropertyName("DataLimitePagamentoAnticipato");
                                jsonWriter.WriteValue(Dett.DataLimitePagamentoAnticipato);
                            }

                            if (Dett.PenalitaPagamentiRitardati != null && Dett.PenalitaPagamentiRitardati.Length > 0)
                            {
                                jsonWriter.WritePropertyName("PenalitaPagamentiRitardati");
                                jsonWriter.WriteValue(Dett.PenalitaPagamentiRitardati);
                            }

                            if (Dett.DataDecorrenzaPenale != null && Dett.DataDecorrenzaPenale.Length > 0)
                            {
                                jsonWriter.WritePropertyName("DataDecorrenzaPenale");
                                jsonWriter.WriteValue(Dett.DataDecorrenzaPenale);
                            }

                            if (Dett.CodicePagamento != null && Dett.CodicePagamento.Length > 0)
                            {
                                jsonWriter.WritePropertyName("CodicePagamento");
                                jsonWriter.WriteValue(Dett.CodicePagamento);
                            }

                            jsonWriter.WriteEndObject();
                        }
                    }
                    // Closes DettaglioPagamento.
                    jsonWriter.WriteEndArray();
                }


                // Closes DatiPagamento.
                jsonWriter.WriteEndObject();
                /*************************
                *****  Allegati ********* 
                ***************************/
                jsonWriter.WritePropertyName("Allegati");
                // Empty object in every case.
                jsonWriter.WriteStartObject();
                jsonWriter.WriteEndObject();

                /************************
                ******FINE ********* 
                ***************************/
                jsonWriter.WriteEndObject();



                // Closes this serial's invoice entry; the end call just above closes
                // FatturaElettronicaBody.
                jsonWriter.WriteEndObject();



            }
            // Closes the "xml" array after the last serial.
            jsonWriter.WriteEndArray();


            jsonWriter.WriteEndObject();

            // strb holds the complete JSON once the root object is closed.
            return strb.ToString();
        }

        /// <summary>
        /// Returns the named top-level property of a JSON object as a string. An empty input gives
        /// "" and a missing key gives null. Text that is not a JSON object makes JObject.Parse
        /// throw, and the exception reaches the caller.
        /// </summary>
        public static string GetKeyValue_FromJson(string pJsonString, string pSearchString)
        {

            // Empty input returns "" at once, without parsing.
            if (pJsonString.ToString().Length > 0)
            {
                JObject jsonObs = JObject.Parse(pJsonString);
                // The explicit string cast turns an absent property into null.
                return (string)jsonObs[pSearchString];
            }

            return "";
        }

        /// <summary>
        /// Deserializes a status reply into RootObject; GetPurchaseInvoices and UpdateStateSDI take
        /// that type, with its InvoiceStates list.
        /// </summary>
        public RootObject ResultStateJson(string pStrJson)
        {

            return JsonConvert.DeserializeObject<RootObject>(pStrJson);
        }


        /// <summary>
        /// Extracts the "Json" property from a server reply, saves its text to a file named after
        /// the invoice ID, and deserializes it into JsonObj.
        /// </summary>
        public JsonObj ResultPurchaseInvoice(string pStrjson, string pIDFe)
        {
            string _StrText = string.Empty;
            // An empty reply skips parsing and saving, leaving _StrText empty for the final
            // deserialization.
            if (pStrjson.ToString().Length > 0)
            {
                JObject jsonObs = JObject.Parse(pStrjson);
                // Convert.ToString turns a missing "Json" property into an empty string, not null.
                _StrText = Convert.ToString(jsonObs["Json"]);
                // The file name prefix is "FE" plus the ID plus "_", e.g. ID 42 gives prefix
                // FE42_.
                if (_StrText != null && _StrText.Length > 0) { WFileManager.SaveJsonFile(_StrText, "FE" + pIDFe + "_", true); }
            }

            // The caller checks the result for null before using it.
            return JsonConvert.DeserializeObject<JsonObj>(_StrText);
        }





        /// <summary>
        /// Builds one DataTable row per purchase invoice whose state equals pSearchState. For each
        /// one it fetches the invoice by ID from the server and flattens the seller, number, date,
        /// amount and type into string columns. A reply with neither header nor body becomes an
        /// error row with the server's messages. IDs whose call fails or returns nothing add no
        /// row. SetPurchaseInvoices later reads the columns by name.
        /// </summary>
        public DataTable GetPurchaseInvoices(RootObject pObj, string pSearchState, string pMainUri, NetDataManager pNetObj, PrimoParser pParserObj)
        {
            string _Query = string.Empty;
            List<string> _push = new List<string>();
            string _msgJson = string.Empty;

            // The column names below are the contract with SetPurchaseInvoices; all are strings.
            DataTable _dt = new DataTable();
            _dt.Columns.Add("ID", System.Type.GetType("System.String"));
            _dt.Columns.Add("SerialID", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeader", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderFornitoreDenominazione", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderFornitoreNome", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderFornitoreCognome", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderFornitorePIVA", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderFornitoreCodiceFiscale", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderInvoiceData", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderInvoiceNumber", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderInvoiceTotalAmount", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonHeaderInvoiceDocumentType", System.Type.GetType("System.String"));
            _dt.Columns.Add("JsonBody", System.Type.GetType("System.String"));
            _dt.Columns.Add("ExtState", System.Type.GetType("System.String"));
            _dt.Columns.Add("ExtInfo", System.Type.GetType("System.String"));

            // Filtering is an exact, case-sensitive match on State.
            foreach (var item in pObj.InvoiceStates.Where(s => s.State == pSearchState).AsEnumerable())
            {
                _msgJson = "";

                if (item.Id != null)
                {
                    Log.Write(null, false, false, " - START  FE ID  [ " + item.Id.ToString() + " ]", "< FE_IN > ");
                    // The company ID appears twice in the path, before the invoice ID.
                    _Query = pMainUri + "E-Billing/info/primo/" + DatiAzienda.IDAzienda + "/" + DatiAzienda.IDAzienda + "/" + item.Id;
                    // A GET with the admin token sent under the "admin-token" name; element 2 of
                    // the reply is checked for "OK" and element 4 holds the body.
                    _push = pNetObj.CallAPI_SendData("", _Query, pNetObj._adminToken, "", "admin-token", "GET", false);

                    if (_push[2] == "OK")
                    {
                        if (_push[4].Length > 0)
                        {
                            string Mypush = _push[4].ToString();

                            // Parsing also saves the invoice's JSON to a file as a side effect.
                            JsonObj _obj = pParserObj.ResultPurchaseInvoice(Mypush, item.Id.ToString());

                            // A null result adds no row and logs "NO FE IMPORTED".
                            if (_obj != null)
                            {
                                DataRow nr = _dt.NewRow();
                                nr["ID"] = item.Id;
                                nr["SerialID"] = item.BillId;

                                //Se dati relativi a FatturaElettronicaHeader  o a FatturaElettronicaBody sono vuoti, recupera i dati di InvoiceExtension
                                if (_obj.FatturaElettronicaHeader == null && _obj.FatturaElettronicaBody == null)
                                {
                                    // With no invoice data, the same reply is read as an
                                    // InvoiceState to recover the server's extended state and
                                    // messages.
                                    InvoiceState myObj = JsonConvert.DeserializeObject<InvoiceState>(Mypush);
                                    if (myObj != null)
                                    {

                                        // The messages are joined with " - " after each, e.g. [a,
                                        // b] gives "a - b - ", and the text fills both the
                                        // supplier-name column and ExtInfo.
                                        foreach (var item2 in myObj.ExtInfo.messagesText)
                                        {
                                            _msgJson = _msgJson + item2 + " - ";
                                        }
                                        nr["JsonHeaderFornitoreDenominazione"] = _msgJson;
                                        nr["ExtState"] = myObj.ExtState.ToString();
                                        nr["ExtInfo"] = _msgJson;
                                        // "ERRORE" marks the row so SetPurchaseInvoices stores
                                        // this text instead of looking up a document type
                                        // description.
                                        nr["JsonHeaderInvoiceDocumentType"] = "ERRORE";

                                    }
                                }
                                else
                                {
                                    nr["JsonHeader"] = _obj.FatturaElettronicaHeader;
                                    nr["JsonHeaderFornitoreDenominazione"] = _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Denominazione == null ? "" : _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Denominazione;
                                    nr["JsonHeaderFornitoreNome"] = _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Nome == null ? "" : _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Nome;
                                    nr["JsonHeaderFornitoreCognome"] = _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Cognome == null ? "" : _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.Anagrafica.Cognome;
                                    nr["JsonHeaderFornitorePIVA"] = _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.IdFiscaleIVA.IdCodice == null ? "" : _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.IdFiscaleIVA.IdCodice;
                                    nr["JsonHeaderFornitoreCodiceFiscale"] = _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.CodiceFiscale == null ? "" : _obj.FatturaElettronicaHeader.CedentePrestatore.DatiAnagrafici.CodiceFiscale;
                                    nr["JsonHeaderInvoiceData"] = _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.Data == null ? "" : _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.Data;
                                    nr["JsonHeaderInvoiceNumber"] = _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.Numero == null ? "" : _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.Numero;
                                    // The total arrives with a dot and is stored with a comma,
                                    // e.g. "122.00" gives "122,00".
                                    nr["JsonHeaderInvoiceTotalAmount"] = _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.ImportoTotaleDocumento == null ? "" : _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.ImportoTotaleDocumento.Replace(".", ",");

                                    // Without a stated total, the total is the sum of taxable
                                    // amount plus tax over all summary rows. Example: (100 + 22)
                                    // and (50 + 11) give 183.
                                    if (_obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.ImportoTotaleDocumento == null)
                                    {
                                        if (_obj.FatturaElettronicaBody != null)
                                        {
                                            double _value = 0;
                                            foreach (var item3 in _obj.FatturaElettronicaBody.DatiBeniServizi.DatiRiepilogo)
                                            {
                                                _value = _value + item3.ImponibileImporto + item3.Imposta;
                                            }
                                            // The sum is converted under the current culture and
                                            // any dot becomes a comma.
                                            nr["JsonHeaderInvoiceTotalAmount"] = _value.ToString().Replace(".", ",");
                                        }
                                    }

                                    // A missing document type is stored as empty;
                                    // SetPurchaseInvoices then maps that empty code.
                                    nr["JsonHeaderInvoiceDocumentType"] = _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.TipoDocumento == null ? "" : _obj.FatturaElettronicaBody.DatiGenerali.DatiGeneraliDocumento.TipoDocumento;
                                    nr["JsonBody"] = "";
                                    nr["ExtState"] = "";
                                    nr["ExtInfo"] = "";

                                }


                                // Rows are added only here, so each filtered ID yields at most one
                                // row.
                                _dt.Rows.Add(nr);

                                Log.Write(null, false, false, " - END  FE ID  [ " + item.Id.ToString() + " ]", "< FE_IN > ");


                            }
                            else
                            {
                                Log.Write(null, false, false, " --------------------------- NO FE IMPORTED -  ID  [ " + item.Id.ToString() + " ]", "< FE_IN > ");
                            }

                        }
                    }


                }


            }



            // Returns the table even when empty; it always has the full set of columns.
            return _dt;
        }


        /// <summary>
        /// Records pDtaSyncro as the last sync time and returns the rows of the named source from
        /// the Access or SQL database, chosen by TypeDB. It returns null only if an exception
        /// escapes the chosen helper, since the helpers catch their own errors and return a
        /// possibly empty table.
        /// </summary>
        public DataTable GetDataForJson(string pNomeOrigine, string pDtaSyncro, string pSearchString = "", int pSearchID = 0)
        {
            DataTable DT = null;
            // Set before the query so the helper, which sets it again, uses the same value.
            LastSyncroDatetime = pDtaSyncro;

            try
            {
                DT = (TypeDB == "0") ? GetDataForSyncro(accessoDatabase.m_ConnectionLocal, pNomeOrigine, LastSyncroDatetime, pSearchString, pSearchID) : GetDataForSyncro_SQL(accessoDatabase.m_ConnectionSQL, pNomeOrigine, LastSyncroDatetime, pSearchString, pSearchID);

            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (GetDataForJson Proc.) - Errore in estrazione dati", "< SYNCRO ERRORE >");
            }


            return DT;
        }


        /// <summary>
        /// Runs the query that accessoDatabase.GetSQLQueryString builds for the named source on the
        /// Access connection and loads the result into a table named after the source. Flag "0" is
        /// passed to the builder. Any error is logged and an empty table is returned. The
        /// connection is opened if closed and closed again afterwards.
        /// </summary>
        public static DataTable GetDataForSyncro(OleDbConnection pConnDb, string pDTName, string pDateSyncro, string pSearchStr = "", int pSearchId = 0)
        {

            DataTable DT = new DataTable(pDTName);
            try
            {
                // In office mode only COMPANY is read; every other source gives an empty table
                // without touching the database.
                if (MOD_OFFICE == "T" && pDTName != "COMPANY") { return DT; }

                if (pConnDb.State == ConnectionState.Closed) { pConnDb.Open(); }
                LastSyncroDatetime = pDateSyncro;
                // The company prefix, sync date, search text and search ID all go to the shared
                // query builder.
                OleDbCommand cmdSelect = new OleDbCommand(accessoDatabase.GetSQLQueryString(pDTName, lastAzienda, LastSyncroDatetime, "0", pSearchId, pSearchStr), pConnDb);

                using (OleDbDataReader drDictionary = cmdSelect.ExecuteReader())
                {
                    // DataTable.Load runs only when rows exist, so an empty result gives a table
                    // with no columns at all.
                    if (drDictionary.HasRows) { DT.Load(drDictionary); }

                    drDictionary.Close();

                }
                cmdSelect.Dispose();
                // Closing here means each call opens the shared connection again.
                pConnDb.Close();
            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (GetDataForSyncro Proc.) - Errore in estrazione dati", "< SYNCRO ERRORE >");
            }

            // Same table object whether loaded, empty or after an error.
            return DT;

        }

        /// <summary>
        /// SQL Server version of GetDataForSyncro: the same office-mode rule, the same query
        /// builder with flag "1", and the same empty-table result on error.
        /// </summary>
        public static DataTable GetDataForSyncro_SQL(SqlConnection pConnDb, string pDTName, string pDateSyncro, string pSearchStr = "", int pSearchID = 0)
        {

            DataTable DT = new DataTable(pDTName);
            try
            {
                // Office mode again limits reads to COMPANY.
                if (MOD_OFFICE == "T" && pDTName != "COMPANY") { return DT; }

                if (pConnDb.State == ConnectionState.Closed) { pConnDb.Open(); }
                LastSyncroDatetime = pDateSyncro;

                // Flag "1" asks the builder for the SQL Server form of the query.
                SqlCommand cmdSelect = new SqlCommand(accessoDatabase.GetSQLQueryString(pDTName, lastAzienda, LastSyncroDatetime, "1", pSearchID, pSearchStr), pConnDb);

                using (SqlDataReader drDictionary = cmdSelect.ExecuteReader())
                {
                    if (drDictionary.HasRows)
                        DT.Load(drDictionary);


                    drDictionary.Close();
                }

                cmdSelect.Dispose();
                pConnDb.Close();

                // Only INVOICE results with at least one row are logged with their count.
                if (DT.Rows.Count > 0)
                {
                    if (pDTName == "INVOICE")
                    {
                        Log.Write(null, false, false, " - DT dati - [ " + pDTName + " (n." + DT.Rows.Count.ToString() + ") ]", "< SYNCRO >");
                    }
                }

            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (GetDataForSyncro Proc.) - Errore in estrazione dati", "< SYNCRO ERRORE >");
            }

            return DT;

        }


        /// <summary>
        /// Runs a VAT lookup on the Access connection and returns rate, nature, normative reference
        /// and a stamp flag. When the query returns no rows, the default-constructed object comes
        /// back unchanged. When it returns several rows, each one overwrites the fields and the
        /// last row wins.
        /// </summary>
        public TableStructure.objIVA SearchAliquotaIVA(OleDbConnection pConnDb, string pSqlQuery)
        {
            // Default object, returned as is when nothing matches.
            TableStructure.objIVA myObj = new TableStructure.objIVA();

            if (pConnDb.State == ConnectionState.Closed) { pConnDb.Open(); }
            OleDbCommand cmdSelect = new OleDbCommand(pSqlQuery, pConnDb);

            using (OleDbDataReader drDictionary = cmdSelect.ExecuteReader())
            {
                if (drDictionary.HasRows)
                {

                    // Each row overwrites the fields, so the last row wins.
                    while (drDictionary.Read())
                    {
                        // Direct unboxing to decimal: the column must arrive as a decimal value,
                        // otherwise the cast throws; the SQL version uses Convert.ToDecimal
                        // instead.
                        myObj.TGVALORE_Aliquota = (decimal)drDictionary["TGVALORE"];
                        myObj.TGTESTO3_Natura = DBNull.Value == drDictionary["TGTESTO3"] ? "" : (string)drDictionary["TGTESTO3"];
                        myObj.TGDESCR_RifNorm = DBNull.Value == drDictionary["TGDESCR"] ? "" : (string)drDictionary["TGDESCR"];
                        // Column index 3 is TGSPUNTA2 in the select list built by GetAliquotaIVA;
                        // a null value gives a flag of 0.
                        if (drDictionary[3] != DBNull.Value)
                            myObj.TGSPUNTA2_ApplicaBollo = Convert.ToByte(drDictionary["TGSPUNTA2"]);
                        else { myObj.TGSPUNTA2_ApplicaBollo = 0; }
                    }

                }
                drDictionary.Close();
            }
            cmdSelect.Dispose();
            pConnDb.Close();

            return myObj;
        }



        /// <summary>
        /// SQL Server version of SearchAliquotaIVA with the same last-row-wins rule and default
        /// result.
        /// </summary>
        public TableStructure.objIVA SearchAliquotaIVA_SQL(SqlConnection pConnDb, string pSqlQuery)
        {
            TableStructure.objIVA myObj = new TableStructure.objIVA();

            if (pConnDb.State == ConnectionState.Closed) { pConnDb.Open(); }
            SqlCommand cmdSelect = new SqlCommand(pSqlQuery, pConnDb);

            using (SqlDataReader drDictionary = cmdSelect.ExecuteReader())
            {
                if (drDictionary.HasRows)
                {

                    while (drDictionary.Read())
                    {
                        // Convert.ToDecimal accepts any numeric column type, unlike the direct
                        // cast in the Access version.
                        myObj.TGVALORE_Aliquota = Convert.ToDecimal(drDictionary["TGVALORE"]);
                        myObj.TGTESTO3_Natura = DBNull.Value == drDictionary["TGTESTO3"] ? "" : (string)drDictionary["TGTESTO3"];
                        myObj.TGDESCR_RifNorm = DBNull.Value == drDictionary["TGDESCR"] ? "" : (string)drDictionary["TGDESCR"];
                        if (drDictionary[3] != DBNull.Value)
                            myObj.TGSPUNTA2_ApplicaBollo = Convert.ToByte(drDictionary["TGSPUNTA2"]);
                        else { myObj.TGSPUNTA2_ApplicaBollo = 0; }
                    }

                }
                drDictionary.Close();
            }
            cmdSelect.Dispose();
            pConnDb.Close();

            return myObj;
        }



        /// <summary>
        /// Looks up a VAT code in the company-prefixed TAB_GEN table under key CODIVA, stores the
        /// result in the iVA field and returns it.
        /// </summary>
        public TableStructure.objIVA GetAliquotaIVA(string pSearchCodIVA)
        {
            iVA = new TableStructure.objIVA();

            // Null becomes an empty code and apostrophes are doubled, e.g. code A'B is sent as
            // 'A''B'.
            string QueryString = "Select TGVALORE, TGDESCR, TGTESTO3, TGSPUNTA2  FROM " + lastAzienda + "TAB_GEN WHERE TGCHIAVE = 'CODIVA' AND TGCODICE = '" + (pSearchCodIVA ?? "").Replace("'", "''") + "'";

            // The same query text is run on whichever database TypeDB selects.
            iVA = (TypeDB == "0") ? SearchAliquotaIVA(accessoDatabase.m_ConnectionLocal, QueryString) : SearchAliquotaIVA_SQL(accessoDatabase.m_ConnectionSQL, QueryString);

            return iVA;

        }


        /// <summary>
        /// Writes each row of a GetPurchaseInvoices table into WEB_INVOICEIN in the temporary
        /// database. A row whose ID already exists as F_WebSerial is updated, and any other row is
        /// inserted. It returns false, after logging, on the first exception; rows written before
        /// the failure stay written. The finally block closes the temporary connection on both
        /// paths.
        /// </summary>
        public Boolean SetPurchaseInvoices(DataTable pDTInvoices)
        {
            // "I" for insert or "U" for update, decided again for every row.
            string _checkNextID = "";
            string _tipoDocTemp = "";
            string _strTemp = "";
            try
            {
                // ParseDB must already have set up m_ConnectTemp via ConnectStringTemp, or there
                // is no temporary connection to open.
                if (accessoDatabase.m_ConnectTemp.State == ConnectionState.Closed) { accessoDatabase.m_ConnectTemp.Open(); }
                OleDbCommand myCommand = new OleDbCommand();
                OleDbDataReader reader = null;

                // OleDb binds parameters by position, not by name, so the order of the Add calls
                // below must follow the order of the markers in each statement.
                string InsertSQL = "INSERT INTO WEB_INVOICEIN " +
                "(F_WebSerial, F_SerialID, F_Denominazione, F_PIVA, F_CodiceFiscale, F_NroFattura, F_DataFattura, F_ImportoFattura, F_TipoDocumento, F_Inserted) VALUES " +
                "(@F_WebSerial, @F_SerialID,  @F_Denominazione, F_PIVA, @F_CodiceFiscale, @F_NroFattura, @F_DataFattura, @F_ImportoFattura, @F_TipoDocumento, @F_Inserted)";

                // In this statement the WHERE marker comes last, which is why the ID is added
                // after all the SET values.
                string UpdateSQL = "UPDATE WEB_INVOICEIN SET F_SerialID=@F_SerialID, F_Denominazione=@F_Denominazione, F_PIVA=@F_PIVA, F_CodiceFiscale=@F_CodiceFiscale, " +
                                "F_NroFattura=@F_NroFattura, F_DataFattura=@F_DataFattura, F_ImportoFattura=@F_ImportoFattura, F_TipoDocumento=@F_TipoDocumento, F_Inserted=@F_Inserted " +
                                " WHERE F_WebSerial=@F_WebSerial";


                // One lookup plus one insert or update per row; with no rows the method returns
                // true without writing.
                foreach (DataRow drow in pDTInvoices.Rows)
                {
                    myCommand.CommandText = "Select F_Inserted from WEB_INVOICEIN WHERE F_WebSerial = ?";
                    myCommand.Connection = accessoDatabase.m_ConnectTemp;
                    myCommand.Parameters.Clear();
                    // The row's ID, the server invoice ID, is the key matched against F_WebSerial.
                    myCommand.Parameters.Add("?", OleDbType.BigInt).Value = drow["ID"];

                    // Only the presence of a row matters; the F_Inserted value read is not used.
                    using (reader = myCommand.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            reader.Read();
                            _checkNextID = "U";
                        }
                        else
                        {
                            _checkNextID = "I";
                        }
                    }
                    reader.Close();
                    myCommand.Dispose();


                    myCommand.Connection = accessoDatabase.m_ConnectTemp;
                    myCommand.CommandType = CommandType.Text;

                    if (_checkNextID == "I")
                    {
                        myCommand.CommandText = InsertSQL;
                        myCommand.Parameters.Clear();

                        // Insert order: web serial, serial ID, name, VAT, fiscal code, number,
                        // date, amount, type, timestamp.
                        myCommand.Parameters.Add("?", OleDbType.BigInt).Value = drow["ID"];
                        // An empty serial ID is stored as 0.
                        myCommand.Parameters.Add("?", OleDbType.BigInt).Value = (drow["SerialID"] == null || drow["SerialID"].ToString().Length == 0 ? (long)0 : drow["SerialID"]);

                        _strTemp = Convert.ToString(drow["JsonHeaderFornitoreDenominazione"]);
                        // A missing company name falls back to surname, space, first name, e.g.
                        // surname X and name Y give "X Y".
                        if (_strTemp.Length == 0) { _strTemp = Convert.ToString(drow["JsonHeaderFornitoreCognome"]) + " " + Convert.ToString(drow["JsonHeaderFornitoreNome"]); }

                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = _strTemp;
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderFornitorePIVA"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderFornitorePIVA"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderFornitoreCodiceFiscale"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderFornitoreCodiceFiscale"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderInvoiceNumber"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderInvoiceNumber"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderInvoiceData"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderInvoiceData"]));
                        // The amount text, already in comma form, is passed unchanged.
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderInvoiceTotalAmount"]);

                        _tipoDocTemp = "";
                        // Error rows keep their "ERRORE" text; all other codes are translated by
                        // TipoDocumento.GetTipoDocumentoDescription.
                        if (drow["JsonHeaderInvoiceDocumentType"].ToString().ToUpper().StartsWith("ERRORE"))
                        { _tipoDocTemp = Convert.ToString(drow["JsonHeaderInvoiceDocumentType"]); }
                        else
                        { _tipoDocTemp = TipoDocumento.GetTipoDocumentoDescription(Convert.ToString(drow["JsonHeaderInvoiceDocumentType"])); }

                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = _tipoDocTemp;
                        // The current time is round-tripped through a string, dropping fractions
                        // of a second.
                        myCommand.Parameters.Add("?", OleDbType.Date).Value = Convert.ToDateTime(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));

                        //Eseguo inserimento...
                        myCommand.ExecuteNonQuery();
                        myCommand.Dispose();
                        _tipoDocTemp = "";

                    }

                    if (_checkNextID == "U")
                    {
                        myCommand.CommandText = UpdateSQL;
                        myCommand.Parameters.Clear();


                        // Update order starts at the serial ID and ends with the web serial for
                        // the WHERE clause.
                        myCommand.Parameters.Add("?", OleDbType.BigInt).Value = (drow["SerialID"] == null || drow["SerialID"].ToString().Length == 0 ? (long)0 : drow["SerialID"]);

                        _strTemp = Convert.ToString(drow["JsonHeaderFornitoreDenominazione"]);
                        if (_strTemp.Length == 0) { _strTemp = Convert.ToString(drow["JsonHeaderFornitoreCognome"]) + " " + Convert.ToString(drow["JsonHeaderFornitoreNome"]); }

                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = _strTemp;
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderFornitorePIVA"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderFornitorePIVA"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderFornitoreCodiceFiscale"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderFornitoreCodiceFiscale"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderInvoiceNumber"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderInvoiceNumber"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderInvoiceData"].ToString().Length == 0 ? "" : Convert.ToString(drow["JsonHeaderInvoiceData"]));
                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = (drow["JsonHeaderInvoiceTotalAmount"]);

                        _tipoDocTemp = "";
                        if (drow["JsonHeaderInvoiceDocumentType"].ToString().ToUpper().StartsWith("ERRORE"))
                        { _tipoDocTemp = Convert.ToString(drow["JsonHeaderInvoiceDocumentType"]); }
                        else
                        { _tipoDocTemp = TipoDocumento.GetTipoDocumentoDescription(Convert.ToString(drow["JsonHeaderInvoiceDocumentType"])); }

                        myCommand.Parameters.Add("?", OleDbType.VarChar).Value = _tipoDocTemp;
                        myCommand.Parameters.Add("?", OleDbType.Date).Value = Convert.ToDateTime(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
                        // Added last to bind to WHERE F_WebSerial.
                        myCommand.Parameters.Add("?", OleDbType.BigInt).Value = drow["ID"];
                        //Eseguo aggiornamento...
                        myCommand.ExecuteNonQuery();
                        myCommand.Dispose();
                        _tipoDocTemp = "";
                    }
                }

                // Reached only when every row was written without an exception.
                return true;


            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (SetPurchaseInvoices - Proc.) - Errore in scrittura dati fatture passive", "ERRORE");
                return false;
            }
            finally
            {
                //riga aggiunta in fondo al try (che viene eseguita sia in caso di errore che sucesso
                //per chiudere la connessione al db
                if (accessoDatabase.m_ConnectTemp.State == ConnectionState.Open) { accessoDatabase.m_ConnectTemp.Close(); }
            }
        }

        /// <summary>
        /// Sets MVSTATFE on the company-prefixed DOC_MAST for each listed invoice, with
        /// InvoiceState as the new value. State "116" also sets MVSTASDI to "INVALID_LICENSE". The
        /// statement chosen depends on the state, either "3" or "116". Errors are logged and the
        /// method still returns true, so the return value never signals failure.
        /// </summary>
        public Boolean UpdateStateInvoices(List<TableStructure.objINVOICE> pListInvoices, byte pStateChanged)
        {

            // Only MVSTATFE changes; this statement is chosen for state "3".
            string InsertSQL_to_Availables = "UPDATE " + lastAzienda + "DOC_MAST SET MVSTATFE = @MVSTATFE WHERE MVSERIAL = @MVSERIAL";
            // Also sets MVSTASDI; chosen for state "116".
            string InsertSQL_to_Blocked = "UPDATE " + lastAzienda + "DOC_MAST SET MVSTATFE = @MVSTATFE, MVSTASDI = @MVSTASDI WHERE MVSERIAL = @MVSERIAL";

            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand myCommand = new OleDbCommand();
                    myCommand.CommandType = CommandType.Text;
                    myCommand.Connection = accessoDatabase.m_ConnectionLocal;

                    // The connection is opened once for the whole list and closed after the loop.
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed) { accessoDatabase.m_ConnectionLocal.Open(); }

                    // ToList iterates over a copy, so the caller's list can change without
                    // disturbing the loop.
                    foreach (var itemInv in pListInvoices.ToList())
                    {
                        myCommand.Connection = accessoDatabase.m_ConnectionLocal;
                        // For any other state the command keeps its previous text.
                        if (itemInv.InvoiceState == "3") { myCommand.CommandText = InsertSQL_to_Availables; }
                        else if (itemInv.InvoiceState == "116") { myCommand.CommandText = InsertSQL_to_Blocked; }
                        myCommand.Parameters.Clear();
                        // The state text is converted to a byte and must lie between 0 and 255,
                        // e.g. "116" becomes 116; non-numeric text throws and is logged by the
                        // catch.
                        myCommand.Parameters.Add("?", OleDbType.SmallInt).Value = Convert.ToByte(itemInv.InvoiceState);
                        // Positional OleDb binding: the MVSTASDI value must come between the state
                        // and the serial, matching the second statement's order.
                        if (itemInv.InvoiceState == "116") { myCommand.Parameters.Add("?", OleDbType.VarChar).Value = "INVALID_LICENSE"; }
                        // Added last to bind to WHERE MVSERIAL.
                        myCommand.Parameters.Add("?", OleDbType.Integer).Value = itemInv.InvoiceID;
                        myCommand.ExecuteNonQuery();
                        myCommand.Dispose();

                    }

                    // The closing runs only when no exception occurred.
                    accessoDatabase.m_ConnectionLocal.Close();
                    InsertSQL_to_Availables = "";


                }
                else if (TypeDB == "1")
                {
                    // SQL Server branch: the same logic, with parameters bound by @name.
                    SqlCommand myCommand = new SqlCommand();
                    myCommand.CommandType = CommandType.Text;
                    myCommand.Connection = accessoDatabase.m_ConnectionSQL;

                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed) { accessoDatabase.m_ConnectionSQL.Open(); }

                    foreach (var itemInv in pListInvoices.ToList())
                    {
                        myCommand.Connection = accessoDatabase.m_ConnectionSQL;
                        if (itemInv.InvoiceState == "3") { myCommand.CommandText = InsertSQL_to_Availables; }
                        else if (itemInv.InvoiceState == "116") { myCommand.CommandText = InsertSQL_to_Blocked; }
                        myCommand.Parameters.Clear();
                        // The named parameters match the @ markers, so their order does not matter
                        // here.
                        myCommand.Parameters.Add("@MVSTATFE", SqlDbType.SmallInt).Value = Convert.ToByte(itemInv.InvoiceState);
                        if (itemInv.InvoiceState == "116") { myCommand.Parameters.Add("@MVSTASDI", SqlDbType.VarChar).Value = "INVALID_LICENSE"; }
                        myCommand.Parameters.Add("@MVSERIAL", SqlDbType.Int).Value = itemInv.InvoiceID;
                        myCommand.ExecuteNonQuery();
                        myCommand.Dispose();

                    }

                    accessoDatabase.m_ConnectionSQL.Close();
                    InsertSQL_to_Availables = "";

                }


            }
            catch (Exception er8)
            {
                Log.Write(er8, true, true, "Update State Invoices (UpdateStateInvoices).", "ERRORE");

            }

            // Returned on every path, including after a logged error.
            return true;
        }

        /// <summary>
        /// Reads the sync bookmark NCNEXTTIMEIDFE from NUM_CONN, which UpdateStateSDI stores. It
        /// returns "0" when there are no rows, when TypeDB is neither "0" nor "1", or when an error
        /// occurs, and the argument is not used. With several rows, the last one read wins.
        /// </summary>
        public string GetNextTimeID(string _temp)
        {
            // Default bookmark when nothing is read.
            string _res = "0";
            try
            {
                if (TypeDB == "0")
                {
                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed) { accessoDatabase.m_ConnectionLocal.Open(); }

                    // The bookmark table has no company prefix.
                    OleDbCommand cmdSelect = new OleDbCommand("SELECT NCNEXTTIMEIDFE FROM NUM_CONN", accessoDatabase.m_ConnectionLocal);

                    using (OleDbDataReader drDictionary = cmdSelect.ExecuteReader())
                    {
                        if (drDictionary.HasRows)
                        {
                            while (drDictionary.Read())
                            {
                                // Each row overwrites the result, so the last row wins.
                                _res = drDictionary["NCNEXTTIMEIDFE"].ToString();
                            }
                        }

                        drDictionary.Close();

                    }
                    cmdSelect.Dispose();
                    accessoDatabase.m_ConnectionLocal.Close();

                }
                else if (TypeDB == "1")
                {
                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed) { accessoDatabase.m_ConnectionSQL.Open(); }

                    SqlCommand cmdSelect = new SqlCommand("SELECT NCNEXTTIMEIDFE FROM NUM_CONN", accessoDatabase.m_ConnectionSQL);

                    using (SqlDataReader drDictionary = cmdSelect.ExecuteReader())
                    {
                        if (drDictionary.HasRows)
                        {
                            while (drDictionary.Read())
                            {
                                _res = drDictionary["NCNEXTTIMEIDFE"].ToString();
                            }
                        }

                        drDictionary.Close();

                    }
                    cmdSelect.Dispose();
                    accessoDatabase.m_ConnectionSQL.Close();

                }


            }
            catch (Exception er1)
            {
                Log.Write(er1, true, true, "Errore lettura bookmark (GetNextTimeID).", "ERRORE");

            }

            // Always a string, even when the stored value is numeric.
            return _res;
        }


        /// <summary>
        /// Applies server invoice states to the company's documents and then stores pNextTimeId as
        /// the new bookmark. For each state with a BillId, it maps the server state to a local code
        /// with GetPrimoStateCode and updates DOC_MAST. When the state has messages or a delivery
        /// or non-delivery time, it inserts or updates the matching DOC_FE_INFO row. Errors are
        /// logged and true is returned on every path.
        /// </summary>
        public Boolean UpdateStateSDI(RootObject pObjInvoices, string pNextTimeId)
        {

            // Sets the local code and the server's extended state on the document whose MVSERIAL
            // equals BillId.
            string InsertSQL_to_UpdateState = "UPDATE " + lastAzienda + "DOC_MAST SET MVSTATFE=@MVSTATFE, MVSTASDI =@MVSTASDI  WHERE MVSERIAL = @MVSERIAL";
            // No WHERE clause: every row of NUM_CONN takes the new bookmark.
            string InsertSQL_to_UpdateTimeBook = "UPDATE NUM_CONN SET NCNEXTTIMEIDFE =@NCNEXTTIMEIDFE";
            // The insert and the update list the info, the date and the serial in the same order,
            // so the OleDb branch can bind both with one positional sequence.
            string InsertSQL_to_Insert_Info = "INSERT INTO " + lastAzienda + "DOC_FE_INFO (MV__INFO, MVDELIVERYDATE,MVSERIAL) VALUES (@MV__INFO, @MVDELIVERYDATE, @MVSERIAL) ";
            string InsertSQL_to_Update_Info = "UPDATE " + lastAzienda + "DOC_FE_INFO SET MV__INFO=@MV__INFO, MVDELIVERYDATE=@MVDELIVERYDATE WHERE MVSERIAL = @MVSERIAL";
            // Set to "I" or "U" each time the info lookup runs, so its value from a previous item
            // is always replaced before use.
            string _checkNextID = "";
            string _exInfoTemp = "";
            string _valueTemp = "";
            string _extState = string.Empty;

            try
            {
                if (TypeDB == "0")
                {
                    OleDbCommand myCommand = new OleDbCommand();
                    myCommand.CommandType = CommandType.Text;
                    myCommand.Connection = accessoDatabase.m_ConnectionLocal;

                    if (accessoDatabase.m_ConnectionLocal.State == ConnectionState.Closed) { accessoDatabase.m_ConnectionLocal.Open(); }

                    foreach (InvoiceState item in pObjInvoices.InvoiceStates)
                    {
                        // States without a BillId cannot be matched to a document and are skipped.
                        if (item.BillId != null && item.BillId.Length > 0)
                        {
                            myCommand.Connection = accessoDatabase.m_ConnectionLocal;
                            myCommand.CommandText = InsertSQL_to_UpdateState;
                            myCommand.Parameters.Clear();
                            // ExtState is normalised to upper case, with null or empty becoming
                            // "", for the mapping below.
                            if (item.ExtState == null) { _extState = ""; }
                            else if (item.ExtState.ToString().Length == 0) { _extState = ""; }
                            else { _extState = item.ExtState.ToString().ToUpper(); }
                            // Example: state "completed" with ext state "delivery_receipt_b2b"
                            // maps to "210".
                            _valueTemp = GetPrimoStateCode(item.State.ToUpper(), _extState);
                            // When the mapping returns nothing, "3" is written instead.
                            myCommand.Parameters.Add("?", OleDbType.VarChar).Value = _valueTemp.Length == 0 ? "3" : _valueTemp;
                            // The raw ExtState, not the upper-cased copy, goes to MVSTASDI; null
                            // becomes "".
                            myCommand.Parameters.Add("?", OleDbType.VarChar).Value = item.ExtState != null ? item.ExtState : "";
                            // BillId is converted with Convert.ToInt64, so non-numeric text throws
                            // and stops the rest of the batch through the catch.
                            myCommand.Parameters.Add("?", OleDbType.BigInt).Value = Convert.ToInt64(item.BillId); ;
                            myCommand.ExecuteNonQuery();
                            myCommand.Dispose();

                            // Messages are joined, each followed by a newline, e.g. [a, b] gives
                            // "a\r\nb\r\n" on Windows.
                            _exInfoTemp = string.Empty;
                            if (item.ExtInfo != null)
                            {
                                if (item.ExtInfo.messagesText.Count > 0)
                                {
                                    foreach (var extMessage in item.ExtInfo.messagesText)
                                    {
                                        _exInfoTemp = _exInfoTemp + extMessage.ToString() + Environment.NewLine;
                                    }
                                }
                            }

                            // An info row is written only when there is message text or either
                            // timestamp.
                            if (_exInfoTemp.Length > 0 || item.DeliveryDateTime != null || item.NotDeliveryDateTime != null)
                            {
                                // Checks whether this document already has an info row, to choose
                                // between insert and update.
                                OleDbCommand cmdSelect = new OleDbCommand("SELECT MVSERIAL FROM " + lastAzienda + "DOC_FE_INFO WHERE MVSERIAL=?", accessoDatabase.m_ConnectionLocal);
                                cmdSelect.Parameters.Add("?", OleDbType.BigInt).Value = Convert.ToInt64(item.BillId);

                                using (OleDbDataReader dr = cmdSelect.ExecuteReader())
                                {
                                    if (dr.HasRows)
                                    {
                                        while (dr.Read())
                                        {
                                            _checkNextID = "U";
                                        }
                                    }
                                    else { _checkNextID = "I"; }

                                    dr.Close();
                                }
                                cmdSelect.Dispose();

                                // Always true once the lookup above has run.
                                if (_checkNextID.Length > 0)
                                {
                                    OleDbCommand myCommand2 = new OleDbCommand();
                                    myCommand2.CommandType = CommandType.Text;
                                    myCommand2.Connection = accessoDatabase.m_ConnectionLocal;
                                    if (_checkNextID == "I")
                                    {
                                        myCommand2.CommandText = InsertSQL_to_Insert_Info;
                                        myCommand2.Parameters.Clear();
                                    }
                                    else if (_checkNextID == "U")
                                    {
                                        myCommand2.CommandText = InsertSQL_to_Update_Info;
                                        myCommand2.Parameters.Clear();
                                    }
                                    // The delivery time is preferred; without it the non-delivery
                                    // time is used, otherwise "".
                                    _valueTemp = item.DeliveryDateTime;
                                    if (_valueTemp == null || _valueTemp.Length == 0) { _valueTemp = item.NotDeliveryDateTime != null ? item.NotDeliveryDateTime : ""; }
                                    if (_valueTemp == null) { _valueTemp = ""; }

                                    // Positional binding: info, then date, then serial, valid for
                                    // both the insert and the update statements.
                                    myCommand2.Parameters.AddWithValue("?", OleDbType.VarChar).Value = _exInfoTemp;
                                    // A present date is parsed and rewritten as yyyy-MM-dd
                                    // HH:mm:ss, while an absent one is stored as a database null.
                                    myCommand2.Parameters.AddWithValue("?", OleDbType.Date).Value = _valueTemp.Length > 0 ? Convert.ToDateTime(_valueTemp).ToString("yyyy-MM-dd HH:mm:ss") : DBNull.Value as object;
                                    myCommand2.Parameters.AddWithValue("?", OleDbType.BigInt).Value = Convert.ToInt64(item.BillId); ;
                                    myCommand2.ExecuteNonQuery();
                                    myCommand2.Dispose();
                                }
                            }

                        }

                    }

                    //***********************
                    //Aggiorna il bookmark
                    //***********************

                    myCommand.Connection = accessoDatabase.m_ConnectionLocal;
                    // The bookmark is written after the loop even when no state was processed;
                    // GetNextTimeID reads it back for the next sync.
                    myCommand.CommandText = InsertSQL_to_UpdateTimeBook;
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.Add("?", OleDbType.VarChar).Value = pNextTimeId;
                    myCommand.ExecuteNonQuery();
                    myCommand.Dispose();

                    // The connection is closed only when everything above succeeded.
                    accessoDatabase.m_ConnectionLocal.Close();
                    InsertSQL_to_UpdateState = "";


                }
                else if (TypeDB == "1")
                {
                    // SQL Server branch with @name parameters, following the same steps.
                    SqlCommand myCommand = new SqlCommand();
                    myCommand.CommandType = CommandType.Text;
                    myCommand.Connection = accessoDatabase.m_ConnectionSQL;

                    if (accessoDatabase.m_ConnectionSQL.State == ConnectionState.Closed) { accessoDatabase.m_ConnectionSQL.Open(); }

                    foreach (InvoiceState item in pObjInvoices.InvoiceStates)
                    {
                        // As in the Access branch, states without a BillId are skipped.
                        if (item.BillId != null && item.BillId.Length > 0)
                        {
                            myCommand.Connection = accessoDatabase.m_ConnectionSQL;
                            myCommand.CommandText = InsertSQL_to_UpdateState;
                            myCommand.Parameters.Clear();

                            if (item.ExtState == null) { _extState = ""; }
                            else if (item.ExtState.ToString().Length == 0) { _extState = ""; }
                            else { _extState = item.ExtState.ToString().ToUpper(); }

                            // The mapping uses the upper-cased state and the normalised ext state.
                            _valueTemp = GetPrimoStateCode(item.State.ToUpper(), _extState);

                            // In this branch the mapped code is bound as returned, with no "3"
                            // fallback.
                            myCommand.Parameters.Add("@MVSTATFE", SqlDbType.VarChar).Value = _valueTemp;
                            // In this branch MVSTASDI receives the upper-cased ext state.
                            myCommand.Parameters.Add("@MVSTASDI", SqlDbType.VarChar).Value = _extState;
                            myCommand.Parameters.Add("@MVSERIAL", SqlDbType.Int).Value = Convert.ToInt64(item.BillId); ;
                            myCommand.ExecuteNonQuery();
                            myCommand.Dispose();

                            // Messages are joined with newlines, as in the Access branch.
                            _exInfoTemp = string.Empty;
                            if (item.ExtInfo != null)
                            {
                                if (item.ExtInfo.messagesText.Count > 0)
                                {
                                    foreach (var extMessage in item.ExtInfo.messagesText)
                                    {
                                        _exInfoTemp = _exInfoTemp + extMessage.ToString() + Environment.NewLine;
                                    }
                                }
                            }

                            // Same condition as in the Access branch for writing the info row.
                            if (_exInfoTemp.Length > 0 || item.DeliveryDateTime != null || item.NotDeliveryDateTime != null)
                            {
                                SqlCommand cmdSelect = new SqlCommand("SELECT MVSERIAL FROM " + lastAzienda + "DOC_FE_INFO WHERE MVSERIAL=@MVSERIAL", accessoDatabase.m_ConnectionSQL);
                                cmdSelect.Parameters.Add("@MVSERIAL", SqlDbType.BigInt).Value = Convert.ToInt64(item.BillId);

                                using (SqlDataReader dr = cmdSelect.ExecuteReader())
                                {
                                    if (dr.HasRows)
                                    {
                                        while (dr.Read())
                                        {
                                            _checkNextID = "U";
                                        }
                                    }
                                    else { _checkNextID = "I"; }

                                    dr.Close();
                                }
                                cmdSelect.Dispose();

                                if (_checkNextID.Length > 0)
                                {
                                    SqlCommand myCommand2 = new SqlCommand();
                                    myCommand2.CommandType = CommandType.Text;
                                    myCommand2.Connection = accessoDatabase.m_ConnectionSQL;
                                    if (_checkNextID == "I")
                                    {
                                        myCommand2.CommandText = InsertSQL_to_Insert_Info;
                                        myCommand2.Parameters.Clear();
                                    }
                                    else if (_checkNextID == "U")
                                    {
                                        myCommand2.CommandText = InsertSQL_to_Update_Info;
                                        myCommand2.Parameters.Clear();
                                    }
                                    // Delivery time first, then non-delivery time, then empty.
                                    _valueTemp = item.DeliveryDateTime;
                                    if (_valueTemp == null || _valueTemp.Length == 0) { _valueTemp = item.NotDeliveryDateTime != null ? item.NotDeliveryDateTime : ""; }
                                    if (_valueTemp == null) { _valueTemp = ""; }

                                    // These parameter names have no @ prefix, unlike the @ markers
                                    // in the statements.
                                    myCommand2.Parameters.Add("MV__INFO", SqlDbType.Text).Value = _exInfoTemp;
                                    myCommand2.Parameters.Add("MVDELIVERYDATE", SqlDbType.DateTime).Value = _valueTemp.Length > 0 ? Convert.ToDateTime(_valueTemp).ToString("yyyy-MM-dd HH:mm:ss") : DBNull.Value as object;
                                    myCommand2.Parameters.Add("MVSERIAL", SqlDbType.BigInt).Value = Convert.ToInt64(item.BillId);
                                    myCommand2.ExecuteNonQuery();
                                    myCommand2.Dispose();
                                }
                            }



                        }

                    }

                    ///REgistra nuovo numero sequenziale ID fattura da cui ripartire per i successivi allineamenti...
                    myCommand.Connection = accessoDatabase.m_ConnectionSQL;
                    myCommand.CommandText = InsertSQL_to_UpdateTimeBook;
                    myCommand.Parameters.Clear();
                    // Stores the bookmark that GetNextTimeID returns on the next sync.
                    myCommand.Parameters.Add("@NCNEXTTIMEIDFE", SqlDbType.VarChar).Value = pNextTimeId;
                    myCommand.ExecuteNonQuery();
                    myCommand.Dispose();

                    accessoDatabase.m_ConnectionSQL.Close();
                    InsertSQL_to_UpdateState = "";

                }


            }
            catch (Exception er2)
            {
                Log.Write(er2, true, true, "Update State Invoices from SDI (UpdateStateSDI).", "ERRORE");
            }

            // Returned even after a logged error, so callers cannot detect failure from it.
            return true;
        }


        /// <summary>
        /// Maps an upper-case server state name to a local state code and returns "" for unknown
        /// names. Only "COMPLETED" (code "8") is refined further by the server's extended state.
        /// </summary>
        public string GetPrimoStateCode(string pStateValue, string pSDIState)
        {
            // Stays empty for any name not listed below.
            string _myState = string.Empty;

            // Matching is exact and case-sensitive, which is why callers upper-case the state
            // first.
            switch (pStateValue)
            {
                case "CREATINGXML":
                    _myState = "3";
                    break;
                case "XMLOK":
                    _myState = "201";
                    break;
                case "READYFORSDI":
                    _myState = "5";
                    break;
                case "SENDINGTOSDI":
                    _myState = "6";
                    break;
                case "WAITINGCOMPLETATION":
                    _myState = "7";
                    break;
                case "COMPLETED":
                    _myState = "8";
                    break;
                case "NOCREDITERROR":
                    _myState = "101";
                    break;
                case "INVALIDXML":
                    _myState = "102";
                    break;
                case "SENTTOSDIFAILURE":
                    _myState = "103";
                    break;
            }

            // The extended state is considered only when a code was found and the extended state
            // is not empty.
            if (_myState.Length > 0 && pSDIState.Length > 0)
            {
                // Each extended state listed replaces "8" with its own code, e.g. "COMPLETED" with
                // "REJECTION_B2B" gives "114"; any other extended state leaves "8".
                if (_myState == "8" && pSDIState == "VALIDATION_ERROR") { _myState = "113"; }
                if (_myState == "8" && pSDIState == "REJECTION_B2B") { _myState = "114"; }
                if (_myState == "8" && pSDIState == "SIGN_ERROR") { _myState = "115"; }
                if (_myState == "8" && pSDIState == "DELIVERY_RECEIPT_B2B") { _myState = "210"; }
                if (_myState == "8" && pSDIState == "FAILED_DELIVERY_B2B") { _myState = "211"; }
                if (_myState == "8" && pSDIState == "CONSERVATION_ERROR") { _myState = "212"; }
            }


            // Returns "" when the state name is unknown; UpdateStateSDI's Access branch then
            // writes "3".
            return _myState;
        }
        #endregion

    }
}
