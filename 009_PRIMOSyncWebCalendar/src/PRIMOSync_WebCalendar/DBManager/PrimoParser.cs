/*
 * Connects to the company's Access or SQL Server database using settings from an INI file, checks
 * the company's activation against a web API, and keeps a local temp Access database and the web
 * calendar in step. ParseDB fills the shared fields that the queue and event methods read later
 * (TypeDB, lastAzienda, DatiAzienda, timers and the temp database path), and its boolean result
 * says whether syncing may start. UpdateStructTempDB reads a release string stored in WEB_SysInfo,
 * compares it with compareVersion, and adds missing columns through ExecUpdTempDB before it
 * records the new release. The two queue methods read WEB_MAST rows through GetDTCoda and send
 * DELETE or PUT requests to the web API. After each successful call they pass the row to
 * SetTempSyncroDatetime.
 */
using System.Data.OleDb;
namespace PRIMOSync_WebCalendar.DBManager
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using IniParser;
    using IniParser.Model;
    using PRIMOGetWeb.DBManager;
    using PRIMOGetWeb.SettingsIni;
    using static PRIMOGetWeb.SettingsIni.IniSettingsUtils;
    using PRIMOSync_WebCalendar.Utils.Lib;

    public partial class PrimoParser
    {
        // ***************************************************************************************************
        //   Classe di PARSING: questa classe ha lo scopo di interfacciarsi con i database delle Aziende di
        //                      tipo .MDB.
        //                      
        //
        // ***************************************************************************************************

        public bool ParseDB()
        {
            // ResErrore keeps the last web error message so that the case 1 branch of the final
            // switch can still show it after the activation block has ended.
            string ResErrore = "";

            // Any exception in this block is logged and becomes a false result, but the
            // Environment.Exit calls inside it end the process at once and never reach the catch.
            try
            {
                // Normalizzo il file di configurazione di Primo in lettere maiuscole
                UtilityFunc.ConvertFileInUpperCase(PrimoDB.myParGenConfig);

                //Leggo percorso dell'archivio di Primo (PATH_DB)...
                var fileParser = new FileIniDataParser();
                // Three sections of the same parsed file are read in turn: CONN_SQL for the
                // connection, AZIENDA for the company code and OPZIONI for the run mode.
                IniData data = fileParser.ReadFile(PrimoDB.myParGenConfig);
                KeyDataCollection section = data["CONN_SQL"];
                string PathMdb = section["PATH_DB"];
                // TypeDB is kept in a field because the queue and event methods test it again to
                // choose between the Access and the SQL Server connection.
                TypeDB = section["TYPE"];

                // These three values stay empty unless TYPE is "1", and they are used only as
                // arguments to ConnectDataSQL.
                string sNameSvr = "";
                string sNameDB = "";
                string sPasswSA = "";

                // sExitCode carries the outcome of the checks below into the final switch: 0
                // stops, 1 marks a server connection problem and 2 lets syncing start. The
                // starting value 111 falls to the default case, so any path that never assigns it
                // returns false.
                byte sExitCode = 111;

                // Connetto il Database di Primo
                // 0 -> Access ---  1 -> Sql
                if (TypeDB == "1")
                {
                    // --- Dati x Connessione a DB SQL
                    sNameSvr = section["NAME_SERVER"];
                    sNameDB = section["NAME_DB_GEN"];
                    sPasswSA = section["PASSWORD_SA"];

                    //  Accesso a SQL connessione al DB Generale di Primo ...
                    accessoDatabase.ConnectDataSQL(sNameSvr, sNameDB, sPasswSA);
                }
                else
                {
                    //  Accesso a DB Access molto probabilmente, ma non necessariamente è un Mdb 
                    //  connessione al DB Generale di Primo ...
                    accessoDatabase.ConnectData(PathMdb);
                }


                // Leggo i parametri dal file di configurazione azienda
                section.RemoveAllKeys();
                // RemoveAllKeys empties the CONN_SQL section inside the parsed data before the
                // next section is read. The values already copied into locals are strings and keep
                // what was read.
                section = data["AZIENDA"];
                // lastAzienda is the company code, kept in a field because Get_NewEvents and
                // Get_NewEvents_SQL put it in front of the CAL_EVENTI table name.
                lastAzienda = section["CODICE_ULTIMA_USATA"];

                // Analizzo se l'azienda è attivata, rilevo il Seriale e il codice Licenza
                DatiAzienda = TypeDB == "0" ? accessoDatabase.ReturnIDAZIENDA(accessoDatabase.m_ConnectionLocal, lastAzienda) :
                                  accessoDatabase.ReturnIDAZIENDA_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda);


                // A read failure is recognised only by the word "errore" inside MsgToPrimo.
                // String.Contains is case-sensitive, so only that lowercase form stops here.
                if (DatiAzienda.MsgToPrimo.Contains("errore"))
                {
                    Log.Write(null, false, false, "Verifica attivazione <Azienda>: " + DatiAzienda.IDAzienda, "INFO WEB");
                    // Returns false after a warning box, and unlike the later activation checks
                    // this one does not end the process.
                    MessageBox.Show("Si è verificato un errore nella lettura dati Azienda." + Environment.NewLine +
                                    "Consultare il Log oppure contattare supporto tecnico.",
                                    "Web Syncro Service",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }

                // Legge la modalità in cui va la'pplicazione in base ai parametri sul file .INI
                section.RemoveAllKeys();
                // The OPZIONI values decide whether the web activation check runs at all.
                section = data["OPZIONI"];
                MOD_OFFICE = section["MOD_OFFICE"];
                MOD_DEMO = section["MOD_DEMO"];   // Rappresenta il lavoro in Modalità Demo --> (PCxxxxx macchina x demo)

                // Se sei in update MOD_OFFICE ha la precedenza e viene posto a True anche se c'è scritto False..
                // Normalmente viene usato per fare dei test in un azienda reale (ma di sviluppo)..
                if (MOD_DEMO == "T")
                {
                    // Demo mode skips the whole web check and goes straight to the sync setup in
                    // case 2.
                    sExitCode = 2;
                }
                else
                {
                    // MOD_OFFICE is read only when MOD_DEMO is not "T", and a value of "T" also
                    // skips the web check.
                    if (MOD_OFFICE == "T")
                    {
                        sExitCode = 2;
                    }
                    else
                    {
                        // Inizializzo il Manager Net
                        accessoWeb.InizializeNetManager();

                        // Without an installation serial the process ends here, so after this test
                        // AZWMachine is never empty.
                        if (DatiAzienda.AZWMachine.Length == 0)
                        {
                            Log.Write(null, false, false,
                                      "Verifica attivazione <Azienda>: <Seriale Installazione> NON presente! ",
                                      "INFO WEB");
                            sExitCode = 0;
                            MessageBox.Show("ATTENZIONE! Verifica attivazione <Azienda> - <Seriale Installazione> NON presente!" + Environment.NewLine +
                                    "Contattare supporto Syvivan.",
                                                                       "Errore",
                                                                       MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            System.Environment.Exit(0);
                        }

                        if (DatiAzienda.AZWToken.Length > 0 || DatiAzienda.AZWMachine.Length > 0)
                        {
                            // 15/10/2020:
                            // Se il token è stato trovato devo aggiornare sul DB cloud le informazioni della macchina EXE e IP
                            // mac

                            // 12/05/2021 - Parte la rimozione del Token per passare a unico utilizzo di Seriale Di Installazione al,  posto di token.
                            // Abbiamo voluto mantenere la stessa str. della Stringa JSON originale fatta per token....

                            MacchinaPC_Azienda PCAzienda = new MacchinaPC_Azienda();
                            // The IP lists are sent empty, and the two network fields given to
                            // MachineInformation_ToJSON are the fixed text "non disponibile". Only
                            // the MAC address and the two executable versions carry data read from
                            // the machine.
                            PCAzienda.PC_MacAddress = UtilityFunc.GetMACAddress();
                            PCAzienda.PC_IPv4 = new List<string>();
                            PCAzienda.PC_IPv6 = new List<string>();
                            // The first version is read from the main program at
                            // PrimoDB.MainPathExe and the second from this executable, each with
                            // its own flag value.
                            PCAzienda.PCPrimoExe_Version = UtilityFunc.GetFileExeVersion(PrimoDB.MainPathExe, true);
                            PCAzienda.PCExe_Version = UtilityFunc.GetFileExeVersion(Application.ExecutablePath, false);

                            string JSONString = MachineInformation_ToJSON(PCAzienda, "non disponibile", "non disponibile");
                            // Example: with _mainUri "U/", company 5 and serial S the request goes
                            // to "U/company/token/primo/5/S". This call uses the admin token, not
                            // the company token.
                            string mURI = accessoWeb._mainUri + "company/token/primo/" + DatiAzienda.IDAzienda + "/" + DatiAzienda.AZWMachine;

                            _resAPI = accessoWeb.CallAPI_SendData(JSONString,
                                                                  mURI,
                                                                 accessoWeb._adminToken,
                                                                 "", "", "PUT", false);

                            // The list stays empty unless the server answers OK with a body. An
                            // empty list later leads to the "not enabled" exit, or to a false
                            // result when sExitCode is 1.
                            List<string> ResListAttivazione = new List<string>();
                            ResListAttivazione.Clear();

                            // _resAPI is read by position: [0] is the status, [4] the response
                            // body, [3] an error text and [2] a server connection error.
                            if (_resAPI[0] == "OK")
                            {
                                // 17/05/2021 -->
                                // Un esito OK con vuoto in Json, significa che non ci sono informazioni per l'azienda corrente..
                                if (_resAPI[4].Length != 0)
                                {
                                    // With its default flag, Result_GetToken always gives three
                                    // entries (token, user account, password), and the indexes 0
                                    // to 2 used below depend on that.
                                    ResListAttivazione = Result_GetToken(_resAPI[4]);   // Per Token
                                }
                            }
                            else
                            {
                                string errMsg = "";

                                if (_resAPI[4].Length != 0)
                                {
                                    // When the server sent a body, its error_msg key is used, and
                                    // ConnectToServerError and sExitCode keep their values. The
                                    // test below on ConnectToServerError therefore sees whatever
                                    // the field already holds.
                                    errMsg = GetKeyValue_FromJson(_resAPI[4], "error_msg");
                                }
                                else
                                {
                                    // No body means the server could not be reached properly. The
                                    // retry time is set five minutes ahead and sExitCode becomes
                                    // 1, so the final switch returns false instead of ending the
                                    // process.
                                    errMsg = _resAPI[3].ToString();
                                    ConnectToServerError = _resAPI[2].ToString();  // definisce problemi tipo (server Down)
                                    // Setto il tempo in cui verrà riabilitata la connessione con il server
                                    NextRequestAccess = DateTime.Now.AddMinutes(5).ToString("yyyy-MM-dd HH:mm:ss");
                                    sExitCode = 1; // Inactivity mode for server problems (Down, Connection, ecc... )
                                }

                                ResErrore = errMsg;
                                Log.Write(null, false, false,
                                          "Verifica attivazione <Azienda>: " + errMsg + "!",
                                          "ERRORE WEB");

                                Log.Write(null, false, false, "Probabile assenza di connessione Internet!", "ERRORE WEB");
                                // TentativiConnessione is only read here; the counter is reset
                                // only in the case 1 branch of the final switch.
                                Log.Write(null, false, false, "Tentativo di accesso n. " + PrimoDB.TentativiConnessione.ToString() + "/4", "ERRORE WEB");
                                Log.Write(null, false, false, "URI: " + mURI, "INFO WEB");

                                //
                                // Se errore all'atto della connessione si effettuano 4 tentativi di connessione, al quarto compare un Messagebox
                                // che comunica al cliente l'impossibilità di connessione al server Web..
                                //
                                if (ConnectToServerError == "")
                                {
                                    // An empty connection error is not treated as an outage, so
                                    // the process ends just below. For example, a body with
                                    // error_msg while the field is still empty leads here.
                                    sExitCode = 0;
                                }

                                // On the fourth attempt the user gets a message box, but the
                                // process ends only when sExitCode is 0.
                                if (PrimoDB.TentativiConnessione == 4)
                                {
                                    MessageBox.Show("ATTENZIONE! Errore nella verifica attivazione <Azienda>: " + Environment.NewLine + errMsg + Environment.NewLine +
                                         "Probabile assenza di connessione Internet!",
                                                        "Errore",
                                                        MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                }

                                if (sExitCode == 0)
                                {
                                    Environment.Exit(0);
                                }
                            }

                            // The list has entries only after an OK answer that had a body, and
                            // then it always holds three.
                            if (ResListAttivazione.Count > 0)
                            {
                                // An empty token from the server ends the process.
                                if (ResListAttivazione[0].ToString() == "")
                                {
                                    Log.Write(null, false, false,
                                             "Verifica attivazione <Azienda>: Token Non presente! ",
                                             "INFO WEB");
                                    sExitCode = 0;
                                    MessageBox.Show("ATTENZIONE! TOKEN di accesso non conforme." + Environment.NewLine +
                                    "Contattare supporto Syvivan.",
                                                                       "Errore",
                                                                       MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                    System.Environment.Exit(0);
                                }
                                else
                                {
                                    // Se il token è lo stesso che è nel DB, vuol dire che
                                    // posso lavorare con l'utente corrente.
                                    if (ResListAttivazione[0] == DatiAzienda.AZWToken)
                                    {
                                        // A token equal to the stored one turns on web sync for
                                        // this run.
                                        DatiAzienda.AZSYNCROWEB = "1";
                                        Log.Write(null, false, false,
                                                 "Verifica attivazione <Azienda> : Token ATTIVO.",
                                                 "INFO WEB");
                                        sExitCode = 2;
                                    }
                                    else if (ResListAttivazione[0] != DatiAzienda.AZWToken && DatiAzienda.AZWToken.Length > 0)
                                    {
                                        // A different stored token shows a warning and sets 0, but
                                        // the block below can still change that. It writes the
                                        // server values locally and sets 2 if the write succeeds.
                                        // For example, stored "A" and server "B" show the box,
                                        // then a successful write of "B" lets syncing start.
                                        Log.Write(null, false, false,
                                                  "Verifica attivazione <Azienda> : Token NON CORRISPONDENTE.",
                                                  "INFO WEB");
                                        sExitCode = 0;
                                        MessageBox.Show("ATTENZIONE! TOKEN NON CORRISPONDENTE." + Environment.NewLine +
                                        "Contattare supporto Syvivan.",
                                                                           "Errore",
                                                                           MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                    }
                                }
                                // Any difference in token, user or password is written to the
                                // company database through the Access or the SQL Server variant.
                                // When the stored token was empty and the server sent one, neither
                                // branch above set a code, so this write decides between 2 and the
                                // default 111.
                                if (DatiAzienda.AZWToken != ResListAttivazione[0] ||
                                        DatiAzienda.AZWSUsr != ResListAttivazione[1] ||
                                                DatiAzienda.AZWUPS != ResListAttivazione[2])
                                {
                                    // Aggiorno il DB locale con i nuovi dati anche se il Token è cambiato!!!
                                    if (TypeDB == "0" ?
                                        accessoDatabase.SetDatiAzienda(accessoDatabase.m_ConnectionLocal, lastAzienda,
                                                                       ResListAttivazione[0], ResListAttivazione[1], ResListAttivazione[2]) :
                                            accessoDatabase.SetDatiAzienda_SQL(accessoDatabase.m_ConnectionSQL, lastAzienda,
                                                                                ResListAttivazione[0], ResListAttivazione[1], ResListAttivazione[2]))
                                    {
                                        sExitCode = 2;
                                    }
                                }
                                // The in-memory copy is updated even when the local write failed,
                                // so the queue methods that send AZWToken use the server value for
                                // this run.
                                DatiAzienda.AZWToken = ResListAttivazione[0];
                                DatiAzienda.AZWSUsr = ResListAttivazione[1];
                                DatiAzienda.AZWUPS = ResListAttivazione[2];
                            }
                            else
                            {
                                // Utente non correttamente abilitato
                                if (sExitCode != 1)
                                {
                                    // Reached with an empty list whenever sExitCode is not 1, for
                                    // example after an OK answer with an empty body, and the
                                    // process ends.
                                    Log.Write(null, false, false,
                                              "Verifica attivazione <Azienda>: Utente non Abilitato! ",
                                              "INFO WEB");
                                    sExitCode = 0;
                                    MessageBox.Show("ATTENZIONE! Utente non Abilitato." + Environment.NewLine +
                                        "Contattare supporto tecnico di Primo.",
                                                                           "Errore",
                                                                           MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                    System.Environment.Exit(0);
                                }
                            }
                        }
                        else
                        {
                            // Logs and ends the process when the company has neither a token nor a
                            // serial.
                            Log.Write(null, false, false, "Verifica attivazione <Azienda>: Token / Seriale Non associato all'Azienda! ", "INFO WEB");
                            sExitCode = 0;
                            System.Environment.Exit(0);
                        }
                    }
                }

                // ------------------------------------ //
                //  Controllo dell' sExitCode           //
                // ------------------------------------ //
                switch (sExitCode)
                {
                    // --->Esci dal programma senza proseguire....
                    case 0:

                        // Code 0 reaches this break only on paths that did not already call
                        // Environment.Exit, such as a token mismatch whose local write failed. The
                        // method then returns false.
                        break;

                    case 1:
                        // Caso di problemi sul Server Web (Down, connessione lenta....)
                        if (ConnectToServerError == "" && NextRequestAccess == "")
                        {
                            // Returns true only when both retry fields are empty. On the
                            // server-error path above, NextRequestAccess has just been set, so
                            // that path goes on to the attempt check.
                            return true;
                        }

                        // On the fourth attempt the counter is reset to 0 and the process ends.
                        // Before that, false is returned and the process keeps running.
                        if (PrimoDB.TentativiConnessione == 4)
                        {
                            Log.Write(null, false, false, "Verifica attivazione <Azienda>: " + ResErrore + "!", "ERRORE WEB");
                            Log.Write(null, false, false, "Probabile assenza di connessione Internet!", "ERRORE WEB");
                            Log.Write(null, false, false, "Azzeramento tentativi di connessione!", "ERRORE WEB");
                            MessageBox.Show("ATTENZIONE! Errore nella verifica attivazione <Azienda>: " + Environment.NewLine + ResErrore + Environment.NewLine +
                                            "Probabile assenza di connessione Internet!" + Environment.NewLine + Environment.NewLine +
                                            "Negli ultimi 15 minuti NON è stato possibile effettuare il collegamento con il server remoto. " + Environment.NewLine +
                                            "Pertanto GetWeb verrà terminato e non verrà effettuata nessuna sincronizzazione con l'Agenda Web di Primo." + Environment.NewLine +
                                            "Se dopo aver effettuato una verifica, il problema non è la connessione ad Internet, allora contattare " + Environment.NewLine +
                                            "il Supporto Tecnico di Primo aprendo un Ticket di Assistenza.",
                                                        "Errore",
                                                        MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            PrimoDB.TentativiConnessione = 0;
                            Environment.Exit(0);
                        }
                        return false;

                    case 2:
                        // Clearing both retry fields marks the server as reachable again.
                        Log.Write(null, false, false, "Procedura di sincronizzazione correttamente avviata...", "INFO");
                        ConnectToServerError = "";
                        NextRequestAccess = "";

                        var iniSettings = new ParSyncro();
                        // Timer and temp path settings come from IniSettingsManager, not from the
                        // Primo config file parsed above.
                        ParSyncro iniPathSettings = new IniSettingsManager().IniReader();
                        TimerSyncro = iniPathSettings.AllTimer.Value;
                        TimerSyncroEvents = iniPathSettings.EvsTimer.Value;
                        // The temp database is always named WebPlan.mdb inside a DB folder. It
                        // sits next to the executable when TempFilePath is empty, and under
                        // TempFilePath otherwise; for example "X" becomes "X\DB\WebPlan.mdb".
                        nomeFileDatabaseTemp = iniPathSettings.TempFilePath;
                        //
                        if (nomeFileDatabaseTemp.Length == 0)
                        {
                            // nomeFileDatabaseLocale is set only on this branch, to the company
                            // database file name without its extension.
                            nomeFileDatabaseLocale = Path.GetFileNameWithoutExtension(PathMdb);
                            nomeFileDatabaseTemp = new FileInfo(Application.ExecutablePath).DirectoryName + @"\DB\WebPlan.mdb";
                        }
                        else
                        {
                            nomeFileDatabaseTemp += @"\DB\WebPlan.mdb"; // nel caso in cui TempFilePath non presenta già nel path il DB di WEB
                        }
                        // Together with the empty retry-fields case in case 1, this is the only
                        // way the method returns true.
                        return true;
                    // 111 is the starting value and ends up here along with any other code, which
                    // gives false.
                    case 111:
                    default:

                        break;
                }

                return false;
            }
            catch (Exception ex)
            {
                // Exceptions from the INI read, the database connections or the web call land
                // here. The method reports false and the process keeps running.
                Log.Write(ex, false, true, "ERRORE: (PARSEDB Proc.) - Lettura configurazione Primo", "ERRORE");
                return false;
            }
        }

        /// <summary>
        /// Returns values in a fixed order, so callers read them by index: three values
        /// (company_token, user_account, user_psw) by default, or two (start_date, end_date) when
        /// pSearchFidelity is true.
        /// </summary>
        public static List<string> Result_GetToken(string pResultString, bool pSearchFidelity = false)
        {
            List<string> res = new List<string>();
            if (!pSearchFidelity)
            {
                // Ritorna il Json con tutte le info del device richiesto.. 
                res.Add(GetKeyValue_FromJson(pResultString, "company_token"));
                res.Add(GetKeyValue_FromJson(pResultString, "user_account"));
                res.Add(GetKeyValue_FromJson(pResultString, "user_psw"));
            }
            else
            {
                // Ritorna il Json relativamente alle Data di Abb. ed Utilizzo...
                res.Add(GetKeyValue_FromJson(pResultString, "start_date"));
                res.Add(GetKeyValue_FromJson(pResultString, "end_date"));
            }
            return res;
        }



        /// <summary>
        /// UpdateStructTempDB calls this before it reads accessoDatabase.m_ConnectTemp.
        /// </summary>
        public void ConnectStringTemp(string mPathTempDb)
        {
            accessoDatabase.ConnectTempData(mPathTempDb);
        }


        /// <summary>
        ///  Controllo delle Release di aggiornamento e relativo aggiornamento struttura DB di sincornizzazione
        /// </summary>
        /// <param name="pReleaseGetWeb"></param>
        /// <param name="pMajor"></param>
        /// <param name="pMinor"></param>
        /// <param name="pBuild"></param>
        /// <param name="pRevision"></param>
        /// <param name="pPathTempDb"></param>
        /// <returns></returns>
        public bool UpdateStructTempDB(string pReleaseGetWeb, string pMajor, string pMinor, string pBuild, string pRevision, string pPathTempDb)
        {
            // The three lists run in parallel: entry i of each gives an ALTER statement, its table
            // and the column it adds, and ExecUpdTempDB uses the last two to skip columns already
            // present.
            List<string> mySQLString = new List<string>();
            List<string> myTableString = new List<string>();
            List<string> myColumnsString = new List<string>();

            // Stays false unless case "11" ran and ExecUpdTempDB succeeded.
            bool ret = false;

            ConnectStringTemp(pPathTempDb);

            string prevRelease = GetPrevRelease(accessoDatabase.m_ConnectTemp);

            // Only a newer release runs the update. An equal, older or empty stored release leaves
            // ret false, so the method also returns false when nothing needed doing.
            if (compareVersion(pReleaseGetWeb, prevRelease) > 0)
            {
                // The case key is the two strings joined together, so major "1" and minor "1" give
                // "11".
                switch (pMajor + pMinor)
                {
                    // Each of the four columns is added only if it is missing, so running this
                    // case again on an already updated file changes nothing.
                    case "11":

                        // Esegue il controllo delle colonne, necessarie per Release 1.1.17.1
                        mySQLString.Add("ALTER TABLE WEB_MAST ADD COLUMN wmBookingID LONG");
                        myTableString.Add("WEB_MAST");
                        myColumnsString.Add("wmBookingID");

                        mySQLString.Add("ALTER TABLE WEB_MAST ADD COLUMN wmBookingSearchStart Text(10) ");
                        myTableString.Add("WEB_MAST");
                        myColumnsString.Add("wmBookingSearchStart");

                        mySQLString.Add("ALTER TABLE WEB_MAST ADD COLUMN wmBookingSearchEnd Text(10) ");
                        myTableString.Add("WEB_MAST");
                        myColumnsString.Add("wmBookingSearchEnd");

                        mySQLString.Add("ALTER TABLE WEB_MAST ADD COLUMN wmBookingConfirmed INT ");
                        myTableString.Add("WEB_MAST");
                        myColumnsString.Add("wmBookingConfirmed");

                        ret = ExecUpdTempDB(accessoDatabase.m_ConnectTemp, mySQLString, myTableString, myColumnsString);
                        break;
                    // Keys "12" and "13" have no steps, so ret stays false and the stored release
                    // is not moved forward for them.
                    case "12":
                        break;
                    case "13":
                        break;
                }
                // The release is written only after every statement has succeeded, so a failed run
                // leaves the old release and the compare passes again on the next call.
                if (ret)
                {
                    // Aggiorno la release corrente installata ...
                    SetNewRelese(accessoDatabase.m_ConnectTemp, pReleaseGetWeb);
                }

            }
            // Logged on every call, with an empty stored release shown as "---".
            Log.Write(null, false, false, "TempDB (UpdateStructTempDB) - Release Old: "
                                          + (prevRelease == "" ? "---" : prevRelease)
                                          + " * New: " + pReleaseGetWeb, "UPD TEMPDB");

            return ret;
        }

        /// <summary>
        /// Set della versione corrente delle tabelle del DBTemp per controllare le fasi di aggiornamento Automatico
        /// </summary>
        /// <param name="pTempConn"></param>
        /// <param name="pNewRelease"></param>
        /// <returns></returns>
        public bool SetNewRelese(OleDbConnection pTempConn, string pNewRelease)
        {
            // Opens the connection if needed and always closes it in finally, even when the caller
            // had opened it.
            OleDbCommand mCMD = new OleDbCommand();
            try
            {
                if (pTempConn.State == ConnectionState.Closed)
                    pTempConn.Open();

                // The UPDATE has no WHERE clause, so every row of WEB_SysInfo gets the new
                // release; GetPrevRelease reads only the first row.
                string mySQLStr = "UPDATE [WEB_SysInfo]" +
                                     " SET [RelApp]=?";

                mCMD.Connection = pTempConn;
                mCMD.CommandType = System.Data.CommandType.Text;
                mCMD.CommandText = mySQLStr;
                // OleDb binds "?" markers by position, so the parameter name does not matter. A
                // null release is stored as an empty string.
                mCMD.Parameters.AddWithValue("@RelApp", pNewRelease ?? "");
                mCMD.ExecuteNonQuery();

                return true;
            }
            catch (Exception)
            {
                // Any failure is reported only as false, with nothing logged.
                return false;
            }
            finally
            {
                mCMD.Dispose();
                if (pTempConn.State == ConnectionState.Open) pTempConn.Close();
            }
        }


        /// <summary>
        /// Ritorna la release corrente delle tabelle del DBTemp per controllare le fasi di aggiornamento Automatico
        /// </summary>
        /// <param name="pTempConn"></param>
        /// <returns></returns>
        public string GetPrevRelease(OleDbConnection pTempConn)
        {
            string _readRelease = "";
            OleDbCommand mCMD = new OleDbCommand();
            OleDbDataReader dtrIN = null;
            // Tells finally whether the default release must be inserted (no rows) or written over
            // an empty value (a row exists).
            string _tipoOperation = "update"; //o insert

            try
            {
                if (pTempConn.State == ConnectionState.Closed)
                    pTempConn.Open();

                mCMD.CommandText = "Select * from WEB_SysInfo";
                mCMD.Connection = pTempConn;

                using (dtrIN = mCMD.ExecuteReader())
                {
                    if (dtrIN.HasRows)
                    {
                        dtrIN.Read();
                        // Only the first column of the first row is read; the table created below
                        // has RelApp as its only column.
                        _readRelease = dtrIN.GetValue(0).ToString();  // -> Release corrente
                    }
                    else
                    {
                        // è la prima volta che lo incontro il record . quindi dovro' eseguire l'insert
                        // per la init.
                        _tipoOperation = "insert";
                    }
                    // Chiudo il datatable temp
                }
                dtrIN.Close();
                mCMD.Dispose();

                return _readRelease;
            }
            catch (Exception e)
            {
                // A missing table is recognised by its name appearing in the exception message.
                // The table is then created on the same connection, which was opened above.
                if (e.Message.Contains("WEB_SysInfo"))
                {
                    // Se la tabella W_SYSINFO non esiste la creo al volo...
                    string _mSQLCreate = "CREATE TABLE [WEB_SysInfo] ([RelApp] Text(15) NULL)";
                    mCMD.Connection = pTempConn;
                    mCMD.CommandType = System.Data.CommandType.Text;
                    mCMD.CommandText = _mSQLCreate;
                    mCMD.ExecuteNonQuery();

                    // -> Mette la versione 1.0.0.0 per assicurare che la prima volta si entri nell'aggiornamento
                    _mSQLCreate = "INSERT INTO [WEB_SysInfo] ([RelApp]) VALUES ('1.0.0.0')";
                    mCMD.Connection = pTempConn;
                    mCMD.CommandType = System.Data.CommandType.Text;
                    mCMD.CommandText = _mSQLCreate;
                    mCMD.ExecuteNonQuery();
                    _readRelease = "1.0.0.0";
                }
                else
                {
                    // Other errors come back as text starting with "$ERR$-" instead of as an
                    // exception.
                    _readRelease = "$ERR$-" + e.Message;
                }
                return _readRelease;
            }
            finally
            {

                // -> Se non trovo il record di WEB_SysInfo allora 
                //    assumo la versione corrente per i cambiamenti di questa.
                if (_readRelease.Length == 0)
                {
                    // Both catch outcomes set _readRelease, so this default write happens only on
                    // the normal path when no value was found.
                    string myStrSQl = "";

                    mCMD.CommandType = System.Data.CommandType.Text;
                    mCMD.Connection = pTempConn;

                    if (_tipoOperation == "insert")
                        myStrSQl = "INSERT INTO [WEB_SysInfo] ([RelApp]) VALUES ('1.0.0.0')";
                    else if (_tipoOperation == "update")
                        myStrSQl = "UPDATE [WEB_SysInfo] SET [RelApp]='1.0.0.0'";

                    mCMD.CommandText = myStrSQl;
                    mCMD.ExecuteNonQuery();
                }
                // Closing a reader that is already closed has no effect. The connection is closed
                // whatever its state was when the method was entered.
                if (dtrIN != null) dtrIN.Close();
                mCMD.Dispose();
                if (pTempConn.State == ConnectionState.Open) pTempConn.Close();
            }
        }

        /// <summary>
        /// Esecuzione Aggiornamento temp DB
        /// </summary>
        /// <param name="pTmpConn"></param>
        /// <param name="pSQLStr"></param>
        /// <param name="pListTables"></param>
        /// <param name="pListColumns"></param>
        /// <returns></returns>
        public bool ExecUpdTempDB(OleDbConnection pTmpConn, List<string> pSQLStr, List<string> pListTables, List<string> pListColumns)
        {
            try
            {

                // Opens the connection if the caller left it closed, and it is closed again on
                // both the success and the error exit.
                if (pTmpConn.State == ConnectionState.Closed)
                    pTmpConn.Open();

                // The column list is read once before the loop, so a column added by an earlier
                // statement is not seen by later checks in the same call.
                DataTable dt = pTmpConn.GetSchema("COLUMNS");
                OleDbCommand mCMD = new OleDbCommand();

                // Esegue il controllo se la colonna e la tabelle sono nel DB temp, e nel caso che se ne sano esegue
                // la Alter per aggiungerla nella struttura...

                for (int i = 0; i < pSQLStr.Count; i++)
                {
                    // The lists are matched by index and the loop runs over pSQLStr, so
                    // pListTables and pListColumns need at least as many entries. Table and column
                    // names are placed as text into a DataTable filter expression.
                    if (dt.Select("TABLE_NAME='" + pListTables.ElementAt(i) + "' AND COLUMN_NAME='" + pListColumns.ElementAt(i) + "'").Length == 0)
                    {
                        mCMD.CommandType = System.Data.CommandType.Text;
                        mCMD.CommandText = pSQLStr.ElementAt(i);
                        mCMD.Connection = pTmpConn;
                        // Each ALTER takes effect as it runs, with no transaction. If a later one
                        // fails, the earlier columns stay and are skipped by the check on the next
                        // call.
                        mCMD.ExecuteNonQuery();
                        Log.Write(null, false, false, "Aggiornamento TempDB (ExecUpdTempDB):  "
                                            + pSQLStr.ElementAt(i).ToString() + "!", "UPD TEMPDB");
                    }
                }

                mCMD.Dispose();
                pTmpConn.Close();
                return true;

            }
            catch (Exception exc)
            {
                if (pTmpConn.State == ConnectionState.Open) pTmpConn.Close();
                // Logs and returns false, which stops UpdateStructTempDB from recording the new
                // release.
                Log.Write(exc, true, true, "Errore Aggiornamento TempDB (ExecUpdTempDB):  "
                                    + exc.Message + "!", "ERRORE TEMPDB");
                return false;
            }
        }

        public int compareVersion(string pVersion1, string pVersion2)
        {
            Regex rx = new Regex("([\\d]+)");
            MatchCollection m1 = rx.Matches(pVersion1);
            MatchCollection m2 = rx.Matches(pVersion2);

            int len = Math.Min(m1.Count, m2.Count);

            for (int i = 0; i < len; i++)
            {
                // A digit run beyond the Int32 range makes Convert.ToInt32 throw an
                // OverflowException, which this method does not catch.
                if (Convert.ToInt32(m1[i].Value) > Convert.ToInt32(m2[i].Value))
                {
                    return 1;
                }
                else if (Convert.ToInt32(m1[i].Value) < Convert.ToInt32(m2[i].Value))
                {
                    return -1;
                }
            }

            return 0;
        }

        /// <summary>
        /// Legge il DataTable della Coda da evadere
        /// </summary>
        /// <param name="pConnessDBTemp"></param>
        /// <param name="pCtrlData"></param>
        /// <param name="pQryForDelete"></param>
        /// <returns></returns>
        public DataTable GetDTCoda(OleDbConnection pConnessDBTemp, bool pCtrlData, bool pQryForDelete)
        {
            // The table gets its columns only from Load, so with no rows it has neither rows nor
            // columns; callers test Rows.Count before reading fields.
            DataTable _dtCodaExport = new DataTable("CODA_EXPORT");
            _dtCodaExport.Clear();
            string _myQry = "";
            try
            {
                if (pConnessDBTemp.State == ConnectionState.Closed)
                    pConnessDBTemp.Open();

                // The delete query takes rows with wmSTATO 3, the other query rows with wmSTATO 2
                // and a positive wmEventID; both need wmAZIONE 'I'.
                if (pQryForDelete)
                {
                    _myQry = "SELECT wmWebSerial, wmEventID, wmSTATO, wmAzione, wmGetEventDT, wmCodPlanning ";
                    _myQry += "FROM WEB_MAST WHERE wmSTATO = 3  ";
                    _myQry += " AND wmAZIONE = 'I' ";
                }
                else
                {
                    _myQry = "SELECT wmWebSerial, wmEventID, wmSTATO, wmAzione, wmGetEventDT, wmCodPlanning ";
                    _myQry += " FROM WEB_MAST WHERE wmSTATO = 2  ";
                    _myQry += " AND wmAZIONE = 'I' ";
                    _myQry += " AND wmEventID > 0 ";  // escludo i record non legati ad id evento, 
                                                      // ma scaturiti da BookView Slot exceeded
                }
                // Rows come with the oldest wmGetEventDT first, then by event id, and the callers
                // send them in that order.
                _myQry += " ORDER BY wmGetEventDT, wmEventID ";

                OleDbCommand mCMD = new OleDbCommand();
                OleDbDataReader dtrIN = null;

                mCMD.CommandText = _myQry;
                mCMD.Connection = pConnessDBTemp;

                using (dtrIN = mCMD.ExecuteReader())
                {
                    if (dtrIN.HasRows)
                    {
                        _dtCodaExport.Load(dtrIN);
                    }
                }

                dtrIN.Close();
                mCMD.Dispose();
                pConnessDBTemp.Close();
            }
            catch (Exception ex)
            {
                string myErr = "errore: " + ex.Message;
                // On error the table is returned as it stands and the failure is only logged, so
                // callers see no rows instead of an exception.
                Log.Write(ex, false, true, "ERRORE: (GetCodaEventi_Exp - Proc.) - Errore in estrazione dati", "ERRORE");
            }
            finally
            {
                if (pConnessDBTemp.State == ConnectionState.Open) pConnessDBTemp.Close();
            }

            return _dtCodaExport;
        }

        /// <summary>
        ///   DELETE
        /// Estrae la coda degli eventi da Evadere
        /// </summary>
        /// <param name="pWebData"></param>
        /// <param name="pWithDataTime"> True = abilitato il controllo con data o nessun controllo..</param>
        public bool GetCodaEventi_Exp_ForDelete(NetDataManager pWebData, bool pWithDataTime)
        {

            // One timestamp is taken before the loop and passed on for every row sent in this
            // call.
            string curSyncroTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

            try
            {
                // pWithDataTime is passed on as GetDTCoda's pCtrlData, and true selects the
                // wmSTATO 3 rows.
                DataTable dtCoda = GetDTCoda(accessoDatabase.m_ConnectTemp, pWithDataTime, true);
                if (dtCoda.Rows.Count > 0)
                {
                    List<string> myParams = new List<string>();
                    string myURI = string.Empty;

                    // Leggere le info da coda ed effettuare l'update a web col JSON pronto
                    foreach (DataRow myRow in dtCoda.Rows)
                    {
                        // Repeats the filter of the delete query, so only rows with wmAZIONE 'I'
                        // and wmSTATO 3 are sent.
                        if (myRow["wmAzione"].ToString() == "I" && myRow["wmSTATO"].ToString() == "3")
                        {
                            // Example: company 5, planning "P", event 12 and web serial 40 give
                            // "event/primo_desktop_info/primo/5/5/P/12/40" after _mainUri, with
                            // the company id appearing twice. The casts need wmCodPlanning as a
                            // string and both ids as int, otherwise the exception ends the whole
                            // loop with false.
                            myURI = pWebData._mainUri + "event/primo_desktop_info/primo/" + DatiAzienda.IDAzienda
                                   + "/" + DatiAzienda.IDAzienda + "/" + (string)myRow["wmCodPlanning"]
                                   + "/" + (int)myRow["wmEventID"] + "/" + (int)myRow["wmWebSerial"];

                            // Passo EMPTY al parametro jSONString perchè la DELETE è senza Body!!
                            List<string> _resAPI = pWebData.CallAPI_SendData("", myURI, DatiAzienda.AZWToken, myRow["wmWebSerial"].ToString(), "company", "DELETE", false);
                            // Only a successful call reaches SetTempSyncroDatetime; this method
                            // leaves rows whose call failed untouched.
                            if (_resAPI[0] == "OK")
                            {
                                SetTempSyncroDatetime(accessoDatabase.m_ConnectTemp,
                                                      accessoDatabase.m_ConnectionLocal,
                                                      accessoDatabase.m_ConnectionSQL,
                                                      TypeDB,
                                                      (int)myRow["wmWebSerial"],
                                                      (int)myRow["wmEventID"],
                                                      curSyncroTime, false, "D");
                            }
                        }
                    }
                }
                dtCoda.Dispose();

                return true;

            }
            catch (Exception ex)
            {
                string _mErr = "errore: " + ex.Message;
                Log.Write(ex, false, true, "ERRORE: (GetCodaEventi_Exp_ForDelete - Proc.) - Errore in estrazione dati in coda (D) ", "< DELETE - ERRORE >");
                return false;
            }
            finally
            {
                // The temp connection is closed even when the loop stops early.
                if (accessoDatabase.m_ConnectTemp.State == ConnectionState.Open) accessoDatabase.m_ConnectTemp.Close();
            }
        }





        /// <summary>
        ///   INSERTED
        /// Estrae la coda degli eventi da Evadere
        /// </summary>
        /// <param name="pWebData"></param>
        public bool GetCodaEventi_Exp_ForInserted(NetDataManager pWebData)
        {
            string curSyncroTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

            try
            {
                // Reads the wmSTATO 2 rows that have a positive event id.
                DataTable dtCoda = GetDTCoda(accessoDatabase.m_ConnectTemp, false, false);
                if (dtCoda.Rows.Count > 0)
                {
                    List<string> myParams = new List<string>();
                    string myURI = string.Empty;

                    // Events still to export come from the company database: the Access connection
                    // when TypeDB is "0", SQL Server otherwise.
                    DataTable dtNewEvetns = TypeDB == "0" ? Get_NewEvents(accessoDatabase.m_ConnectionLocal) : Get_NewEvents_SQL(accessoDatabase.m_ConnectionSQL);

                    if (dtNewEvetns.Rows.Count > 0)
                    {

                        // Leggere le info da coda ed effettuare l'update a web col JSON pronto
                        string myJSONData = string.Empty;

                        // The join keeps only queue rows whose wmEventID matches an EventID among
                        // the new events. Both sides go through Convert.ToInt32, so a null id
                        // throws and ends the run with false. The query is lazy and runs when the
                        // foreach reads it.
                        var _Entity = from _cur in dtCoda.AsEnumerable()
                                      join _ev in dtNewEvetns.AsEnumerable()
                                      on Convert.ToInt32(_cur["wmEventID"])
                                      equals Convert.ToInt32(_ev["EventID"])

                                      select new
                                      {
                                          Web_EVENTID = (int)_cur["wmWebSerial"],   // Si traduce con la chiave del Record
                                          New_EVENTID = (int)_cur["wmEventID"],     // Questo è il valore da siglare-impostare in Cloud
                                          Planning_EVENT = (string)_ev["EVPLANNI"]  // Questo è il dato planning da inviare
                                      };

                        List<string> myParamsName = new List<string>();
                        List<string> myParamValue = new List<string>();

                        // Each pass sends one PUT whose body sets EventId to the event id and
                        // Blocked to "1".
                        foreach (var myRow in _Entity)
                        {
                            // GIà calcolata la trans. degli modo Seriale Web + Nuovo ID Evento-
                            // e preparato il campo/Planning PLA per individuare l'evento..

                            myParamsName.Add("EventId");
                            myParamValue.Add(myRow.New_EVENTID.ToString());

                            myParamsName.Add("Blocked");
                            myParamValue.Add("1");

                            myJSONData = UpdateInfoEvent_ToJSON(myParamValue, myParamsName);
                            // Quotes are removed only from the logged copy, not from the body that
                            // is sent.
                            Log.Write(null, false, false, " Json INSERTED " + myJSONData.Replace("\"", ""), " <EXP START> ");
                            myURI = pWebData._mainUri + "event/primo_desktop_info/primo/" + DatiAzienda.IDAzienda
                                        + "/" + DatiAzienda.IDAzienda + "/" + myRow.Planning_EVENT
                                        + "/" + myRow.New_EVENTID + "/" + myRow.Web_EVENTID;

                            // The company token AZWToken set by ParseDB goes with the call, along
                            // with the web serial as a separate argument.
                            List<string> _resAPI = pWebData.CallAPI_SendData(myJSONData, myURI, DatiAzienda.AZWToken, myRow.Web_EVENTID.ToString(), "company", "PUT", false);
                            if (_resAPI[0] == "OK")
                            {
                                // Uses the same "D" code and the same batch timestamp as the
                                // delete queue.
                                SetTempSyncroDatetime(accessoDatabase.m_ConnectTemp,
                                                      accessoDatabase.m_ConnectionLocal,
                                                      accessoDatabase.m_ConnectionSQL,
                                                      TypeDB,
                                                      myRow.Web_EVENTID,
                                                      myRow.New_EVENTID,
                                                      curSyncroTime, false, "D");
                            }

                            Log.Write(null, false, false, " ----- Json INSERTED ----- ", " <EXP END> ");

                            // Pulizio x prossimo ciclo...
                            myJSONData = "";
                            // Clearing both lists keeps each body to the two pairs of the current
                            // event.
                            myParamsName.Clear();
                            myParamValue.Clear();
                        }

                    }

                    // Disposed only when the queue had rows, because only then is this table
                    // created.
                    dtNewEvetns.Dispose();
                }

                dtCoda.Dispose();
                return true;

            }
            catch (Exception ex)
            {
                string _mErr = "errore: " + ex.Message;
                Log.Write(ex, false, true, "ERRORE: (GetCodaEventi_Exp_ForInserted - Proc.) - Errore in estrazione dati in coda (I) ", "<INSERTED - ERRORE>");
                return false;
            }
            finally
            {
                if (accessoDatabase.m_ConnectTemp.State == ConnectionState.Open) accessoDatabase.m_ConnectTemp.Close();
            }
        }


        /// <summary>
        /// Ritorna la struttura di tutti gli Eventi che non sono stati sottoposti a Export su Cloud..
        /// </summary>
        /// <param name="pConnessDB"></param>
        /// <returns></returns>
        public DataTable Get_NewEvents(OleDbConnection pConnessDB)
        {
            // Returns an empty table with no columns when there are no rows or when the query
            // fails.
            DataTable _Eventi = new DataTable("NuoviEventi");
            _Eventi.Clear();

            try
            {
                if (pConnessDB.State == ConnectionState.Closed)
                    pConnessDB.Open();

                // The table name is the company code from ParseDB followed by CAL_EVENTI, so
                // lastAzienda must be set first. A row qualifies when W_EVENTID is positive and
                // WSDT is null.
                string _myQry = "SELECT EventID, W_EVENTID, WSDT, EVPLANNI " +
                                " FROM " + lastAzienda + "CAL_EVENTI " +
                                " WHERE W_EVENTID > 0 " +
                                " AND WSDT Is Null " +
                                " ORDER BY EventID ";


                OleDbCommand mCMD = new OleDbCommand();
                OleDbDataReader dtrIN = null;

                mCMD.CommandText = _myQry;
                mCMD.Connection = pConnessDB;

                using (dtrIN = mCMD.ExecuteReader())
                {
                    if (dtrIN.HasRows)
                    {
                        _Eventi.Load(dtrIN);
                    }
                }

                dtrIN.Close();
                mCMD.Dispose();
                pConnessDB.Close();
            }
            catch (Exception ex)
            {
                string myErr = "errore: " + ex.Message;
                // Errors are logged and an empty table is returned, and with it
                // GetCodaEventi_Exp_ForInserted sends nothing.
                Log.Write(ex, false, true, "ERRORE: (Get_NewEvents - Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return _Eventi;
        }


        /// <summary>
        /// Ritorna la struttura di tutti gli Eventi che non sono stati sottoposti a Export su Cloud..
        /// </summary>
        /// <param name="pConnessDB"></param>
        /// <returns></returns>
        public DataTable Get_NewEvents_SQL(SqlConnection pConnessDB)
        {
            // Same query and result shape as Get_NewEvents, run over a SQL Server connection.
            DataTable _Eventi = new DataTable("NuoviEventi");
            _Eventi.Clear();

            try
            {
                if (pConnessDB.State == ConnectionState.Closed)
                    pConnessDB.Open();

                string _myQry = "SELECT EventID, W_EVENTID, WSDT, EVPLANNI " +
                                " FROM " + lastAzienda + "CAL_EVENTI " +
                                " WHERE W_EVENTID > 0 " +
                                " AND WSDT Is Null " +
                                " ORDER BY EventID ";


                SqlCommand mCMD = new SqlCommand();
                SqlDataReader dtrIN = null;

                mCMD.CommandText = _myQry;
                mCMD.Connection = pConnessDB;

                using (dtrIN = mCMD.ExecuteReader())
                {
                    if (dtrIN.HasRows)
                    {
                        _Eventi.Load(dtrIN);
                    }
                }

                dtrIN.Close();
                mCMD.Dispose();
                pConnessDB.Close();
            }
            catch (Exception ex)
            {
                string myErr = "errore: " + ex.Message;
                // A failure gives an empty table here too, just as in the Access version.
                Log.Write(ex, false, true, "ERRORE: (Get_NewEvents - Proc.) - Errore in estrazione dati", "ERRORE");
            }

            return _Eventi;
        }
    }
}
