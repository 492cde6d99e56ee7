/*
 * Runs a minimized tray form that drives an electronic-invoice connector entirely through WinForms
 * timers. A 10-second timer reads an external INI file and may shut the application down. On load,
 * a retry timer opens the database: when the counter starts from 0 it allows at most five tries,
 * two minutes apart. Once connected, it starts a main timer and, unless PrimoParser.MOD_OFFICE is
 * "T", a bills timer. Each due bills tick alternates between pulling state updates and received
 * documents from the web service, and a licence knock followed by the export of pending invoices,
 * which are built row by row from database tables and sent as JSON. The static flags
 * isRunningMain, isRunningBills and isWorkBills let the timers skip one another, and the two
 * buttons call the same export and state routines by hand.
 */
using System;
using System.Windows.Forms;
using ConnectorFE.Utils.Controls;
using ConnectorFE.Utils.Lib;
using System.Collections.Generic;
using System.Data;
using ConnectorFE.DBManager;
using ConnectorFE.SettingsINI;
using static ConnectorFE.DBManager.TableStructure;
using System.Net.Http;
using Newtonsoft.Json;
using System.Drawing.Printing;
using ConnectorFE.Setting;
using Newtonsoft.Json.Linq;
using ConnectorFE.Utils.Lib.Helpers;
using Newtonsoft.Json.Serialization;
using ConnectorFE.FEManager;
using IniParser;

namespace ConnectorFE
{
    /// <summary>
    /// Class Gestione Main Form
    /// </summary>
    public partial class FrmConnectFE : Form
    {
        /// <summary>
        /// variabili aggiorna sincronizzazione
        /// </summary>
        public static System.Windows.Forms.Timer _SyncroIni = new System.Windows.Forms.Timer();
        /// <summary>
        /// Main sync timer. StartTimerSystem gives it a 1-second first interval, and
        /// SyncroTimer_Tick switches it to _TimerSyncroAnag minutes after its first tick; being
        /// static, it is shared by every instance of the form.
        /// </summary>
        public static System.Windows.Forms.Timer _SyncroTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Bills timer, started only when PrimoParser.MOD_OFFICE is not "T". SyncroTimer_Tick stops
        /// it while the main tick works and starts it again in its finally block.
        /// </summary>
        public static System.Windows.Forms.Timer _SyncroBillsTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Drives the database connection retries in SyncroInizializeTimer_Tick; FrmConnectFE_Load
        /// starts it once.
        /// </summary>
        public static System.Windows.Forms.Timer _SyncroInizialize = new System.Windows.Forms.Timer();
        /// <summary>
        /// True until the first main tick finishes: it selects the 1-second first interval in
        /// StartTimerSystem and is cleared in the finally block of SyncroTimer_Tick.
        /// </summary>
        public static bool isFirstTime = true;
        /// <summary>
        /// Same role as isFirstTime for the bills timer; it is cleared after the first bills tick.
        /// </summary>
        public static bool isFirstTimeBills = true;
        /// <summary>
        /// Set while a due bills tick does its work, and a main tick that finds it set returns at
        /// once. It is reset only in the bills finally block, and only outside "T" mode.
        /// </summary>
        public static bool isWorkBills = false;
        /// <summary>
        /// Chooses which half of the bills cycle runs on the next due tick: true asks the service
        /// for state updates, false runs the licence knock and the export. Each branch flips it for
        /// the other.
        /// </summary>
        public static bool isLocalToWeb = true;
        /// <summary>
        /// Incremented at the end of every bills tick outside "T" mode and set back to 0 in the
        /// export branch when it reads 3, so it stays within 0 to 4.
        /// </summary>
        public static byte countTimes = 0;

        /// <summary>
        /// Starts minimized with a tray helper. mLastState is copied after WindowState is set, so
        /// the first OnClientSizeChanged does not see a state change.
        /// </summary>
        public FrmConnectFE()
        {
            InitializeComponent();
            iconTray = new MinimizeToTray(this);

            WindowState = FormWindowState.Minimized;
            this.mLastState = this.WindowState;

            // If the settings cannot be read the INI polling is never started, but the Load
            // handler still starts the connection retries.
            if (!Configuration.ReadSettings())
                return;

            ReadIni();
        }

        /// <summary>
        /// Creazione della Tray Icon
        /// </summary>
        public System.Windows.Forms.NotifyIcon systemTrayIcon = new NotifyIcon();

        public static string NextSync_FromWeb = "";
        /// <summary>
        /// _ParserDb supplies every query, the JSON conversion and the state writes used below;
        /// _objDb.Start is the connection attempt retried at start-up; _objNetData makes all HTTP
        /// calls and holds _mainUri and _adminToken.
        /// </summary>
        PrimoParser _ParserDb = new PrimoParser();
        PrimoDB _objDb = new PrimoDB();
        NetDataManager _objNetData = new NetDataManager();
        public MinimizeToTray iconTray;
        /// <summary>
        /// isRunningMain and isRunningBills are true only inside their own ticks; CheckIni_Tick
        /// reads nothing while either is set, so a close request waits until the work ends.
        /// </summary>
        public static bool isRunningMain = false;
        public static bool isRunningBills = false;
        /// <summary>
        /// Text of the access-denied message box shown just before the process exits.
        /// </summary>
        private string _mexB = "";

        /// <summary>
        /// Both intervals are multiplied into timer intervals and into the bills due time. They are
        /// replaced after connecting only by positive PrimoParser values. The VAT default is a
        /// string converted with Convert.ToDecimal when an invoice row has no VAT code.
        /// </summary>
        public static int _TimerSyncroAnag = 120;
        public static int _TimerSyncroBills = 120;
        public static string _DefaultAliquotaIva = "22";

        public IniSettingsManager IniManager = new IniSettingsManager();
        /// <summary>
        /// Last window state seen by OnClientSizeChanged, used to report only real state changes.
        /// </summary>
        System.Windows.Forms.FormWindowState mLastState;

        ToolTip _ToolTipButton = new ToolTip();
        /// <summary>
        /// Becomes true once _objNetData.InizializeNetManager succeeds; every caller retries the
        /// initialization while it is still false.
        /// </summary>
        public bool IsInizializeNetUrl = false;

        /// <summary>
        /// Holds the received documents of the latest state request; AskStateInvoice_OUT replaces
        /// it before each parse.
        /// </summary>
        private DataTable dtPurchasesInvoices = new DataTable();

        /// <summary>
        /// A resize raises this event many times. Comparing with mLastState lets only a change such
        /// as minimize, maximize or restore reach OnWindowStateChanged, and the base handler always
        /// runs afterwards.
        /// </summary>
        protected override void OnClientSizeChanged(EventArgs e)
        {
            //prevent intermediate events firing
            if (WindowState != mLastState)
            {
                mLastState = WindowState;
                OnWindowStateChanged(e);
            }
            base.OnClientSizeChanged(e);
        }

        /// <summary>
        /// Empty: a window-state change only updates mLastState.
        /// </summary>
        protected void OnWindowStateChanged(EventArgs e)
        {
        }

        /// <summary>
        /// Controllo ciclico di verifica aggiornamento del file INI
        /// </summary>
        private void ReadIni()
        {

            // The timer is stopped before being reconfigured, so calling ReadIni again does not
            // leave a tick pending with the old settings.
            _SyncroIni.Stop();
            // Removing the handler before adding it keeps a single CheckIni_Tick subscription even
            // if ReadIni runs more than once; removing a handler that was never added does
            // nothing.
            _SyncroIni.Tick -= new System.EventHandler(CheckIni_Tick);
            _SyncroIni.Tick += new System.EventHandler(CheckIni_Tick);
            // The INI file is polled every 10 * 1000 = 10,000 ms.
            _SyncroIni.Interval = 10 * 1000;
            _SyncroIni.Enabled = true;
            _SyncroIni.Start();
        }

        private void CheckIni_Tick(object sender, EventArgs e)
        {
            // The timer is stopped during the check and restarted at the end, so the 10 seconds
            // count from the end of each check.
            _SyncroIni.Stop();
            // The file is skipped while either sync is running; a pending close request is then
            // picked up on a later tick.
            if (!isRunningMain && !isRunningBills)
            {
                // A fresh IniSettingsManager reads the file on every tick. A null result means
                // nothing is checked this time, and polling goes on.
                var parConnect = new IniSettingsManager().IniReader();

                if (parConnect != null)
                {
                    // CheckPriority leads to KillApp, and so to process exit, only when pause and
                    // force are both explicitly false and close is true or missing.
                    CheckPriority(parConnect);
                }
            }
            _SyncroIni.Start();
        }

        /// <summary>
        /// Inizializzazione 
        /// </summary>
        public void StartTimerSystem(bool pFirstTime)
        {
            // The network manager is initialised once; later calls keep the first successful
            // result.
            if (!IsInizializeNetUrl)
                IsInizializeNetUrl = _objNetData.InizializeNetManager();

            _SyncroTimer.Stop();
            // The first start fires after 1 second. Otherwise the interval is _TimerSyncroAnag *
            // 1000 ms, that is seconds, while SyncroTimer_Tick later uses minutes: with 120 this
            // gives 120,000 ms here and 7,200,000 ms after the first tick.
            _SyncroTimer.Interval = (pFirstTime) ? 1 * 1000 : (_TimerSyncroAnag * 1000);
            _SyncroTimer.Tick += new System.EventHandler(SyncroTimer_Tick);
            _SyncroTimer.Enabled = true;
            _SyncroTimer.Start();

            // With MOD_OFFICE equal to "T" the bills timer is never started, so neither the export
            // nor the state polling runs on a timer.
            if (PrimoParser.MOD_OFFICE != "T")
            {
                _SyncroBillsTimer.Stop();
                // Bills interval: 1 second the first time, otherwise _TimerSyncroBills minutes;
                // 120 gives 120 * 1000 * 60 = 7,200,000 ms.
                _SyncroBillsTimer.Interval = (pFirstTime) ? 1 * 1000 : (_TimerSyncroBills * 1000) * 60;
                _SyncroBillsTimer.Tick += new System.EventHandler(SyncroTimerBills_Tick);
                _SyncroBillsTimer.Enabled = true;
                _SyncroBillsTimer.Start();
            }
        }

        /// <summary>
        /// Called from FrmConnectFE_Load; the first connection attempt comes after 1 second.
        /// </summary>
        public void StartInizializeTimer()
        {
            _SyncroInizialize.Stop();
            _SyncroInizialize.Interval = 1 * 1000;
            _SyncroInizialize.Tick += new System.EventHandler(SyncroInizializeTimer_Tick);
            _SyncroInizialize.Enabled = true;
            _SyncroInizialize.Start();
        }

        /// <summary>
        /// Each tick tries _objDb.Start while PrimoDB.TentativiConnessione is at most 4. A failure
        /// increments the counter and retries in 120,000 ms (two minutes); counting from 0, that
        /// gives five tries. A success reads the configured intervals and starts the sync timers.
        /// </summary>
        public void SyncroInizializeTimer_Tick(object sender, EventArgs e)
        {
            try
            {
                // Stopped first; each branch below decides whether the timer runs again.
                _SyncroInizialize.Stop();

                if (PrimoDB.TentativiConnessione <= 4)
                {
                    if (!_objDb.Start())
                    {
                        // Each failed try moves the counter one step closer to the limit of 4
                        // checked above.
                        PrimoDB.TentativiConnessione++;
                        _SyncroInizialize.Interval = 120000;
                        _SyncroInizialize.Enabled = true;
                        _SyncroInizialize.Start();
                    }
                    else
                    {
                        _SyncroInizialize.Enabled = false;
                        _SyncroInizialize.Stop();
                        // Reset so that a later restart of this timer counts from zero again.
                        PrimoDB.TentativiConnessione = 0;

                        Log.Write(null, true, false, "Connessione Effettuata!", "INFO");
                        // The log records whether ConfigLibrary reports a debug or a release
                        // build.
                        var env = (ConfigLibrary.IsDebugRelease) ? "DEBUG Mode" : "RELEASE Mode";
                        Log.Write(null, true, false, "[ENVIRONMENT: " + env, "INFO");


                        // PrimoParser values override the defaults only when positive or
                        // non-empty; a 0 or an empty setting keeps 120 minutes and "22".
                        _TimerSyncroAnag = (PrimoParser.TimerSyncro > 0) ? PrimoParser.TimerSyncro : _TimerSyncroAnag;
                        _TimerSyncroBills = (PrimoParser.TimerSyncroBills > 0) ? PrimoParser.TimerSyncroBills : _TimerSyncroBills;
                        _DefaultAliquotaIva = (PrimoParser.DefaultAliquotaIva != "") ? PrimoParser.DefaultAliquotaIva : _DefaultAliquotaIva;

                        // At start-up isFirstTime is still true, so both sync timers first fire
                        // after 1 second.
                        StartTimerSystem(isFirstTime);
                    }
                }
                else
                {
                    // Retries exhausted: the timer stays off and the sync timers are never started
                    // from here. The counter is reset for any later restart of this timer.
                    _SyncroInizialize.Enabled = false;
                    _SyncroInizialize.Stop();
                    PrimoDB.TentativiConnessione = 0;
                }
            }
            catch (Exception ex)
            {
                // An exception is logged twice and shown as a 10-second balloon; the retry timer
                // is left stopped, because no branch restarts it.
                Log.Write(ex, false, true, "ERRORE: (SyncroInizializeTimer) ", "ERRORE");
                Log.Write(ex, true, true, "Non è stato possibile leggere le informazioni di accesso!", "ERRORE");
                iconTray.DisplayBalloon("Non è stato possibile leggere le informazioni di accesso!" + Environment.NewLine + "Contattare il Supporto Tecnico.", "ATTENZIONE", 10000);
            }
        }

        /// <summary>
        /// Pauses the bills timer, marks the main work as running and makes sure the network
        /// manager is initialised. Its finally block then switches to the steady interval and
        /// restarts both timers.
        /// </summary>
        public void SyncroTimer_Tick(object sender, EventArgs e)
        {
            _SyncroTimer.Stop();

            // The return comes before the try, so the finally block that restarts the timers does
            // not run and _SyncroTimer stays stopped after this tick.
            if (isWorkBills)
            {
                return;
            }
            else
            {
                // Both this check and the next apply only outside "T" mode: the bills timer is
                // paused for the duration of the main work, then Program.ControlMainProcess(false)
                // is called.
                if (PrimoParser.MOD_OFFICE != "T")
                {
                    _SyncroBillsTimer.Stop();
                }

                if (PrimoParser.MOD_OFFICE != "T")
                {
                    Program.ControlMainProcess(false);
                }

                try
                {
                    // Set so that CheckIni_Tick does not act during this tick; cleared in the
                    // finally block.
                    isRunningMain = true;

                    #region NET SERVICE

                    // Retried on every tick until one initialization succeeds.
                    if (!IsInizializeNetUrl)
                        IsInizializeNetUrl = _objNetData.InizializeNetManager();

                    #endregion


                }
                catch (Exception)
                {
                    // The finally block still runs, restarting the timers, before the exception
                    // leaves the handler.
                    throw;
                }
                finally
                {
                    // Only the first tick changes the interval; later ticks keep it.
                    if (isFirstTime)
                    {
                        isFirstTime = false;
                        // From now on the main timer ticks every _TimerSyncroAnag minutes: 120
                        // gives 7,200,000 ms.
                        _SyncroTimer.Interval = _TimerSyncroAnag * 1000 * 60; //una volta in minuti
                    }

                    _SyncroTimer.Enabled = true;
                    _SyncroTimer.Start();
                    isRunningMain = false;

                    if (PrimoParser.MOD_OFFICE != "T")
                    {
                        // Resumes the bills timer paused at the start of this tick.
                        _SyncroBillsTimer.Start();
                    }
                }
            }
        }

        /// <summary>
        /// Work happens only when Program.CurrentSyncDateTimeBills has reached
        /// Program.NextSyncDateTimeBills. Because the current time is stamped in the finally block,
        /// the comparison uses the end time of the previous tick. Due ticks alternate between the
        /// state request and the knock-and-export. Only the export branch moves
        /// NextSyncDateTimeBills forward, so an export follows the state request on the very next
        /// tick.
        /// </summary>
        public void SyncroTimerBills_Tick(object sender, EventArgs e)
        {
            _SyncroBillsTimer.Stop();
            // Stays null except in the catch block; it is passed to Log.Write as the exception
            // argument of the informational messages.
            Exception exeption = null;
            List<string> result = new List<string>();
            try
            {
                isRunningBills = true;

                // Example: with NextSyncDateTimeBills at 10:00 and the previous tick ending at
                // 10:02, the work runs. If this tick exports, the next due time becomes 10:02 +
                // 120 minutes = 12:02.
                if (Program.CurrentSyncDateTimeBills >= Program.NextSyncDateTimeBills)
                {
                    // Set before any work, so that a main tick arriving meanwhile returns without
                    // doing anything.
                    isWorkBills = true;

                    if (isLocalToWeb)
                    {
                        // The stored bookmark is sent, or "0" when none is stored. The label then
                        // shows the returned bookmark, or the status-and-body text that
                        // AskStateInvoice_OUT returns on a non-OK reply.
                        var nextTimeId = _ParserDb.GetNextTimeID("");
                        var timeID = AskStateInvoice_OUT((nextTimeId.Length > 0) ? nextTimeId : "0");
                        lblNextTimeId.Text = (timeID.Length == 0) ? "<...0...>" : timeID;
                        // An empty or "0" result means the service reported nothing new; the label
                        // shows "<0>" instead.
                        if (timeID.Length == 0 || timeID == "0")
                        {
                            Log.Write(exeption, false, false, "Nessun NUOVO stato da gestire", "INFO");
                            lblNextTimeId.Text = "<0>";
                        }
                        // The next due tick takes the knock-and-export branch.
                        isLocalToWeb = false;
                    }
                    else
                    {
                        // Knock request for this company, sent with the company token.
                        // GetResultRequest turns the reply into a code and a message, where "0"
                        // stands for OK.
                        result = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda);
                        // Any code other than "401" continues to the export; a non-zero code is
                        // only logged as an alert.
                        if (result[0] != "401")
                        {
                            if (result[0].ToString() != "0")
                            {
                                Log.Write(null, false, false, "(Result: " + result[0].ToString() + "-" + result[1].ToString() + ")", "ALERT");
                            }

                            // The next due time is counted from the time stamped at the end of the
                            // previous tick, in _TimerSyncroBills minutes.
                            Program.NextSyncDateTimeBills = Program.CurrentSyncDateTimeBills.AddMinutes(_TimerSyncroBills);
                            // Invoice_Procedure returns false only when its own catch block ran; a
                            // run with nothing to send also returns true.
                            if (!Invoice_Procedure(true))
                                Log.Write(exeption, false, false, "Nessun documento da gestire.", "INFO");

                            // countTimes wraps back to 0 here when it has reached 3.
                            if (countTimes == 3) countTimes = 0;
                            // The next due tick asks for states again.
                            isLocalToWeb = true;

                        }
                        else if (result[0] == "401")
                        {
                            // On a refused licence the user sees a balloon and then a blocking
                            // message box, and the whole process ends with exit code 0.
                            iconTray.DisplayBalloon("Accesso Negato! Gestione Fatturazione Elettronica NON consentita." + Environment.NewLine + " (" + result[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione ConnectFE verrà chiusa.", "Accesso Negato...", 10000);
                            Log.Write(exeption, false, false, "Accesso Negato! Gestione Fatturazione Elettronica NON consentita! Verificare la licenza con il Supporto Tecnico! (Result: " + result[0].ToString() + "-" + result[1].ToString() + ")", "ALERT");
                            _mexB = "ATTENZIONE! Accesso Negato! Gestione Fatturazione Elettronica NON consentita." + Environment.NewLine + " (" + result[1].ToString() + ") " + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione ConnectFE verrà chiusa.";
                            MessageBox.Show(_mexB, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                            // Environment.Exit ends the process from inside the try, so the
                            // finally block below does not run.
                            Environment.Exit(0);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and then rethrown. The finally block still stamps the
                // time and restarts the timer before the exception leaves the handler.
                exeption = ex;
                Log.Write(exeption, true, true, "ERRORE esecuzione Sincronizzazione (Bills)", "ERRORE");
                throw;
            }
            finally
            {
                // Stamped on every tick, due or not, so the next comparison with
                // NextSyncDateTimeBills uses this moment.
                Program.CurrentSyncDateTimeBills = DateTime.Now;

                if (PrimoParser.MOD_OFFICE != "T")
                {
                    if (isFirstTimeBills)
                    {
                        isFirstTimeBills = false;
                        // From the second tick on, the bills timer runs every _TimerSyncroBills
                        // minutes.
                        _SyncroBillsTimer.Interval = _TimerSyncroBills * 1000 * 60; //una volta in minuti
                    }

                    _SyncroBillsTimer.Start();
                    // isWorkBills is cleared only inside this MOD_OFFICE check; StartTimerSystem
                    // never starts the bills timer in "T" mode.
                    isWorkBills = false;
                    countTimes++;
                }

                isRunningBills = false; // Reset the flag indicating it's running
            }
        }

        /// <summary>
        /// Chooses the ConfigLibrary environment from the build flag: the test environment when
        /// IsDebugRelease is true, the deploy environment otherwise. It then starts the connection
        /// retries. This runs even when the constructor returned early after failing to read the
        /// settings.
        /// </summary>
        private void FrmConnectFE_Load(object sender, EventArgs e)
        {
            #region Controllo il tipo di server

            //Nel caso di ambiente di deploy in Cloud cambio il tipo di ambiente
            ConfigLibrary.PUBLIC_ENV = (ConfigLibrary.IsDebugRelease) ? ConfigLibrary.TEST_ENV : ConfigLibrary.DEPLOY_ENV;

            #endregion
            StartInizializeTimer();
            // Resets the bookmark label to its placeholder until the first state request fills it.
            lblNextTimeId.Text = "<...0...>";
        }

        /// <summary>
        /// KeyPress filter for text boxes. Digits, backspace and '.' pass the first check, and a
        /// '.' is rejected when the text already holds one, so "12.5" cannot become "12.5.".
        /// </summary>
        public void OnlyNumWithSinglePoint(object sender, KeyPressEventArgs e)
        {
            // only allow one decimal point
            if ((!char.IsDigit(e.KeyChar) && e.KeyChar != (char)Keys.Back && e.KeyChar != '.'))
            {
                // Handled = true swallows the key, so the character never reaches the text box.
                e.Handled = true;
            }

            var txt = (TextBox)sender;
            if (e.KeyChar == '.' && txt.Text.Contains("."))
            {
                e.Handled = true;
            }
        }

        private void FrmConnectFE_Resize(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Sends a GET with the company token and returns a list of a numeric status text and a
        /// message. OK maps to "0" and other known status names to their HTTP number, such as "401"
        /// or "404". The message is element 3 of the call result for InternalServerError and
        /// otherwise the error_msg value read from the JSON body in element 4. A status name
        /// outside the switch adds no code, so the list then holds only the message.
        /// </summary>
        public List<string> GetResultRequest(string pUri)
        {
            List<string> returnList = new List<string>();
            List<string> objResult = new List<string>();

            string actionName = "";

            objResult = _objNetData.CallAPI_SendData("", pUri, PrimoParser.DatiAzienda.AZWToken, "", "company", "GET", false);

            // The body is parsed before the status is checked, even for a successful reply; the
            // value is used only as the returned message.
            actionName = PrimoParser.GetKeyValue_FromJson(objResult[4].ToString(), "error_msg");

            switch (objResult[2].ToString())
            {
                case "Unauthorized":
                    returnList.Add("401");
                    break;
                case "RequestTimeout":
                    returnList.Add("408");
                    break;
                case "NotFound":
                    returnList.Add("404");
                    break;
                case "NoContent":
                    returnList.Add("204");
                    break;
                case "Found":
                    returnList.Add("302");
                    break;
                case "Conflict":
                    returnList.Add("409");
                    break;
                case "BadRequest":
                    returnList.Add("400");
                    break;
                case "Accepted":
                    returnList.Add("202");
                    break;
                case "Ambiguous":
                    returnList.Add("300");
                    break;
                case "Continue":
                    returnList.Add("100");
                    break;
                case "Forbidden":
                    returnList.Add("403");
                    break;
                // OK is the only status mapped to "0", which the bills tick treats as a silent
                // success.
                case "OK":
                    returnList.Add("0");
                    break;
                case "InternalServerError":
                    returnList.Add("500");
                    break;
                default:
                    break;
            }

            if (objResult[2].ToString() == "InternalServerError")
            {
                returnList.Add(objResult[3].ToString());
            }
            else
            {
                returnList.Add(actionName);
            }

            return returnList;
        }

        /// <summary>
        /// Controllo priorità di esecuzione dei comandi
        /// </summary>
        /// <param name="parConnect"></param>
        private void CheckPriority(IniSettingsUtils.ParConnect parConnect)
        {
            // -------------------------------------------
            // Verifico se ho ricevuto richiesta di pausa 
            // -------------------------------------------
            if (!(parConnect.pause ?? true))
            {
                // -------------------------------------
                // Verifico se ho ricevuto forza eventi
                // -------------------------------------
                if (!(parConnect.force ?? true))
                {
                    // ------------------------------------------
                    // Verifico se ho ricevuto richiesta di close
                    // ------------------------------------------
                    if ((parConnect.close ?? true))
                    {
                        // --------------------------
                        // Procedura di chiusura app
                        // --------------------------
                        KillApp();
                    }
                }
            }
        }

        /// <summary>
        /// Procedura di chiusura dell'applicazione
        /// </summary>
        private void KillApp()
        {
            // Before exiting, the CLOSE key in section AZIONE of the file at
            // ParConnectConfig.ParPath is set back to "F" and the file is written back, so that
            // the request is no longer set in the file. Environment.Exit(0) runs only after the
            // write succeeds. If reading or writing throws, the error is logged and the
            // application keeps running and polling.
            try
            {
                //Storicizzo stato
                FileIniDataParser fileIniData = new FileIniDataParser();
                IniParser.Model.IniData parsedData = fileIniData.ReadFile(ParConnectConfig.ParPath);

                //Reimposto close = F
                parsedData["AZIONE"]["CLOSE"] = "F";

                //Save file
                fileIniData.WriteFile(ParConnectConfig.ParPath, parsedData, null);

                Environment.Exit(0);
            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (Verifica parametri esterni) ", "ERRORE");
            }
        }

        /// <summary>
        /// Returns a new table named pDTName. Only the name "tempDTTotaliIVA" gets columns:
        /// ALIQUOTAIVA and IMPLORDO as decimal and CODIVA as string. Any other name yields a table
        /// with no columns. Clear on a brand-new table has nothing to remove.
        /// </summary>
        public DataTable ConfigTempDT(string pDTName)
        {
            DataTable tableTemp = new DataTable(pDTName);
            tableTemp.Clear();

            if (pDTName == "tempDTTotaliIVA")
            {
                tableTemp.Columns.Add("ALIQUOTAIVA", typeof(decimal));
                tableTemp.Columns.Add("CODIVA", typeof(string));
                tableTemp.Columns.Add("IMPLORDO", typeof(decimal));
            }

            return tableTemp;
        }

        /// <summary>
        /// Asks the service for updates after pTimeID and returns the bookmark to show. It returns
        /// the NextTimeId of the parsed reply on success, and pTimeID unchanged when the reply is
        /// OK but empty or cannot be parsed. When the status is not OK it returns the status name,
        /// a dash and the body. On OK it also writes the states through UpdateStateSDI and stores
        /// any received documents. Exceptions are logged and the current value of timeID is
        /// returned.
        /// </summary>
        public string AskStateInvoice_OUT(string pTimeID)
        {
            string result = string.Empty;
            List<string> objRep = new List<string>();
            string timeID = pTimeID;

            try
            {
                #region DA ESPORTARE (Verso il server)
                // The URL is the base URI, then "E-Billing/updates/primo/", the company id twice
                // and the bookmark: with id 7 and bookmark "0" it ends in "/7/7/0". This request
                // uses the admin token, not the company token of the knock.
                result = _objNetData._mainUri + "E-Billing/updates/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + pTimeID;
                objRep = _objNetData.CallAPI_SendData("", result, _objNetData._adminToken, "", "admin-token", "GET", false);
                if (objRep[2] == "OK")
                {
                    // An OK reply with an empty body leaves timeID at pTimeID.
                    if (objRep[4].Length > 0)
                    {
                        string JsonReceived = objRep[4].ToString();
                        // The table is replaced before parsing, so a reply without received
                        // documents leaves an empty table rather than the previous result.
                        dtPurchasesInvoices = null;
                        dtPurchasesInvoices = new DataTable();

                        RootObject News = _ParserDb.ResultStateJson(JsonReceived);
                        // A reply that ResultStateJson cannot turn into an object also leaves
                        // timeID unchanged.
                        if (News != null)
                        {
                            timeID = News.NextTimeId.ToString();
                            // The states are written with the new bookmark before the documents
                            // are fetched, so a failure while fetching happens after
                            // UpdateStateSDI has already run.
                            _ParserDb.UpdateStateSDI(News, timeID);

                            //estrazione e caricamento documenti PASSIVI
                            dtPurchasesInvoices = _ParserDb.GetPurchaseInvoices(News, "Received", _objNetData._mainUri, _objNetData, _ParserDb);
                            // Received documents are saved only when the fetch returns at least
                            // one row.
                            if (dtPurchasesInvoices != null && dtPurchasesInvoices.Rows.Count > 0)
                                _ParserDb.SetPurchaseInvoices(dtPurchasesInvoices);

                        }
                    }
                }
                else
                {
                    // The error text takes the place of the bookmark in the return value; the
                    // timer path shows it in the label.
                    timeID = objRep[2].ToString() + "-" + objRep[4].ToString();
                    Log.Write(null, false, true, timeID + "(AskStateInvoice_OUT) ", "< READ STATE INVOICE >");
                }
                objRep.Clear();
                #endregion

            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, "ERRORE: (AskStateInvoice_OUT) ", "< READ STATE INVOICE >");
            }

            return timeID;
        }

        #region CICLO DI SINCRONIZZAZIONE

        /// <summary>
        /// Exports pending invoices. One INVOICE query returns the line rows of all documents, and
        /// consecutive rows with the same MVSERIAL form one document, so the rows of a document
        /// must arrive together. The first row of a document builds the header, the VAT summary and
        /// the payment block, and each new CPROWNUM adds a detail line. A change of serial sends
        /// the finished document and clears the builders, and the last document is sent after the
        /// loop. Send results are written once at the end.
        /// </summary>
        public bool Invoice_Procedure(bool pUpdDb)
        {
            #region DICHIARAZIONE VARIABILI
            DataTable InvoiceData = new DataTable();
            DataTable CompanyData = new DataTable();
            DataTable VettoriData = new DataTable();
            DataTable IVAData = new DataTable();
            DataTable RateData = new DataTable();
            DataTable DDTData = new DataTable();

            string Uri = string.Empty;
            List<string> objRep = new List<string>();
            // IDInvoiceTEST and IDInvoiceROWS hold MVSERIAL and CPROWNUM of the previous row, with
            // a serial of 0 meaning no row has been seen yet. ApriDatiGen and ApriTotaliEPagamenti
            // turn true once the VAT summary and the payment block of the current document are
            // built, so later rows skip them.
            int IDInvoiceTEST = 0;
            int IDInvoiceROWS = 0;
            bool ApriTotaliEPagamenti = false;
            bool ApriDatiGen = false;

            // The builder objects below are filled per document and set to null when a document is
            // sent; each use creates a new one when it finds null.
            DatiGenerali_ScontoMaggiorazione Body_DatiGenerali_ScontoMaggiorazione = new DatiGenerali_ScontoMaggiorazione();
            List<DatiGenerali_ScontoMaggiorazione> listDatiGenerali_ScontoMaggiorazione = new List<DatiGenerali_ScontoMaggiorazione>();
            Invoice_CessionarioCommittente Invoice_CessionarioCommittente = new Invoice_CessionarioCommittente();
            DatiGenerali_DatiTrasporto Body_DatiGenerali_DatiTrasporto = new DatiGenerali_DatiTrasporto();
            DatiGenerali_DatiDDT Body_DatiGenerali_DatiDDT = new DatiGenerali_DatiDDT();
            List<DatiGenerali_DatiDDT> Body_DatiGenerali_ListDatiDDT = new List<DatiGenerali_DatiDDT>();

            InvoiceBody_DatiBeniServizi Body_InvoiceBody_DatiBeniServizi = new InvoiceBody_DatiBeniServizi();
            List<InvoiceBody_DatiBeniServizi> Body_InvoiceBody_ListDettaglioDati = new List<InvoiceBody_DatiBeniServizi>();
            InvoiceBody_DatiPagamento Body_InvoiceBody_DatiPagamento = new InvoiceBody_DatiPagamento();
            DatiPagamento_Dettaglio Body_DatiPagamento_Dettaglio = new DatiPagamento_Dettaglio();
            List<DatiPagamento_Dettaglio> Body_DatiPagamento_ListDettaglio = new List<DatiPagamento_Dettaglio>();
            DatiBeniServizi_DatiRiepilogo Body_DatiBeniServizi_DatiRiepilogo = new DatiBeniServizi_DatiRiepilogo();
            List<DatiBeniServizi_DatiRiepilogo> Body_DatiBeniServizi_ListDatiRiepilogo = new List<DatiBeniServizi_DatiRiepilogo>();
            DatiGenerali_DatiBollo Body_DatiGenerali_DatiBollo = new DatiGenerali_DatiBollo();
            InvoiceBody_DatiGenerali Body_InvoiceBody_DatiGenerali = new InvoiceBody_DatiGenerali();

            Invoices FatturaElettronica = new Invoices();
            InvoiceBody FatturaElettronicaBody = new InvoiceBody();
            List<long> listInvoiceID = new List<long>();

            objIVA tableIVATemp = new objIVA();
            // imponibileBollo sums, per document, the taxable amounts of zero-rate summary rows
            // flagged for the stamp; preTotale is the per-unit working price of one line.
            decimal preTotale, imponibileBollo = 0;

            objINVOICE newStateItem = new objINVOICE();
            #endregion

            try
            {
                // The list holds only the send results of this run and is written to the database
                // at the end.
                _ParserDb.listInvoiceTOUpdate.Clear();
                // One timestamp string, formatted yyyy-MM-dd HH:mm:ss, is passed to every query of
                // this run.
                string sampleDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

                #region Ciclo Query su TEST
                InvoiceData = _ParserDb.GetDataForJson("INVOICE", sampleDate, "", 0);
                // With no pending invoice rows nothing else is queried, and the method still
                // returns true.
                if (InvoiceData.Rows.Count > 0)
                {
                    Log.Write(null, false, false, "INIZIO esportazione documenti.", "< EXPORT DOC >");

                    #region Ciclo Query su AZIENDA (TRASMITTENTE/CEDENTE) a tutta testata
                    // The whole invoice pass, including the send of the last document, runs once
                    // per company row. compRow also supplies the VAT chargeability and the stamp
                    // threshold used in the summary.
                    CompanyData = _ParserDb.GetDataForJson("COMPANY", sampleDate, "", 0);
                    if (CompanyData.Rows.Count > 0)
                    {
                        foreach (DataRow compRow in CompanyData.Rows)
                        {
                            IDTrasmittenteType Trasmittente_IDTrasmittenteType = new IDTrasmittenteType
                            {
                                Trasmittente_IDCodice = (compRow["IDFiscaleIVAAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["IDFiscaleIVAAzienda"],
                                Trasmittente_IDPaese = (compRow["NazioneFiscaleAzienda"] == DBNull.Value) ? "IT" : (compRow["NazioneFiscaleAzienda"].ToString().ToUpper())
                            };

                            // Phone values keep only their last 12 characters through
                            // Substring(Math.Max(0, length - 12)): a 15-character value loses its
                            // first 3 characters, and a shorter value is kept whole. The same tail
                            // cut is used for the fax (12) and AZRIFERI (20) below.
                            ContattiTrasmittenteType Trasmittente_ContattiTrasmittenteType = new ContattiTrasmittenteType
                            {
                                //EMAIL
                                ContattiTrasmittente_Email = (compRow["AZ_EMAIL"] == DBNull.Value) ? String.Empty : (String)compRow["AZ_EMAIL"],
                                //TELEFONO
                                ContattiTrasmittente_Telefono = (compRow["AZTELEFO"] == DBNull.Value) ? String.Empty : Convert.ToString(compRow["AZTELEFO"].ToString().Substring(Math.Max(0, compRow["AZTELEFO"].ToString().Length - 12)))
                            };

                            // ProgressivoInvio and FormatoTrasmissione are fixed strings. The
                            // recipient code and PEC are filled in per document from the invoice
                            // row.
                            Invoice_DatiTrasmissione Invoice_DatiTrasmissione = new Invoice_DatiTrasmissione
                            {
                                IDTrasmittente = "",
                                ProgressivoInvio = "P000000001",
                                FormatoTrasmissione = "FPR12",
                                IDTrasmittente_Type = Trasmittente_IDTrasmittenteType,
                                ContattiTrasmittente_Type = Trasmittente_ContattiTrasmittenteType
                            };

                            // Null company fields become empty strings. Country fields default to
                            // "IT" and are upper-cased, and the fiscal regime defaults to "RF01".
                            CedentePrestatore_DatiAnagrafici_Type DatiAnagrafici_CedentePrestatore_Type = new CedentePrestatore_DatiAnagrafici_Type
                            {
                                //IDFISCALEIVA
                                IDFiscaleIVA = "", //opzional
                                //IDPAESE
                                IDPaese = (compRow["NazioneFiscaleAzienda"] == DBNull.Value) ? "IT" : (compRow["NazioneFiscaleAzienda"].ToString().ToUpper()),
                                //IDCODICE
                                IDCodice = (compRow["IDFiscaleIVAAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["IDFiscaleIVAAzienda"],
                                //CODICEFISCALE
                                CodiceFiscale = (compRow["CodiceFiscaleAzienda"] == DBNull.Value) ? String.Empty : compRow["CodiceFiscaleAzienda"].ToString().ToUpper(),
                                //DENOMINAZIONE
                                Denominazione = (compRow["DenominazioneAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["DenominazioneAzienda"],
                                //NOME
                                Nome = (compRow["NomeAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["NomeAzienda"],
                                //COGNOME
                                Cognome = (compRow["CognomeAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["CognomeAzienda"],
                                //CODEORI (Un codice identificativo delle Operatore Economico utilizzato nelle dogane comunitarie, etc...)
                                CodEORI = null,//opzional
                                //ALBOPROFESSIONALE
                                AlboProfessionale = null,//opzional
                                //PROVINCIAALBO
                                ProvinciaAlbo = null,//opzional
                                //NUMEROISCRIZIONEALBO
                                NumeroIscrizioneAlbo = null,//opzional
                                //DATAISCRIZIONEALBO
                                DataIscrizioneAlbo = null,//opzional
                                //REGIMEFISCALE
                                RegimeFiscale = (compRow["RegimeFiscaleAzienda"] == DBNull.Value) ? "RF01" : (string)compRow["RegimeFiscaleAzienda"]
                            };

                            CedentePrestatore_Sede CedentePrestatore_Sede = new CedentePrestatore_Sede
                            {
                                //Indirizzo
                                Indirizzo = (compRow["IndirizzoAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["IndirizzoAzienda"],
                                //NumeroCivico
                                NumeroCivico = "",
                                //CAP
                                CAP = (compRow["CapAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["CapAzienda"],
                                //COMUNE
                                Comune = (compRow["ComuneAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["ComuneAzienda"],
                                //PROVINCIA
                                Provincia = (compRow["ProvinciaAzienda"] == DBNull.Value) ? String.Empty : compRow["ProvinciaAzienda"].ToString().ToUpper(),
                                //NAZIONE
                                Nazione = (compRow["NazioneAzienda"] == DBNull.Value) ? "IT" : compRow["NazioneAzienda"].ToString().ToUpper()
                            };

                            // Record 200 REA - Database della Camera di Commercio kd reaImprese
                            // Blocco facoltativo per 1.2.3 FPR12
                            CedentePrestatore_IscrizioneREA CedentePrestatore_IscrizioneREA = new CedentePrestatore_IscrizioneREA
                            {
                                //Ufficio
                                Ufficio = (compRow["UfficioREAAzienda"] == DBNull.Value) ? String.Empty : ((String)compRow["UfficioREAAzienda"]).ToString().ToUpper(),
                                //NumeroREA
                                NumeroREA = (compRow["NumeroREAAzienda"] == DBNull.Value) ? String.Empty : (String)compRow["NumeroREAAzienda"],
                                //CapitaleSociale
                                CapitaleSociale = (compRow["CapitaleSociale"] == DBNull.Value) ? 0 : Convert.ToDecimal(compRow["CapitaleSociale"]),
                                //SocioUnico
                                SocioUnico = (compRow["SocioUnico"] == DBNull.Value) ? String.Empty : (String)compRow["SocioUnico"],
                                //StatoLiquidazione
                                StatoLiquidazione = (compRow["StatoLiquidazione"] == DBNull.Value) ? "LN" : (String)compRow["StatoLiquidazione"],

                            };

                            // The seller block is built once per company row and shared by every
                            // document sent in this pass.
                            Invoice_CedentePrestatore Invoice_CedentePrestatore = new Invoice_CedentePrestatore
                            {
                                //DatiAnagrafici_CedentePrestatore
                                DatiAnagrafici_CedentePrestatore = DatiAnagrafici_CedentePrestatore_Type,
                                //Record 100 Sede
                                Sede_CedentePrestatore = CedentePrestatore_Sede,
                                //Record 110 Stabile Organizzazione
                                //Il Blocco è implementato per soglia d'importo e deve essere utilizzato qualora
                                //un contribuente non residente abbia una stabile organizzazione in Italia.
                                StabileOrganizzazione_CedentePrestatore = null,
                                //Record 200 REA - Database della Camera di Commercio kd reaImprese
                                //Blocco facoltativo per 1.2.3 FPR12
                                IscrizioneREA_CedentePrestatore = CedentePrestatore_IscrizioneREA,

                                //TELEFONO - Record 300 Contatti contatti del cedente/prestatore
                                Contatti_Telefono = (compRow["AZTELEFO"] == DBNull.Value) ? String.Empty : Convert.ToString(compRow["AZTELEFO"].ToString().Substring(Math.Max(0, compRow["AZTELEFO"].ToString().Length - 12))),
                                //FAX
                                Contatti_Fax = (compRow["AZTELFAX"] == DBNull.Value) ? String.Empty : Convert.ToString(compRow["AZTELFAX"].ToString().Substring(Math.Max(0, compRow["AZTELFAX"].ToString().Length - 12))),
                                //EMAIL
                                Contatti_Email = (compRow["AZ_EMAIL"] == DBNull.Value) ? String.Empty : (String)compRow["AZ_EMAIL"],

                                //Record 350 Riferimento amministrazione Blocco facoltativo
                                //Il blocco è implementato per ospitare il riferimento interno del Cedente/prestatore
                                RiferimentoAmministrazione = (compRow["AZRIFERI"] == DBNull.Value) ? String.Empty : Convert.ToString(compRow["AZRIFERI"].ToString().Substring(Math.Max(0, compRow["AZRIFERI"].ToString().Length - 20)))
                            };

                            #region Ciclo Query su INVOICE testata
                            // Row loop; the method comment describes how runs of equal MVSERIAL
                            // become documents.
                            foreach (DataRow row in InvoiceData.Rows)
                            {
                                #region CORPO FATTURA PER TEST
                                // Header branch: taken on the first row of the run (IDInvoiceTEST
                                // is 0) and whenever the serial changes.
                                if (IDInvoiceTEST != (int)row["MVSERIAL"] || IDInvoiceTEST == 0)
                                {
                                    // Skipped on the very first row. Otherwise the previous
                                    // document is complete, so it is converted, saved to a file,
                                    // posted with the company token and its result recorded, and
                                    // then every per-document builder is cleared.
                                    if (IDInvoiceTEST != 0)
                                    {
                                        // Setting 1 lets the row branch below accept the first row
                                        // of the new document, whatever its CPROWNUM.
                                        IDInvoiceROWS = 1;
                                        ApriTotaliEPagamenti = false;
                                        ApriDatiGen = false;
                                        tableIVATemp = null;
                                        preTotale = 0;
                                        imponibileBollo = 0;

                                        if (listInvoiceID == null)
                                            listInvoiceID = new List<long>();

                                        // Each conversion gets a list holding only the serial of
                                        // its own document, because listInvoiceID is set to null
                                        // after every send.
                                        listInvoiceID.Add(IDInvoiceTEST);

                                        //CONVERTO IN JSON
                                        string TMP_Json = _ParserDb.FatturaElettronica_ToJSON(FatturaElettronica, FatturaElettronicaBody, listInvoiceID);
                                        // An empty JSON string skips both saving and sending, and
                                        // no state is recorded for that document.
                                        if (TMP_Json.Length > 0)
                                        {
                                            //salvo su uno storico il documento da trasmettere, utile per debug
                                            WFileManager.SaveJsonFile(TMP_Json, "FE" + IDInvoiceTEST.ToString() + "_", false);

                                            // Only this in-loop send writes progress lines to the
                                            // log.
                                            Log.Write(null, false, false, "Invio documento Seriale -" + IDInvoiceTEST.ToString() + "-", "< EXPORT DOC >");

                                            ////CHIAMATA SERVIZIO PER INVIO FATTURE-Fine
                                            Uri = _objNetData._mainUri + "E-Billing/info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda;
                                            objRep = _objNetData.CallAPI_SendData(TMP_Json, Uri, PrimoParser.DatiAzienda.AZWToken, "", "company", "POST", false);
                                            // "OK" records state 3 and "Forbidden" (403) records state 116.
                                            // Any other response records nothing for this invoice.
                                            if (objRep[2] == "OK")
                                            {
                                                if (newStateItem == null)
                                                    newStateItem = new objINVOICE();

                                                newStateItem.InvoiceID = IDInvoiceTEST;
                                                newStateItem.JsonInvoice = TMP_Json;
                                                newStateItem.InvoiceState = "3"; //inviato su SDI

                                                _ParserDb.listInvoiceTOUpdate.Add(newStateItem);
                                                newStateItem = null;

                                                Log.Write(null, false, false, "Documento Seriale -" + IDInvoiceTEST.ToString() + "- inviato correttamente.", "< EXPORT DOC >");
                                            }
                                            else if (objRep[2] == "Forbidden")
                                            {
                                                if (newStateItem == null)
                                                    newStateItem = new objINVOICE();

                                                newStateItem.InvoiceID = IDInvoiceTEST;
                                                newStateItem.JsonInvoice = TMP_Json;
                                                newStateItem.InvoiceState = "116"; //ERRORE VERIFICA LICENZA

                                                _ParserDb.listInvoiceTOUpdate.Add(newStateItem);
                                                newStateItem = null;

                                                Log.Write(null, false, false, "Documento Seriale -" + IDInvoiceTEST.ToString() + "- NON inviato per Licenza NON Valida.", "< EXPORT DOC >");
                                            }
                                            objRep.Clear();
                                        }
                                        // Nulling the builders makes the code below create fresh
                                        // objects for the next document.
                                        // Body_InvoiceBody_DatiGenerali, Invoice_DatiTrasmissione
                                        // and the seller block are not cleared; they are
                                        // overwritten in place.
                                        FatturaElettronica = null;
                                        FatturaElettronicaBody = null;
                                        Body_DatiGenerali_ScontoMaggiorazione = null;
                                        listDatiGenerali_ScontoMaggiorazione = null;
                                        Invoice_CessionarioCommittente = null;
                                        Body_DatiGenerali_DatiTrasporto = null;
                                        Body_InvoiceBody_DatiBeniServizi = null;
                                        Body_InvoiceBody_ListDettaglioDati = null;
                                        Body_InvoiceBody_DatiPagamento = null;
                                        Body_DatiPagamento_Dettaglio = null;
                                        Body_DatiPagamento_ListDettaglio = null;
                                        Body_DatiBeniServizi_DatiRiepilogo = null;
                                        Body_DatiBeniServizi_ListDatiRiepilogo = null;
                                        Body_DatiGenerali_DatiBollo = null;
                                        Body_DatiGenerali_DatiDDT = null;
                                        Body_DatiGenerali_ListDatiDDT = null;
                                        listInvoiceID = null;
                                    }

                                    #region DATI TRASMISSIONE - testata
                                    // A null recipient code becomes "0000000"; any other value is
                                    // upper-cased.
                                    Invoice_DatiTrasmissione.CodiceDestinatario = (row["CodiceDestinatario"] == DBNull.Value) ? "0000000" : row["CodiceDestinatario"].ToString().ToUpper(); //se PA cambiare in CSV perchè obbligatorio
                                    Invoice_DatiTrasmissione.PECDestinatario = (row["PECDestinatario"] == DBNull.Value) ? String.Empty : (String)row["PECDestinatario"];
                                    #endregion

                                    #region CESSIONARIO/COMMITTENTE - testata
                                    // The buyer country falls back to "IT" when it is null or
                                    // empty; the cast of NazioneCliente to string runs only after
                                    // the DBNull test.
                                    CessionarioCommittente_Sede Sede_CessionarioCommittente = new CessionarioCommittente_Sede
                                    {
                                        Indirizzo = (row["ANINDIRI"] == DBNull.Value) ? String.Empty : (String)row["ANINDIRI"],
                                        NumeroCivico = "",
                                        CAP = (row["AN___CAP"] == DBNull.Value) ? String.Empty : (String)row["AN___CAP"],
                                        Comune = (row["ANLOCALI"] == DBNull.Value) ? String.Empty : row["ANLOCALI"].ToString().ToUpper(),
                                        Provincia = (row["ANPROVIN"] == DBNull.Value) ? String.Empty : Convert.ToString(row["ANPROVIN"].ToString().ToUpper()),
                                        Nazione = (row["NazioneCliente"] == DBNull.Value || (String)row["NazioneCliente"] == "" || row["NazioneCliente"].ToString().Length == 0) ? "IT" : row["NazioneCliente"].ToString().ToUpper()
                                    };

                                    // The buyer object is rebuilt after a send, and all of its
                                    // fields are overwritten for each document.
                                    if (Invoice_CessionarioCommittente == null)
                                        Invoice_CessionarioCommittente = new Invoice_CessionarioCommittente();

                                    Invoice_CessionarioCommittente.IDFiscaleIVA = ""; //opzional
                                    Invoice_CessionarioCommittente.IDCodice = (row["ANPARIVA"] == DBNull.Value) ? String.Empty : (String)row["ANPARIVA"];
                                    Invoice_CessionarioCommittente.IDPaese = (row["NazioneFiscaleCliente"] == DBNull.Value || (String)row["NazioneFiscaleCliente"] == "" || row["NazioneFiscaleCliente"].ToString().Length == 0) ? "IT" : row["NazioneFiscaleCliente"].ToString().ToUpper();
                                    Invoice_CessionarioCommittente.CodiceFiscale = (row["ANCODFIS"] == DBNull.Value) ? String.Empty : row["ANCODFIS"].ToString().ToUpper();
                                    Invoice_CessionarioCommittente.Denominazione = (row["ANDESCRI"] == DBNull.Value) ? String.Empty : (String)row["ANDESCRI"];
                                    Invoice_CessionarioCommittente.Nome = (row["ANNOMEAN"] == DBNull.Value) ? String.Empty : (String)row["ANNOMEAN"];
                                    Invoice_CessionarioCommittente.Cognome = (row["ANCOGNAN"] == DBNull.Value) ? String.Empty : (String)row["ANCOGNAN"];
                                    Invoice_CessionarioCommittente.CessionarioSede = Sede_CessionarioCommittente;
                                    Invoice_CessionarioCommittente.Cessionario_RappresentanteFiscale = null; //opzional
                                    Invoice_CessionarioCommittente.CessionarioStabileOrganizzazione = null; //opzional
                                    #endregion

                                    #region SCONTO/MAGGIORAZIONE - testata
                                    //PERCENTUALE O IMPORTO
                                    //listDatiGenerali_ScontoMaggiorazione
                                    if (Convert.ToDecimal(row["MVSCODC1"]) > 0 || Convert.ToDecimal(row["MVSCODC2"]) > 0 || Convert.ToDecimal(row["MVSCODC3"]) > 0)
                                    {
                                        #region Sconto Cascata x 3 perc
                                        // Each of the three cascade percentages above zero becomes
                                        // its own "SC" entry, in the order 1, 2, 3: values 10, 0
                                        // and 5 give two entries, 10 then 5.
                                        if (Convert.ToDecimal(row["MVSCODC1"]) > 0)
                                        {
                                            if (Body_DatiGenerali_ScontoMaggiorazione == null)
                                                Body_DatiGenerali_ScontoMaggiorazione = new DatiGenerali_ScontoMaggiorazione();

                                            if (listDatiGenerali_ScontoMaggiorazione == null)
                                                listDatiGenerali_ScontoMaggiorazione = new List<DatiGenerali_ScontoMaggiorazione>();

                                            Body_DatiGenerali_ScontoMaggiorazione.Tipo = "SC"; //Sconto
                                            Body_DatiGenerali_ScontoMaggiorazione.Percentuale = Convert.ToDecimal(row["MVSCODC1"]);
                                            listDatiGenerali_ScontoMaggiorazione.Add(Body_DatiGenerali_ScontoMaggiorazione);

                                            Body_DatiGenerali_ScontoMaggiorazione = null;
                                        }

                                        if (Convert.ToDecimal(row["MVSCODC2"]) > 0)
                                        {
                                            if (Body_DatiGenerali_ScontoMaggiorazione == null)
                                                Body_DatiGenerali_ScontoMaggiorazione = new DatiGenerali_ScontoMaggiorazione();

                                            if (listDatiGenerali_ScontoMaggiorazione == null)
                                                listDatiGenerali_ScontoMaggiorazione = new List<DatiGenerali_ScontoMaggiorazione>();

                                            Body_DatiGenerali_ScontoMaggiorazione.Tipo = "SC"; //Sconto
                                            Body_DatiGenerali_ScontoMaggiorazione.Percentuale = Convert.ToDecimal(row["MVSCODC2"]);
                                            listDatiGenerali_ScontoMaggiorazione.Add(Body_DatiGenerali_ScontoMaggiorazione);
                                            Body_DatiGenerali_ScontoMaggiorazione = null;
                                        }

                                        if (Convert.ToDecimal(row["MVSCODC3"]) > 0)
                                        {
                                            if (Body_DatiGenerali_ScontoMaggiorazione == null)
                                                Body_DatiGenerali_ScontoMaggiorazione = new DatiGenerali_ScontoMaggiorazione();

                                            if (listDatiGenerali_ScontoMaggiorazione == null)
                                                listDatiGenerali_ScontoMaggiorazione = new List<DatiGenerali_ScontoMaggiorazione>();

                                            Body_DatiGenerali_ScontoMaggiorazione.Tipo = "SC"; //Sconto
                                            Body_DatiGenerali_ScontoMaggiorazione.Percentuale = Convert.ToDecimal(row["MVSCODC3"]);
                                            listDatiGenerali_ScontoMaggiorazione.Add(Body_DatiGenerali_ScontoMaggiorazione);
                                            Body_DatiGenerali_ScontoMaggiorazione = null;
                                        }
                                        #endregion
                                    }

                                    // A fixed discount amount in MVSCOVAL is added as a further
                                    // "SC" entry that carries Importo instead of Percentuale.
                                    if (Convert.ToDecimal(row["MVSCOVAL"]) > 0)
                                    {
                                        if (Body_DatiGenerali_ScontoMaggiorazione == null)
                                            Body_DatiGenerali_ScontoMaggiorazione = new DatiGenerali_ScontoMaggiorazione();

                                        if (listDatiGenerali_ScontoMaggiorazione == null)
                                            listDatiGenerali_ScontoMaggiorazione = new List<DatiGenerali_ScontoMaggiorazione>();

                                        Body_DatiGenerali_ScontoMaggiorazione.Tipo = "SC"; //Sconto
                                        Body_DatiGenerali_ScontoMaggiorazione.Importo = Convert.ToDecimal(row["MVSCOVAL"]);
                                        listDatiGenerali_ScontoMaggiorazione.Add(Body_DatiGenerali_ScontoMaggiorazione);
                                        Body_DatiGenerali_ScontoMaggiorazione = null;
                                    }
                                    #endregion

                                    #region DDT
                                    DDTData = null;
                                    // DDT references are queried by document serial. Every entry
                                    // takes RiferimentoNumeroLinea from CPROWORD of the current
                                    // row, which is the first row of the document.
                                    DDTData = _ParserDb.GetDataForJson("DDT", sampleDate, "", (int)row["MVSERIAL"]);
                                    if (DDTData.Rows.Count > 0)
                                    {
                                        if (Body_DatiGenerali_ListDatiDDT == null)
                                            Body_DatiGenerali_ListDatiDDT = new List<DatiGenerali_DatiDDT>();

                                        foreach (DataRow ddtRow in DDTData.Rows)
                                        {
                                            if (Body_DatiGenerali_DatiDDT == null)
                                                Body_DatiGenerali_DatiDDT = new DatiGenerali_DatiDDT();

                                            // A DDT number of 0 is sent as an empty string.
                                            // DataDDT is Convert.ToString of the raw value, not a
                                            // date formatted like the invoice date.
                                            Body_DatiGenerali_DatiDDT.NumeroDDT = (ddtRow["NumeroDDT"] == DBNull.Value || (Int32)ddtRow["NumeroDDT"] == 0) ? "" : Convert.ToString(ddtRow["NumeroDDT"]);
                                            Body_DatiGenerali_DatiDDT.DataDDT = (ddtRow["DataDDT"] == DBNull.Value) ? "" : Convert.ToString(ddtRow["DataDDT"]);
                                            Body_DatiGenerali_DatiDDT.RiferimentoNumeroLinea = Convert.ToString(row["CPROWORD"]); //OBBLIGATORIO
                                            Body_DatiGenerali_ListDatiDDT.Add(Body_DatiGenerali_DatiDDT);
                                            Body_DatiGenerali_DatiDDT = null;
                                        }
                                        DDTData.Dispose();
                                    }
                                    #endregion

                                    #region TRASPORTO
                                    // Carrier data is read only when MVCODTRA holds a non-empty
                                    // code. All carrier rows write into one object, so with
                                    // several rows the last one wins.
                                    if ((row["MVCODTRA"] != DBNull.Value) && ((String)row["MVCODTRA"] != "") && ((String)row["MVCODTRA"] != string.Empty))
                                    {
                                        #region VETTORI
                                        VettoriData = null;
                                        VettoriData = _ParserDb.GetDataForJson("VETTORI", sampleDate, (string)row["MVCODTRA"], 0);
                                        if (VettoriData.Rows.Count > 0)
                                        {
                                            if (Body_DatiGenerali_DatiTrasporto == null)
                                                Body_DatiGenerali_DatiTrasporto = new DatiGenerali_DatiTrasporto();

                                            foreach (DataRow trasportoRow in VettoriData.Rows)
                                            {
                                                Body_DatiGenerali_DatiTrasporto.IDFiscaleIVA = ""; //opzional
                                                Body_DatiGenerali_DatiTrasporto.IDPaese = (trasportoRow["NazioneVettore"] == DBNull.Value || (String)trasportoRow["NazioneVettore"] == "" || (String)trasportoRow["NazioneVettore"] == string.Empty || trasportoRow["NazioneVettore"].ToString().Length == 0) ? "IT" : (string)trasportoRow["NazioneVettore"];
                                                Body_DatiGenerali_DatiTrasporto.IDCodice = (trasportoRow["ParIVAVettore"] == DBNull.Value) ? "" : (string)trasportoRow["ParIVAVettore"];
                                                Body_DatiGenerali_DatiTrasporto.CodiceFiscale = (trasportoRow["CodiceFiscaleVettore"] == DBNull.Value) ? "" : (string)trasportoRow["CodiceFiscaleVettore"];
                                                Body_DatiGenerali_DatiTrasporto.Denominazione = (trasportoRow["DenominazioneVettore"] == DBNull.Value) ? "" : (string)trasportoRow["DenominazioneVettore"];
                                                Body_DatiGenerali_DatiTrasporto.Nome = (trasportoRow["NomeVettore"] == DBNull.Value) ? "" : (string)trasportoRow["NomeVettore"];
                                                Body_DatiGenerali_DatiTrasporto.Cognome = (trasportoRow["CognomeVettore"] == DBNull.Value) ? "" : (string)trasportoRow["CognomeVettore"];
                                            }
                                        }
                                        VettoriData.Dispose();
                                        #endregion

                                        #region DATI TRASPORTO (per T P I)
                                        // All optional transport details are sent as null.
                                        if (Body_DatiGenerali_DatiTrasporto == null)
                                            Body_DatiGenerali_DatiTrasporto = new DatiGenerali_DatiTrasporto();

                                        Body_DatiGenerali_DatiTrasporto.MezzoTrasporto = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.CausaleTrasporto = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.NumeroColli = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.Descrizione = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.UnitaMisuraPeso = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.PesoLordo = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.PesoNetto = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.DataOraRitiro = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.DataInizioTrasporto = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.TipoResa = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.IndirizzoResa = null; //opzional
                                        Body_DatiGenerali_DatiTrasporto.DataOraConsegna = null; //opzional
                                        #endregion
                                    }
                                    #endregion

                                    #region DATI GENERALI - testata
                                    if (Body_InvoiceBody_DatiGenerali == null)
                                        Body_InvoiceBody_DatiGenerali = new InvoiceBody_DatiGenerali();

                                    // The document type defaults to "TD01" and the currency to
                                    // "EUR"; the date is formatted yyyy-MM-dd, or left empty when
                                    // null.
                                    Body_InvoiceBody_DatiGenerali.TipoDocumento = (row["TipoDocumento"] == DBNull.Value) ? "TD01" : (string)row["TipoDocumento"];
                                    Body_InvoiceBody_DatiGenerali.Divisa = (row["MVCODVAL"] == DBNull.Value) ? "EUR" : (string)row["MVCODVAL"];
                                    Body_InvoiceBody_DatiGenerali.Data = (row["MVDATDOC"] == DBNull.Value) ? "" : Convert.ToDateTime(row["MVDATDOC"]).ToString("yyyy-MM-dd");
                                    // The number is MVNUMDOC, followed by "-" and MVALFDOC when
                                    // the suffix is present: 125 with "A" gives "125-A", and 125
                                    // without a suffix gives "125".
                                    string Numero = (row["MVNUMDOC"] == DBNull.Value) ? "" : row["MVNUMDOC"].ToString();
                                    Numero += (row["MVALFDOC"] == DBNull.Value || row["MVALFDOC"].ToString().Length == 0) ? "" : "-" + row["MVALFDOC"].ToString();
                                    Body_InvoiceBody_DatiGenerali.Numero = Numero;
                                    Body_InvoiceBody_DatiGenerali.DatiRitenuta = null; //opzional
                                    // DatiBollo takes whatever Body_DatiGenerali_DatiBollo holds
                                    // now; the totals stage below may set a virtual stamp later
                                    // and assigns it here again.
                                    Body_InvoiceBody_DatiGenerali.DatiBollo = Body_DatiGenerali_DatiBollo; //opzional, attivare in produz...no in test
                                    Body_InvoiceBody_DatiGenerali.CassaPrevidenziale = null; //opzional
                                    Body_InvoiceBody_DatiGenerali.ScontoMaggiorazione = listDatiGenerali_ScontoMaggiorazione; //opzional
                                    // The total is MVTOTIMP + MVTOTIVA, so 100 + 22 = 122; if
                                    // either value is null the total is 0.
                                    Body_InvoiceBody_DatiGenerali.ImportoTotaleDocumento = (row["MVTOTIMP"] == DBNull.Value || row["MVTOTIVA"] == DBNull.Value) ? 0 : Convert.ToDecimal(row["MVTOTIMP"]) + Convert.ToDecimal(row["MVTOTIVA"]); //opzional     
                                    Body_InvoiceBody_DatiGenerali.Arrotondamento = null; //opzional
                                    Body_InvoiceBody_DatiGenerali.Causale = null; //opzional
                                    Body_InvoiceBody_DatiGenerali.Art73 = null; //opzional
                                    Body_InvoiceBody_DatiGenerali.DatiDDT = Body_DatiGenerali_ListDatiDDT; //opzional
                                    Body_InvoiceBody_DatiGenerali.DatiTrasporto = (Body_DatiGenerali_DatiTrasporto == null) ? null : Body_DatiGenerali_DatiTrasporto; //opzional
                                    #endregion


                                    //composizione Body completo di FE 
                                    if (FatturaElettronicaBody == null)
                                        FatturaElettronicaBody = new InvoiceBody();

                                    FatturaElettronicaBody.Body_DatiGenerali = Body_InvoiceBody_DatiGenerali;
                                }
                                #endregion

                                #region CORPO FATTURA PER ROWS
                                // Row branch: accepts a row of the current document whose CPROWNUM
                                // differs from the previous row, and the first row of a new
                                // document, for which IDInvoiceROWS was set to 1 above. The inner
                                // test drops a row that repeats the previous CPROWNUM within the
                                // same document, so a repeated line number adds no second line.
                                if ((((IDInvoiceTEST == (int)row["MVSERIAL"]) || (IDInvoiceTEST == 0)) && ((IDInvoiceROWS != (int)row["CPROWNUM"]) || (IDInvoiceROWS == 1))) ||
                                    ((IDInvoiceTEST != (int)row["MVSERIAL"]) && IDInvoiceROWS == 1))
                                {
                                    if ((IDInvoiceROWS != (int)row["CPROWNUM"]) ||
                                        (IDInvoiceTEST != (int)row["MVSERIAL"]))//verifico non sia stato già aperto il corpo al primo passaggio o apro nel caso servisse
                                    {
                                        #region DATI FATTURA

                                        //corpo delle rows di tipo E = 0.0000,  di tipo D = 0 
                                        if (Body_InvoiceBody_DatiBeniServizi == null)
                                            Body_InvoiceBody_DatiBeniServizi = new InvoiceBody_DatiBeniServizi();

                                        #region IVA indetrminato @11
                                        // no scelta del primo sulla lista per evitare casi che diano diversi risultati 
                                        if (tableIVATemp == null)
                                            tableIVATemp = new objIVA();

                                        // A non-empty row VAT code is looked up through
                                        // GetAliquotaIVA. An empty code uses _DefaultAliquotaIva
                                        // with no normative reference, no stamp flag and a null
                                        // nature.
                                        if ((string)row["CODIVARIGA"] != "")
                                        {
                                            tableIVATemp = _ParserDb.GetAliquotaIVA((string)row["CODIVARIGA"]);
                                        }
                                        else
                                        {
                                            tableIVATemp.TGDESCR_RifNorm = "";
                                            tableIVATemp.TGSPUNTA2_ApplicaBollo = 0;
                                            tableIVATemp.TGTESTO3_Natura = null;
                                            tableIVATemp.TGVALORE_Aliquota = Convert.ToDecimal(_DefaultAliquotaIva);
                                        }

                                        #endregion

                                        // The line number sent is CPROWORD, while CPROWNUM is used
                                        // only to tell lines apart.
                                        Body_InvoiceBody_DatiBeniServizi.NumeroLinea = (int)row["CPROWORD"];
                                        Body_InvoiceBody_DatiBeniServizi.TipoCessionePrestazione = null;
                                        //01 per riferiment CODICE ARTICOLO DA TABELLA ARTICOLI PER L'ESTERNO
                                        //02 oppure quello che è definito negli altri campi caratteristici dell'articolo gestiti da Primo
                                        //in alternativa potremmo utilizzare la tipologia "Cod.Com" per riferimento CODICE COMMESSA
                                        if ((string)row["MVTIPRIG"] == "R")
                                        {
                                            // For rows of type "R" the item code is sent under the
                                            // type label "Cod.Art.fornitore" with MVCODART as its
                                            // value. For other row types the code fields are not
                                            // set.
                                            Body_InvoiceBody_DatiBeniServizi.CodiceArticolo = null; //senza ripetizione di esterno
                                            Body_InvoiceBody_DatiBeniServizi.CodiceArticolo_Tipo = "Cod.Art.fornitore";
                                            Body_InvoiceBody_DatiBeniServizi.CodiceArticolo_Valore = (string)row["MVCODART"];
                                        }
                                        else if ((string)row["MVTIPRIG"] == "R") //non utilizzato codice articolo in testata per note aggiuntive
                                        {
                                            Body_InvoiceBody_DatiBeniServizi.CodiceArticolo = null;
                                            Body_InvoiceBody_DatiBeniServizi.CodiceArticolo_Tipo = null;
                                            Body_InvoiceBody_DatiBeniServizi.CodiceArticolo_Valore = null;
                                        }

                                        Body_InvoiceBody_DatiBeniServizi.Descrizione = (string)row["MVDESART"];

                                        // The quantity comes from MVPESRIS; a null or 0 becomes 1,
                                        // which also keeps the divisions below from dividing by
                                        // zero.
                                        Body_InvoiceBody_DatiBeniServizi.Quantita = (row["MVPESRIS"] == DBNull.Value) ? 1 : Convert.ToDecimal(row["MVPESRIS"]);
                                        if (Body_InvoiceBody_DatiBeniServizi.Quantita == 0)
                                            Body_InvoiceBody_DatiBeniServizi.Quantita = 1;
                                        Body_InvoiceBody_DatiBeniServizi.DataInizioPeriodo = null;
                                        Body_InvoiceBody_DatiBeniServizi.DataFinePeriodo = null;
                                        Body_InvoiceBody_DatiBeniServizi.UnitaMisura = (row["MVUNIMIS"] == DBNull.Value) ? "NR" : (string)row["MVUNIMIS"];

                                        #region TRATTAMENTO IVATO con piu decimali
                                        // For every row type except "D", MVVALRNT is the line
                                        // total. With MVFLIVAT "S" the total includes VAT and is
                                        // netted: 122 over quantity 2 at 22% gives 61 per unit,
                                        // and 61 * 100 / 122 = 50, so PrezzoTotale is 100 and
                                        // PrezzoUnitario is 50. Otherwise 100 over 2 gives 50 per
                                        // unit and the same prices. Both prices are rounded to 7
                                        // decimals.
                                        if ((string)row["MVTIPRIG"] != "D")
                                        {
                                            if ((string)row["MVFLIVAT"] == "S")
                                            {
                                                //tengo i decimali e scorporo sempre
                                                preTotale = (Convert.ToDecimal(row["MVVALRNT"]) != 0) ? Convert.ToDecimal(row["MVVALRNT"]) : 0; //importo totale

                                                preTotale = preTotale / Body_InvoiceBody_DatiBeniServizi.Quantita;

                                                preTotale = (preTotale != 0) ? (preTotale * 100) / (100 + tableIVATemp.TGVALORE_Aliquota) : 0; //scorporo Iva
                                            }
                                            else
                                            {
                                                preTotale = (Convert.ToDecimal(row["MVVALRNT"]) != 0) ? Convert.ToDecimal(row["MVVALRNT"]) / Body_InvoiceBody_DatiBeniServizi.Quantita : 0; //importo totale su unità di prodotto
                                            }
                                            Body_InvoiceBody_DatiBeniServizi.PrezzoTotale = Math.Round((preTotale * Body_InvoiceBody_DatiBeniServizi.Quantita), 7); //importo totale x quantità
                                            Body_InvoiceBody_DatiBeniServizi.PrezzoUnitario = Math.Round((Body_InvoiceBody_DatiBeniServizi.PrezzoTotale / Body_InvoiceBody_DatiBeniServizi.Quantita), 7); //importo unitario
                                        }
                                        else
                                        {
                                            // Rows of type "D" are sent as quantity 1 with zero
                                            // prices and no unit.
                                            Body_InvoiceBody_DatiBeniServizi.Quantita = 1;
                                            Body_InvoiceBody_DatiBeniServizi.PrezzoTotale = 0;
                                            Body_InvoiceBody_DatiBeniServizi.PrezzoUnitario = 0;
                                            Body_InvoiceBody_DatiBeniServizi.UnitaMisura = "";
                                        }
                                        #endregion

                                        Body_InvoiceBody_DatiBeniServizi.AliquotaIVA = tableIVATemp.TGVALORE_Aliquota; //Quote IVA
                                        Body_InvoiceBody_DatiBeniServizi.Ritenuta = null; //opzional
                                        // Natura is filled only for a zero rate, from the nature
                                        // stored with the VAT code; for non-zero rates it is null.
                                        Body_InvoiceBody_DatiBeniServizi.Natura = (Body_InvoiceBody_DatiBeniServizi.AliquotaIVA == 0) ? ((tableIVATemp.TGTESTO3_Natura.Length == 0) ? "" : tableIVATemp.TGTESTO3_Natura) : null; //codice liguo - natura transazione  per fuori campo IVA, bilancio non OIC, etc...
                                        Body_InvoiceBody_DatiBeniServizi.RiferimentoAmministrazione = null; //opzional

                                        // The detail list is created again for each document,
                                        // because it is nulled when the previous document is sent.
                                        if (Body_InvoiceBody_ListDettaglioDati == null)
                                            Body_InvoiceBody_ListDettaglioDati = new List<InvoiceBody_DatiBeniServizi>();

                                        //composizione lista dettaglio per body da esportare
                                        Body_InvoiceBody_ListDettaglioDati.Add(Body_InvoiceBody_DatiBeniServizi);

                                        // On the first row of a document ApriDatiGen is still
                                        // false, so the line object is kept and the totals stage
                                        // attaches the VAT summary to it before clearing it. Later
                                        // rows clear it here, so the next line gets a new object.
                                        if (ApriDatiGen)
                                            Body_InvoiceBody_DatiBeniServizi = null;

                                        #endregion
                                    }
                                }
                                #endregion

                                #region CORPO FATTURA PER TOTALI

                                // This condition holds for every row, since the serial is either
                                // equal or not equal to IDInvoiceTEST. ApriDatiGen alone limits
                                // the VAT summary to the first row of each document, and the
                                // payment block below works the same way with
                                // ApriTotaliEPagamenti.
                                if (((int)row["MVSERIAL"] == IDInvoiceTEST) ||
                                    (IDInvoiceTEST == 0) ||
                                    ((int)row["MVSERIAL"] != IDInvoiceTEST) ||
                                    (IDInvoiceROWS == 1))
                                {
                                    if (!ApriDatiGen)
                                    {
                                        #region DATI TOTALI IMPOSTA

                                        //apro per impostazione della riga di totali imposta
                                        IVAData = null;
                                        // VAT summary rows are queried by document serial, and
                                        // each becomes one DatiRiepilogo entry.
                                        IVAData = _ParserDb.GetDataForJson("TOTALI_IVA", sampleDate, "", (int)row["MVSERIAL"]);
                                        if (IVAData.Rows.Count > 0)
                                        {
                                            if (Body_DatiBeniServizi_ListDatiRiepilogo == null)
                                                Body_DatiBeniServizi_ListDatiRiepilogo = new List<DatiBeniServizi_DatiRiepilogo>();

                                            foreach (DataRow IVARow in IVAData.Rows)
                                            {
                                                if (Body_DatiBeniServizi_DatiRiepilogo == null)
                                                    Body_DatiBeniServizi_DatiRiepilogo = new DatiBeniServizi_DatiRiepilogo();

                                                Body_DatiBeniServizi_DatiRiepilogo.AliquotaIVA = (IVARow["AliquotaIVA"] == DBNull.Value) ? 0 : (decimal)IVARow["AliquotaIVA"];
                                                // For a zero rate the nature and normative reference
                                                // are copied, and the taxable amount is added to
                                                // imponibileBollo when ApplicazioneBollo is 1.
                                                if (Body_DatiBeniServizi_DatiRiepilogo.AliquotaIVA == 0)
                                                {
                                                    Body_DatiBeniServizi_DatiRiepilogo.Natura = (IVARow["NaturaOperazioneIVATotale"] == DBNull.Value) ? "" : (String)IVARow["NaturaOperazioneIVATotale"];
                                                    Body_DatiBeniServizi_DatiRiepilogo.RiferimentoNormativo = (IVARow["RiferimentoNormativo"] == DBNull.Value) ? "" : (String)IVARow["RiferimentoNormativo"];
                                                    //trattamento imponibile x bollo solo se Aliquota a 0 
                                                    imponibileBollo = (IVARow["ApplicazioneBollo"] != DBNull.Value && (byte)IVARow["ApplicazioneBollo"] == 1) ? imponibileBollo + (IVARow["ImponibileIVA"] == DBNull.Value ? 0 : (decimal)IVARow["ImponibileIVA"]) : imponibileBollo;
                                                }
                                                else
                                                {
                                                    Body_DatiBeniServizi_DatiRiepilogo.Natura = null;
                                                    Body_DatiBeniServizi_DatiRiepilogo.RiferimentoNormativo = null;
                                                }

                                                Body_DatiBeniServizi_DatiRiepilogo.SpeseAccessorie = 0;
                                                Body_DatiBeniServizi_DatiRiepilogo.Arrotondamento = 0;
                                                Body_DatiBeniServizi_DatiRiepilogo.ImponibileImporto = (IVARow["ImponibileIVA"] == DBNull.Value) ? 0 : Convert.ToDecimal(IVARow["ImponibileIVA"]);
                                                Body_DatiBeniServizi_DatiRiepilogo.Imposta = (IVARow["ImpostaIVA"] == DBNull.Value) ? 0 : Convert.ToDecimal(IVARow["ImpostaIVA"]);
                                                // EsigibilitaIVA comes from the company row, so it
                                                // is the same for every summary line.
                                                Body_DatiBeniServizi_DatiRiepilogo.EsigibilitaIVA = (compRow["EsigibilitaIVA"] == DBNull.Value || compRow["EsigibilitaIVA"].ToString().Length == 0) ? "" : (String)compRow["EsigibilitaIVA"];
                                                Body_DatiBeniServizi_ListDatiRiepilogo.Add(Body_DatiBeniServizi_DatiRiepilogo);
                                                Body_DatiBeniServizi_DatiRiepilogo = null;
                                            }

                                            #region MODIFICA IMPORTO INDICATO SU DatiGenerali se diverso da importo nei dRiepilogo
                                            // Virtual stamp: when ImportoApplicazioneBollo is
                                            // above 0 and the summed flagged amount exceeds it,
                                            // the stamp is set. Flagged amounts of 70 and 40 give
                                            // 110, which exceeds a threshold of 100, so
                                            // BolloVirtuale is "SI" and ImportoBollo comes from
                                            // the company row. An amount exactly equal to the
                                            // threshold adds no stamp.
                                            if (imponibileBollo > 0) //serve solo se esente iva
                                            {
                                                if (compRow["ImportoApplicazioneBollo"] != DBNull.Value && (decimal)compRow["ImportoApplicazioneBollo"] > 0)
                                                {
                                                    if (imponibileBollo > Convert.ToDecimal(compRow["ImportoApplicazioneBollo"])) //solo se sopra la soglia bollo defaultata su primoparser
                                                    {
                                                        //imposto il bollo virtuale ecc...
                                                        //valore di ImportoBollo scritto sopra per primo parser nello scambio dati
                                                        if (Body_DatiGenerali_DatiBollo == null)
                                                            Body_DatiGenerali_DatiBollo = new DatiGenerali_DatiBollo();

                                                        Body_DatiGenerali_DatiBollo.BolloVirtuale = "SI";
                                                        Body_DatiGenerali_DatiBollo.ImportoBollo = Convert.ToDecimal(compRow["ImportoBollo"]);

                                                        if (Body_InvoiceBody_DatiGenerali != null)
                                                            Body_InvoiceBody_DatiGenerali.DatiBollo = Body_DatiGenerali_DatiBollo;
                                                    }
                                                }
                                            }
                                            #endregion
                                        }
                                        IVAData.Dispose();

                                        if (Body_DatiBeniServizi_ListDatiRiepilogo == null)
                                            Body_DatiBeniServizi_ListDatiRiepilogo = new List<DatiBeniServizi_DatiRiepilogo>();
                                        // The summary list is attached to the detail line of the
                                        // document's first row, which the row branch kept for this
                                        // purpose; an empty list is attached when the query
                                        // returns nothing.
                                        Body_InvoiceBody_DatiBeniServizi.DatiRiepilogo = Body_DatiBeniServizi_ListDatiRiepilogo;

                                        // Marks the summary as done, so the remaining rows of this
                                        // document skip the query.
                                        ApriDatiGen = true;
                                        Body_InvoiceBody_DatiBeniServizi = null;
                                        #endregion
                                    }
                                }

                                // Reassigned on every row, so the body always points at the
                                // current detail list.
                                FatturaElettronicaBody.Body_DatiBeniServizi = Body_InvoiceBody_ListDettaglioDati;
                                FatturaElettronicaBody.Body_DatiVeicoli = null; //non implementato


                                #region CORPO PAGAMENTI PER TOTALI
                                if (((int)row["MVSERIAL"] == IDInvoiceTEST) ||
                                    (IDInvoiceTEST == 0) ||
                                    ((int)row["MVSERIAL"] != IDInvoiceTEST) ||
                                    (IDInvoiceROWS == 1))
                                {
                                    if (!ApriTotaliEPagamenti)
                                    {
                                        #region DATI PAGAMENTO
                                        //apro il record di pagamneto per dare la condizione di pagamento ma inserirlo poi una volta sola dopo le rate,
                                        //allo stesso modo dei due cicli precedenti che vengono poi impostata una volta completati
                                        RateData = null;
                                        // Payment rates are queried by document serial. One rate
                                        // gives condition "TP02" and several give "TP01"; only
                                        // under "TP01" does each rate carry its due date,
                                        // formatted yyyy-MM-dd.
                                        RateData = _ParserDb.GetDataForJson("RATE_PAGAMENTI", sampleDate, "", (int)row["MVSERIAL"]);
                                        if (RateData.Rows.Count > 0)
                                        {
                                            if (Body_InvoiceBody_DatiPagamento == null)
                                                Body_InvoiceBody_DatiPagamento = new InvoiceBody_DatiPagamento();

                                            if (Body_DatiPagamento_ListDettaglio == null)
                                                Body_DatiPagamento_ListDettaglio = new List<DatiPagamento_Dettaglio>();

                                            if (RateData.Rows.Count == 1)
                                            {
                                                Body_InvoiceBody_DatiPagamento.CondizionePagamento = "TP02"; //di base sempre pagamento completo
                                            }
                                            else if (RateData.Rows.Count > 1)
                                            {
                                                Body_InvoiceBody_DatiPagamento.CondizionePagamento = "TP01"; //TP01 sempre rateale se piu rate
                                            }

                                            foreach (DataRow pagRow in RateData.Rows)
                                            {
                                                if (Body_DatiPagamento_Dettaglio == null)
                                                    Body_DatiPagamento_Dettaglio = new DatiPagamento_Dettaglio();

                                                Body_DatiPagamento_Dettaglio.Beneficiario = null; //opzional
                                                // ModalitaPagamento defaults to "????" when null.
                                                Body_DatiPagamento_Dettaglio.ModalitaPagamento = (pagRow["ModalitaPagamento"] == DBNull.Value) ? "????" : (string)pagRow["ModalitaPagamento"];
                                                Body_DatiPagamento_Dettaglio.DatiRiferimentoTerminiPagamento = null; //opzional
                                                Body_DatiPagamento_Dettaglio.GiorniTerminiPagamento = null; //opzional
                                                if (Body_InvoiceBody_DatiPagamento.CondizionePagamento == "TP01")
                                                {
                                                    Body_DatiPagamento_Dettaglio.DataScadenzaPagamento = Convert.ToDateTime(pagRow["DataRata"]).ToString("yyyy-MM-dd");
                                                }
                                                else
                                                {
                                                    Body_DatiPagamento_Dettaglio.DataScadenzaPagamento = null;
                                                }
                                                Body_DatiPagamento_Dettaglio.ImportoPagamento = (pagRow["ImportoRata"] == DBNull.Value) ? 0 : Convert.ToDecimal(pagRow["ImportoRata"]);
                                                Body_DatiPagamento_Dettaglio.CodUfficioPostale = null; //opzioanl
                                                Body_DatiPagamento_Dettaglio.CognomeQuietanzante = null; //opzioanl
                                                Body_DatiPagamento_Dettaglio.NomeQuietanzante = null; //opzioanl
                                                Body_DatiPagamento_Dettaglio.CFQuietanzante = null; //opzioanl
                                                Body_DatiPagamento_Dettaglio.TitoloQuietanzante = null; //opzioanl
                                                                                                        //il nome della banca può contenere richiami ABI/CAB/IBAN e ciò provocherebbe rifiuti in ricezione
                                                Body_DatiPagamento_Dettaglio.IstitutoFinanziario = (row["IstitutoFinanziario"] == DBNull.Value || row["IstitutoFinanziario"].ToString().Length == 0) ? null : Convert.ToString(row["IstitutoFinanziario"].ToString().Substring(Math.Max(0, row["IstitutoFinanziario"].ToString().Length - 80)));
                                                Body_DatiPagamento_Dettaglio.IBAN = (row["IBAN"] == DBNull.Value || row["IBAN"].ToString().Length == 0) ? null : Convert.ToString(row["IBAN"].ToString().Substring(Math.Max(0, row["IBAN"].ToString().Length - 34)));
                                                if (Body_DatiPagamento_Dettaglio.IBAN != null) //pulizia di eventuali spazi o altro
                                                {
                                                    // Split with a null separator splits on whitespace
                                                    // and RemoveEmptyEntries drops the empty pieces, so
                                                    // joining them removes every space: "AB12 3456"
                                                    // becomes "AB123456".
                                                    Body_DatiPagamento_Dettaglio.IBAN = string.Join("", Body_DatiPagamento_Dettaglio.IBAN.Split(default(string[]), StringSplitOptions.RemoveEmptyEntries));
                                                }
                                                Body_DatiPagamento_Dettaglio.ABI = (row["ABI"] == DBNull.Value || row["ABI"].ToString().Length == 0) ? null : Convert.ToString(row["ABI"].ToString().Substring(Math.Max(0, row["ABI"].ToString().Length - 5)));
                                                Body_DatiPagamento_Dettaglio.CAB = (row["CAB"] == DBNull.Value || row["CAB"].ToString().Length == 0) ? null : Convert.ToString(row["CAB"].ToString().Substring(Math.Max(0, row["CAB"].ToString().Length - 5)));
                                                Body_DatiPagamento_Dettaglio.BIC = null; //opzioanl
                                                Body_DatiPagamento_Dettaglio.ScontoPagamentoAnticipato = null; //opzional
                                                Body_DatiPagamento_Dettaglio.DataLimitePagamentoAnticipato = null; //opzional // format YYYY-MM-DDTHH:mm:ss.sssZ
                                                Body_DatiPagamento_Dettaglio.PenalitaPagamentiRitardati = null; //opzional
                                                Body_DatiPagamento_Dettaglio.DataDecorrenzaPenale = null; //opzional // format YYYY-MM-DDTHH:mm:ss.sssZ
                                                Body_DatiPagamento_Dettaglio.CodicePagamento = null; //opzional
                                                Body_DatiPagamento_ListDettaglio.Add(Body_DatiPagamento_Dettaglio);
                                                Body_DatiPagamento_Dettaglio = null;
                                            }
                                        }
                                        RateData.Dispose();

                                        // Even without rate rows a payment block is attached to
                                        // the body, with no condition set and no new detail
                                        // entries.
                                        if (Body_InvoiceBody_DatiPagamento == null)
                                            Body_InvoiceBody_DatiPagamento = new InvoiceBody_DatiPagamento();

                                        //composizione who is pagamenti
                                        //il nodo di pagamento di dPag <-> dGen è unico e non un blocco
                                        Body_InvoiceBody_DatiPagamento.Pagamento_Dettaglio = Body_DatiPagamento_ListDettaglio;
                                        FatturaElettronicaBody.Body_DatiPagamento = Body_InvoiceBody_DatiPagamento;

                                        // Marks the payment block as done for the rest of this
                                        // document's rows.
                                        ApriTotaliEPagamenti = true;
                                        #endregion
                                    }
                                }
                                #endregion

                                FatturaElettronicaBody.Body_Allegati = null; //non implementato 
                                #endregion

                                #region CORPO FATTURA PER TESTATA
                                // Envelope branch: on the first row of each document the
                                // transmission, seller and buyer blocks are attached to
                                // FatturaElettronica, which was set to null when the previous
                                // document was sent.
                                if (IDInvoiceTEST != (int)row["MVSERIAL"])
                                {
                                    if (FatturaElettronica == null)
                                        FatturaElettronica = new Invoices();

                                    FatturaElettronica.DatiTrasmissione = Invoice_DatiTrasmissione;
                                    FatturaElettronica.CedentePrestatore = Invoice_CedentePrestatore;
                                    FatturaElettronica.RappresentanteFiscale = null; //opzional
                                    FatturaElettronica.CessionarioCommittente = Invoice_CessionarioCommittente;
                                    FatturaElettronica.TerzoIntermediarioOSoggettoEmittente = null; //opzional
                                }
                                #endregion

                                // Remembers this row's serial and line, so that the next row can
                                // tell a new line or a new document.
                                IDInvoiceTEST = (int)row["MVSERIAL"]; //test
                                IDInvoiceROWS = (int)row["CPROWNUM"]; //rows
                                tableIVATemp = null;
                                preTotale = 0;
                            }

                            #region ultimo documento fisso lasciato aperto per attendere controllo IVA
                            // The last document has no following serial to trigger its send, so it
                            // is sent here. Unlike the in-loop send, this one posts with the admin
                            // token and writes no progress line.
                            if ((FatturaElettronica != null) && (FatturaElettronicaBody != null))
                            {
                                if (listInvoiceID == null)
                                    listInvoiceID = new List<long>();

                                listInvoiceID.Add(IDInvoiceTEST);

                                string TMP_Json = _ParserDb.FatturaElettronica_ToJSON(FatturaElettronica, FatturaElettronicaBody, listInvoiceID);
                                if (TMP_Json.Length > 0)
                                {
                                    //salvo su uno storico il documento da trasmettere, utile per debug
                                    WFileManager.SaveJsonFile(TMP_Json, "FE" + IDInvoiceTEST.ToString() + "_", false);

                                    //CHIAMATA SERVIZIO PER INVIO FATTURE-Fine
                                    Uri = _objNetData._mainUri + "E-Billing/info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda;
                                    objRep = _objNetData.CallAPI_SendData(TMP_Json, Uri, _objNetData._adminToken, "", "admin-token", "POST", false);
                                    if (objRep[2] == "OK")
                                    {
                                        if (newStateItem == null)
                                            newStateItem = new objINVOICE();

                                        newStateItem.InvoiceID = IDInvoiceTEST;
                                        newStateItem.JsonInvoice = TMP_Json;
                                        newStateItem.InvoiceState = "3"; //inviato su SDI

                                        _ParserDb.listInvoiceTOUpdate.Add(newStateItem);
                                        newStateItem = null;
                                    }
                                    else if (objRep[2] == "Forbidden")
                                    {
                                        if (newStateItem == null)
                                            newStateItem = new objINVOICE();

                                        newStateItem.InvoiceID = IDInvoiceTEST;
                                        newStateItem.JsonInvoice = TMP_Json;
                                        newStateItem.InvoiceState = "116"; //ERRORE VERIFICA LICENZA

                                        _ParserDb.listInvoiceTOUpdate.Add(newStateItem);
                                        newStateItem = null;
                                    }
                                    objRep.Clear();
                                }
                            }
                            #endregion
                        #endregion

                        }

                    }
                    #endregion

                    Log.Write(null, false, false, "FINE esportazione documenti.", "< EXPORT DOC >");
                }
                #endregion

                // RateData and DDTData are disposed inside the loop; the tables disposed here are
                // the last ones queried.
                InvoiceData.Dispose();
                CompanyData.Dispose();
                VettoriData.Dispose();
                IVAData.Dispose();

                //scrivo nelle colonne di stato data e risposta
                if (_ParserDb.listInvoiceTOUpdate.Count > 0)
                {
                    // All recorded results, states 3 and 116 alike, are written in one call that
                    // passes 3 as its second argument.
                    _ParserDb.UpdateStateInvoices(_ParserDb.listInvoiceTOUpdate, 3);
                }

                // True even when nothing was pending or some sends got no OK or Forbidden reply;
                // only an exception gives false.
                return true;
            }
            catch (Exception ex)
            {
                // An exception ends the rest of the run, and results gathered so far are not
                // written, because UpdateStateInvoices is not reached.
                Log.Write(ex, false, true, "ERRORE: (Invoice_Procedure) ", "< SYNCRO ERRORE >");

                return false;
            }
        }

        #endregion

        #region BUTTON
        /// <summary>
        /// Runs the export by hand, outside the timers and without setting any running flag; the
        /// result is ignored.
        /// </summary>
        private void btnExtractFE_Click(object sender, EventArgs e)
        {
            Invoice_Procedure(true);

        }

        /// <summary>
        /// Shows the stored bookmark itself and then asks for states; unlike the timer path, the
        /// value returned by AskStateInvoice_OUT is not shown.
        /// </summary>
        private void btnAskState_Click(object sender, EventArgs e)
        {
            var nextTimeId = _ParserDb.GetNextTimeID("");
            lblNextTimeId.Text = nextTimeId;
            AskStateInvoice_OUT((nextTimeId.Length > 0) ? nextTimeId : "0");
        }

        #endregion
    }
}
