/*
 * Runs a borderless tray form that sends local records and calendar events to a web API on timers,
 * and pulls web events and new registrations back. The constructor validates settings and starts a
 * one-second INI poll. The Load handler starts a connection-retry timer; on success it sets the
 * intervals and calls StartTimerSystem, which arms the anagraphics timer and, unless MOD_OFFICE is
 * "T", the events timer. Each tick raises a running flag that the INI poll checks before acting,
 * and the anagraphics tick pauses the events timer until it finishes. Each upload procedure
 * fetches rows through _ParserDb, asks GetResultRequest for clearance, sends each row, collects
 * the accepted rows and hands them back to _ParserDb with the pass timestamp.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using IniParser;
using PRIMOSync_WebCalendar.Utils;
using PRIMOGetWeb.Utils.Controls;
using PRIMOSync_WebCalendar.DBManager;
using System.IO;
using System.Timers;
using PRIMOSync_WebCalendar.Utils.Lib;
using System.Drawing;
using PRIMOGetWeb;
using System.Security.Policy;
using System.Data;
using PRIMOGetWeb.Setting;
using PRIMOGetWeb.SettingsIni;
using Newtonsoft.Json;
using System.Drawing.Text;
using System.Security.Principal;




namespace PRIMOSync_WebCalendar
{
    /// <summary>
    /// This is the main class.
    /// </summary>
    public partial class FrmSyncWebCalendar : System.Windows.Forms.Form
    {
        /// <summary>
        /// Static Windows Forms timers, so their Tick handlers run on the UI thread and every
        /// instance of the form shares them. _SyncroIni polls the INI file, _SyncroTimer drives the
        /// anagraphics pass, _SyncroEventsTimer drives the events pass, and _SyncroInizialize
        /// retries the database connection.
        /// </summary>
        public static System.Windows.Forms.Timer _SyncroIni = new System.Windows.Forms.Timer();
        public static System.Windows.Forms.Timer _SyncroTimer = new System.Windows.Forms.Timer();
        public static System.Windows.Forms.Timer _SyncroEventsTimer = new System.Windows.Forms.Timer();
        public static System.Windows.Forms.Timer _SyncroInizialize = new System.Windows.Forms.Timer();
        /// <summary>
        /// Shows the balloon notices used for access-denied, many-records and connection-failure
        /// messages; it is created in the constructor right after InitializeComponent.
        /// </summary>
        public MinimizeToTray iconTray;
        public NotifyIcon systemTrayIcon = new NotifyIcon();
        /// <summary>
        /// Shared by every procedure below: each procedure clears the matching list*TOUpdate
        /// collection at its start, adds the rows the server accepted, and passes that list back to
        /// _ParserDb at the end.
        /// </summary>
        PrimoParser _ParserDb = new PrimoParser();
        /// <summary>
        /// Only its Start method is used, by the connection-retry tick; a false result counts as
        /// one failed attempt.
        /// </summary>
        PrimoDB _objDb = new PrimoDB();

        /// <summary>
        /// Anagraphics interval in seconds; the timers multiply it by 1000, so 3600 gives 3,600,000
        /// ms, one hour. It is replaced by PrimoParser.TimerSyncro when that value is positive, and
        /// by the settings panel.
        /// </summary>
        public static int _TimerSyncroAnag = 3600;
        /// <summary>
        /// Events interval in seconds, so 60 gives a 60,000 ms timer. It is overridden by
        /// PrimoParser.TimerSyncroEvents when that value is positive, and by the settings panel.
        /// </summary>
        public static int _TimerSyncroEvents = 60;
        /// <summary>
        /// True until the first anagraphics tick completes. While true, the first tick fires after
        /// 1 second and skips the NextSyncDateTime check. The tick's finally clears it and switches
        /// the timer to the full interval.
        /// </summary>
        public static bool isFirstTime = true;
        /// <summary>
        /// Cleared by the first events tick, which then resets the events interval to
        /// _TimerSyncroEvents seconds.
        /// </summary>
        public static bool isFirstTimeEvents = true;
        /// <summary>
        /// Set while the events tick is sending or receiving events, and cleared in its finally.
        /// The anagraphics tick returns at once while it is set.
        /// </summary>
        public static bool isWorkEvents = false;
        /// <summary>
        /// EventsExport_Procedure flips this on every successful call: true exports local events to
        /// the web, and false imports from the web. Consecutive calls therefore alternate between
        /// the two directions.
        /// </summary>
        public static bool isLocalToWeb = true;
        /// <summary>
        /// Text timestamp before which web events are not imported again. An empty string means an
        /// import is due on the next import pass.
        /// </summary>
        public static string NextSync_FromWeb = "";
        /// <summary>
        /// Last bill-history JSON built in this process. BillHistory_Procedure skips the PUT when
        /// the new JSON is identical to it.
        /// </summary>
        public static string PrevJsonWithBillInfo = "";

        /// <summary>
        /// Raised for the duration of each timer pass. CheckIni_Tick reads them and does not act on
        /// the INI file while either one is true.
        /// </summary>
        public static bool isRunningMain = false;
        public static bool isRunningEvents = false;
        /// <summary>
        /// Becomes true once InizializeNetManager succeeds. Until then, every entry point that
        /// needs the network retries the initialisation.
        /// </summary>
        public bool IsInizializeNetUrl = false;

        ObjectJson _objJsonData = new ObjectJson();
        NetDataManager _objNetData = new NetDataManager();
        Operatori _clsOperatori = new Operatori();

        /// <summary>
        /// Public settings manager instance; CheckIni_Tick builds its own IniSettingsManager on
        /// each tick instead of using this one.
        /// </summary>
        public IniSettingsManager IniManager = new IniSettingsManager();

        /// <summary>
        /// Holds the text of the most recent access-denied message box before it is shown.
        /// </summary>
        string _mexB = "";

        /// <summary>
        /// Time of the last real call in GetResultRequest, shared by all procedures. It starts 65
        /// minutes in the past so that the first check passes the 60-minute gate: (Now-65)+60 =
        /// Now-5, which is not later than Now.
        /// </summary>
        public static DateTime LastHourKnock = DateTime.Now.AddMinutes(-65);

        /// <summary>
        /// Builds the UI, starts minimized in the tray, attaches the Italian tooltips, and aborts
        /// the process if the configuration cannot be read. Otherwise it starts the INI poll;
        /// database work waits for the Load event.
        /// </summary>
        public FrmSyncWebCalendar()
        {
            InitializeComponent();

            iconTray = new MinimizeToTray(this);
            this.WindowState = System.Windows.Forms.FormWindowState.Minimized;
            // Stores the starting state so that OnClientSizeChanged reacts only to later minimise
            // or restore changes.
            mLastState = this.WindowState;

            _ToolTipButton.SetToolTip(this.picExpandMenu, "Espandi");
            _ToolTipButton.SetToolTip(this.picAzienda, "Aggiorna dati Azienda");
            _ToolTipButton.SetToolTip(this.picOperatori, "Aggiorna dati Operatori");
            _ToolTipButton.SetToolTip(this.picRisorse, "Aggiorna dati Risorse");
            _ToolTipButton.SetToolTip(this.picTrattamenti, "Aggiorna dati Trattamenti");
            _ToolTipButton.SetToolTip(this.picClienti, "Aggiorna dati Clienti");
            _ToolTipButton.SetToolTip(this.picEventi, "Aggiorna Eventi Calendario Attività");
            _ToolTipButton.SetToolTip(this.btnSyncro, "Aggiornamento completo manuale");
            _ToolTipButton.SetToolTip(this.picLogFile, "Visualizza il file di LOG del giorno");

            // A false result shows the error box and ends the process with exit code 0, so ReadIni
            // and the Load handler never run.
            if (Configuration.ReadSettings() == false)
            {
                MessageBox.Show("ATTENZIONE! Errore sul file di configurazione!" + Environment.NewLine + "GetWeb verrà chiuso e non avverrà la sincronizzazione con l'agenda web!" + Environment.NewLine + "Contattare supporto Syvivan.",
                                       "Errore",
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Error);
                Environment.Exit(0);
            }

            // Starts only the INI poll here; synchronisation timers start later from the
            // connection tick.
            ReadIni();
        }

        #region Override

        /// <summary>
        /// Windows Forms raises no dedicated window-state event, so this override compares
        /// WindowState with the last recorded value on every client resize. It calls
        /// OnWindowStateChanged only when the state actually differs, then lets the base class
        /// raise ClientSizeChanged.
        /// </summary>
        protected override void OnClientSizeChanged(EventArgs e)
        {
            if (WindowState != mLastState)
            {
                mLastState = WindowState;
                OnWindowStateChanged(e);
            }

            base.OnClientSizeChanged(e);
        }
        #endregion
        #region Other

        /// <summary>
        /// Hook called by OnClientSizeChanged after a window-state change; its body is empty, so
        /// state changes currently have no effect of their own.
        /// </summary>
        protected void OnWindowStateChanged(EventArgs e)
        {

        }
        #endregion

        /// <summary>
        /// Arms the one-second INI poll. The handler is removed before being added, so repeated
        /// calls leave exactly one CheckIni_Tick subscription instead of stacking duplicates.
        /// </summary>
        private void ReadIni()
        {
            _SyncroIni.Stop();
            _SyncroIni.Tick -= new EventHandler(CheckIni_Tick);
            _SyncroIni.Tick += new EventHandler(CheckIni_Tick);
            _SyncroIni.Interval = 1000;
            _SyncroIni.Enabled = true;
            _SyncroIni.Start();
        }


        /// <summary>
        /// Once a second, reads the external INI commands, but only when neither timer pass is
        /// running. A null read stops everything and exits. A valid read goes to CheckPriority,
        /// which may close the application.
        /// </summary>
        private void CheckIni_Tick(object sender, EventArgs e)
        {
            // Stops the timer during the work so that a slow INI read or a message box cannot
            // cause overlapping ticks; the last line restarts it.
            _SyncroIni.Stop();

            // Uses the non-short-circuit & on two bools, so both flags are read; the result is the
            // same as with &&. The INI is examined only between passes.
            if (isRunningMain == false & isRunningEvents == false)
            {
                IniSettingsUtils.ParSyncro parSyncro = new IniSettingsManager().IniReader();

                // A null result is treated as a broken configuration file.
                if (parSyncro != null)
                {
                    CheckPriority(parSyncro);
                }
                else
                {
                    // Disables the poll and stops both sync timers before showing the modal box,
                    // so no tick runs while the user reads the error; the process then exits.
                    _SyncroIni.Enabled = false;

                    _SyncroTimer.Stop();
                    _SyncroEventsTimer.Stop();

                    MessageBox.Show("ATTENZIONE! Errore sul file di configurazione!" + Environment.NewLine + "GetWeb verrà chiuso e non avverrà la sincronizzazione con l'agenda web!" + Environment.NewLine + "Contattare supporto Syvivan.",
                                    "Errore",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error);
                    Environment.Exit(0);
                }
            }

            // Rearms the poll after each check, including ticks skipped because a pass was
            // running. It is not reached when CheckPriority or the null branch ends the process.
            _SyncroIni.Start();
        }


        /// <summary>
        /// Arms the anagraphics timer and, outside office mode "T", the events timer. pFirstTime
        /// selects a 1-second first delay instead of the full interval. The network manager is
        /// initialised first if that has not yet succeeded.
        /// </summary>
        public void StartTimerSystem(bool pFirstTime)
        {
            if (!IsInizializeNetUrl)
            {
                IsInizializeNetUrl = _objNetData.InizializeNetManager();
            }

            // StartTimerAnag
            _SyncroTimer.Stop();
            // With pFirstTime true the first tick comes after 1000 ms. Otherwise, for example with
            // 3600 seconds, it waits 3,600,000 ms.
            _SyncroTimer.Interval = pFirstTime == true ? 1000 : _TimerSyncroAnag * 1000; //*1000=Secondi  Attendo il primo passaggio
            _SyncroTimer.Tick += new EventHandler(SyncroTimer_Tick);
            _SyncroTimer.Enabled = true;
            _SyncroTimer.Start();


            // Office mode "T" has no calendar events, so the events timer is never armed and
            // SyncroTimerEvents_Tick never runs.
            if (PrimoParser.MOD_OFFICE != "T")
            {
                // StartTimerEvents
                _SyncroEventsTimer.Stop();
                // For example, 60 seconds gives 60,000 ms. There is no shortened first delay for
                // events, unlike the anagraphics timer.
                _SyncroEventsTimer.Interval = _TimerSyncroEvents * 1000; //*1000=Secondi
                _SyncroEventsTimer.Tick += new EventHandler(SyncroTimerEvents_Tick);
                _SyncroEventsTimer.Enabled = true;
                _SyncroEventsTimer.Start();
            }
        }

        /// <summary>
        /// Called from the Load handler. Fires the first connection attempt after 1 second; each
        /// failed attempt in the tick rearms it at the same interval.
        /// </summary>
        public void StartInizializeTimer()
        {
            _SyncroInizialize.Stop();
            _SyncroInizialize.Interval = 1000;
            _SyncroInizialize.Tick += new EventHandler(SyncroInizializeTimer_Tick);
            _SyncroInizialize.Enabled = true;
            _SyncroInizialize.Start();
        }


        /// <summary>
        /// Tries to open the database, with up to a few one-second retries. On success it shows the
        /// connection and environment details, adopts the configured intervals and starts the sync
        /// timers; on repeated failure it stops trying silently.
        /// </summary>
        public void SyncroInizializeTimer_Tick(object sender, EventArgs e)
        {
            try
            {
                _SyncroInizialize.Stop();
                // Attempts continue while PrimoDB.TentativiConnessione is at most 4. Each failure
                // adds one, and once it passes 4 the else branch gives up and resets it to 0.
                if (PrimoDB.TentativiConnessione <= 4)
                {
                    if (_objDb.Start() == false)
                    {
                        // Counts the failure and rearms this timer for another attempt in 1000 ms.
                        PrimoDB.TentativiConnessione += 1;
                        _SyncroInizialize.Interval = 1000;
                        _SyncroInizialize.Enabled = true;
                        _SyncroInizialize.Start();
                    }
                    else
                    {
                        _SyncroInizialize.Enabled = false;
                        _SyncroInizialize.Stop();
                        // Resets the shared counter so that a later call to StartInizializeTimer
                        // gets the full number of attempts again.
                        PrimoDB.TentativiConnessione = 0;

                        Log.Write(null, true, false, "Connessione Effettuata!", "INFO");

                        // The hidden text boxes and the visible labels get the same values; the
                        // labels are what the user sees in panel2.
                        txtConnessione.Text = PrimoDB.myParGenConfig;
                        lblParamConfig.Text = PrimoDB.OnlyRootParGen;
                        string _envStr = ConfigLibrary.IsDebugRelease ? "DEBUG Mode" : "RELEASE Mode";
                        txtEnv_Url.Text = _envStr + " ------ " + ConfigLibrary.PUBLIC_ENV;
                        lblEnv_Url.Text = _envStr + " ------ " + ConfigLibrary.PUBLIC_ENV;
                        Log.Write(null, true, false, "[ENVIRONMENT: " + _envStr, "INFO");

                        // A zero or negative configured value keeps the current default, for
                        // example 3600 seconds for anagraphics and 60 for events.
                        _TimerSyncroAnag = PrimoParser.TimerSyncro > 0 ? PrimoParser.TimerSyncro : _TimerSyncroAnag;
                        _TimerSyncroEvents = PrimoParser.TimerSyncroEvents > 0 ? PrimoParser.TimerSyncroEvents : _TimerSyncroEvents;

                        // Mirrors the effective intervals into the settings panel, so opening it
                        // shows the values in use.
                        txtTimerAnag.Text = _TimerSyncroAnag.ToString();
                        txtTimerEvents.Text = _TimerSyncroEvents.ToString();

                        // isFirstTime is still true after the first successful connection, so the
                        // anagraphics pass starts after 1 second.
                        StartTimerSystem(isFirstTime);
                    }
                }
                else
                {
                    // Gives up after the retries: the timer stays disabled and no sync timer is
                    // started, so nothing is synchronised until the process restarts.
                    _SyncroInizialize.Enabled = false;
                    _SyncroInizialize.Stop();
                    PrimoDB.TentativiConnessione = 0;
                }
            }
            catch (Exception ex)
            {
                // Any exception from Start or the UI updates is logged twice, once for the
                // technical log and once as a user-level message, and shown in a 10-second
                // balloon. The init timer is left stopped.
                Log.Write(ex, false, true, "ERRORE: (SyncroInizializeTimer) ", "ERRORE");
                Log.Write(ex, true, true, "Non è stato possibile leggere le informazioni di accesso!", "ERRORE");
                iconTray.DisplayBalloon("Non è stato possibile leggere le informazioni di accesso!" + Environment.NewLine + "Contattare il Supporto Tecnico.", "ATTENZIONE", 10000);
            }

        }

        /// <summary>
        /// Anagraphics pass. Outside office mode it uploads company info, operators, resources,
        /// treatments and customers, plus bill history on a slower cadence. In office mode "T" it
        /// uploads companies and imports new contacts. The finally block always rearms the timer
        /// and the events timer.
        /// </summary>
        public void SyncroTimer_Tick(object sender, EventArgs e)
        {
            // Stopped for the whole pass, so a pass longer than the interval cannot start a second
            // overlapping tick; the finally block restarts it.
            _SyncroTimer.Stop();
            // Returns before the try block when an events pass holds isWorkEvents.
            if (isWorkEvents) return;

            // Pauses the events timer so the events pass cannot interleave with this one; it is
            // restarted in the finally block.
            if (PrimoParser.MOD_OFFICE != "T")
            { _SyncroEventsTimer.Stop(); }

            // Write Log + Exit
            Exception lEx = null;
            bool _resCheck = true;
            string _oper = "";
            if (PrimoParser.MOD_OFFICE != "T")
            {
                // When this check returns true, the process sends bill history once and exits.
                // Exit happens before the try block, so the finally block does not run.
                if ((Program.ControlMainProcessExecuteProcedure(false) == true))
                {
                    _resCheck = BillHistory_Procedure();
                    System.Environment.Exit(0);
                }
            }


            try
            {
                // Read by CheckIni_Tick; it is cleared in the finally block whatever the outcome.
                isRunningMain = true;

                if (!IsInizializeNetUrl)
                {
                    IsInizializeNetUrl = _objNetData.InizializeNetManager();
                }

                // Runs only when the interval has elapsed since the last scheduled pass, or on the
                // very first pass regardless of the times.
                if ((Program.CurrentSyncDateTime >= Program.NextSyncDateTime) || (isFirstTime))
                {
                    // For example, CurrentSyncDateTime 10:00 with a 3600-second interval moves the
                    // next pass to 11:00.
                    Program.NextSyncDateTime = Program.CurrentSyncDateTime.AddSeconds(_TimerSyncroAnag);
                    PrimoParser primoPar = new PrimoParser();

                    // The procedures run in a fixed order. _resCheck and _oper are overwritten
                    // after each one, so the log line below reflects only the last procedure that
                    // ran.
                    if (PrimoParser.MOD_OFFICE != "T")
                    {
                        _resCheck = CompanyAddInfo_Procedure();
                        _oper = _resCheck == false ? "CompanyAddInfo" : "";
                        _resCheck = Operatori_Procedure(true);
                        _oper = _resCheck == false ? "Operatori" : "";
                        _resCheck = Risorse_Procedure(true);
                        _oper = _resCheck == false ? "Risorse" : "";
                        _resCheck = Trattamenti_Procedure(true);
                        _oper = _resCheck == false ? "Trattamenti" : "";
                        _resCheck = Clienti_Procedure(true);
                        _oper = _resCheck == false ? "Clienti" : "";


                        // Bill history runs on the first pass (counter 0), then whenever the
                        // counter has reached 180. Trace: pass 1 runs it and leaves the counter at
                        // 1; passes 2 to 180 raise it to 180; pass 181 runs it again. That is one
                        // run every 180 anagraphics passes.
                        if ((Program.CountExecuteBillHistory == 0) || (Program.CountExecuteBillHistory >= 180))
                        {
                            _resCheck = BillHistory_Procedure();
                            _oper = _resCheck == false ? "Fatturato/incassato" : "";
                            Program.CountExecuteBillHistory = 0;
                        }

                        // Incremented on every eligible pass; the cast to byte is safe because the
                        // counter is reset once it reaches 180, well below 255.
                        Program.CountExecuteBillHistory = (byte)(Program.CountExecuteBillHistory + 1);
                    }
                    else
                    {
                        // Office mode: uploads company records first, then imports and
                        // acknowledges web registrations.
                        _resCheck = CompanyOffice_Procedure(true);
                        _oper = _resCheck == false ? "Aziende (PRIMO Ufficio)" : "";
                        _resCheck = CompanyOffice_RegistrationNewContacts();
                        _oper = _resCheck == false ? "Nuovi Contatti (PRIMO Ufficio)" : "";
                    }

                    // lEx is still null here, so this writes an INFO line naming the last failed
                    // step, with no exception.
                    if (_resCheck == false)
                    {
                        Log.Write(lEx, false, false, "Nessuna Sincronizzazione delle Anagrafiche eseguita (" + _oper + ")", "INFO");
                    }
                }

                // Returning from inside try still runs the finally block, which rearms both
                // timers.
                return;
            }
            catch (Exception exept)
            {
                lEx = exept;
                Log.Write(lEx, true, true, "ERRORE esecuzione Sincronizzazione (Anagrafiche)" + (_oper != "" ? "(" + _oper + ")" : ""), "ERRORE");
                // The error is logged with the failed step, then rethrown. The finally block still
                // runs first, so the timers are rearmed before the exception leaves the Tick
                // handler.
                throw;
            }
            finally
            {
                // Records when this pass ended; the NextSyncDateTime check above compares against
                // it on the next tick.
                Program.CurrentSyncDateTime = DateTime.Now;
                if (isFirstTime == true)
                {
                    isFirstTime = false;
                    // After the short 1-second first delay, switches to the full interval, for
                    // example 3600 × 1000 ms.
                    _SyncroTimer.Interval = _TimerSyncroAnag * 1000; //*1000=Secondi
                }
                _SyncroTimer.Enabled = true;
                _SyncroTimer.Start();
                isRunningMain = false;

                if (PrimoParser.MOD_OFFICE != "T")
                {
                    // Resumes the events timer that was paused at the start of this pass.
                    _SyncroEventsTimer.Start();
                }
            }

        }


        #region Eventi

        /// <summary>
        /// Events pass. When due, it checks access through GetResultRequest, then calls
        /// EventsExport_Procedure, which alternates between export and import. A 401 result closes
        /// the application. The finally block rearms the timer outside office mode.
        /// </summary>
        public void SyncroTimerEvents_Tick(object sender, EventArgs e)
        {
            _SyncroEventsTimer.Stop();

            // Write Log + Exit
            Exception lEx = null;
            List<string> _resultOperation = new List<string>();

            try
            {
                isRunningEvents = true;

                // The first comparison depends on the initial Program values. After each pass,
                // CurrentSyncDateTimeEvents is set in the finally block and NextSyncDateTimeEvents
                // below.
                if (Program.CurrentSyncDateTimeEvents >= Program.NextSyncDateTimeEvents)
                {
                    // Blocks the anagraphics tick from starting while events are in progress; the
                    // finally block clears it.
                    isWorkEvents = true;
                    // Element 0 is a numeric status string, or "0" when the hourly gate skipped
                    // the call; element 1, when present, is the server message.
                    _resultOperation = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda);

                    // Any answer other than 401, including 500 or 404, still lets the export run;
                    // only an explicit 401 stops it.
                    if (_resultOperation[0] != "401")
                    {
                        // A non-zero code comes from a real call, so element 1 exists and is
                        // logged as an ALERT before continuing.
                        if (_resultOperation[0].ToString() != "0")
                        {
                            Log.Write(lEx, false, false, "(Result: " + _resultOperation[0].ToString() + "-" + _resultOperation[1].ToString() + ")", "ALERT");
                        }

                        // Send Events
                        Program.NextSyncDateTimeEvents = Program.CurrentSyncDateTimeEvents.AddSeconds(_TimerSyncroEvents);
                        // Points a new parser at the temporary database file before the events
                        // procedure reads from it.
                        PrimoParser primoParEvs = new PrimoParser();
                        primoParEvs.ConnectStringTemp(PrimoParser.nomeFileDatabaseTemp);

                        // A false result means EventsExport_Procedure caught an exception; only an
                        // INFO line is written.
                        if (EventsExport_Procedure(true) == false)
                        {
                            Log.Write(lEx, false, false, "Nessuna Sincronizzazione degli Eventi eseguita", "INFO");
                        }
                    }
                    else
                    {
                        if (_resultOperation[0] == "401")
                        {
                            // Denied access is reported three ways: a balloon, the on-form log
                            // text and the log file. A modal box follows, then the process exits.
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation[0].ToString() + "-" + _resultOperation[1].ToString() + ")", "ALERT");
                            _mexB = "ATTENZIONE! Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            // Exits inside try; the finally block below does not run because the
                            // process ends.
                            System.Environment.Exit(0);
                        }
                    }
                }
                return;
            }
            catch (Exception exept)
            {
                lEx = exept;
                Log.Write(lEx, true, true, "ERRORE esecuzione Sincronizzazione (Eventi)", "ERRORE");
                throw;
            }
            finally
            {
                // Records the end of this pass; the next tick compares it with
                // NextSyncDateTimeEvents.
                Program.CurrentSyncDateTimeEvents = DateTime.Now;

                // In office mode "T" this timer was never armed, so it is not restarted here.
                if (PrimoParser.MOD_OFFICE != "T")
                { 
                    if (isFirstTimeEvents == true)
                    {
                        isFirstTimeEvents = false;
                        // No shortened first interval exists for events, so this only reapplies
                        // _TimerSyncroEvents × 1000 ms, which picks up any value saved in the
                        // settings panel.
                        _SyncroEventsTimer.Interval = _TimerSyncroEvents * 1000; //*1000=Secondi
                    }

                    _SyncroEventsTimer.Start();
                    isWorkEvents = false;
                }
                // Cleared last, so CheckIni_Tick may act on the INI file from its next tick.
                isRunningEvents = false;
            }

        }

        #endregion
        /// <summary>
        /// Starts a drag of the borderless form from the title panel, remembering where inside the
        /// panel the mouse was pressed.
        /// </summary>
        private void panel1_MouseDown(object sender, MouseEventArgs e)
        {
            _dragging = true;
            _start_point = new Point(e.X, e.Y);
        }

        private void panel1_MouseUp(object sender, MouseEventArgs e)
        {
            _dragging = false;
        }

        /// <summary>
        /// panel1 is docked at the form's top-left, so its mouse coordinates equal form coordinates
        /// and PointToScreen on the form maps them to the screen. The form is placed so the grab
        /// point stays under the cursor. Example: grabbed at (40,10), cursor at screen (500,300),
        /// form moves to (460,290).
        /// </summary>
        private void panel1_MouseMove(object sender, MouseEventArgs e)
        {
            if (_dragging)
            {
                Point p = PointToScreen(e.Location);
                this.Location = new Point(p.X - this._start_point.X, p.Y - this._start_point.Y);
            }
        }

        /// <summary>
        /// Expands the side menu to 162 px so the labels beside the icons show. The separator lines
        /// follow the panel width minus 12, giving 150 px.
        /// </summary>
        private void picExpandMenu_Click(object sender, EventArgs e)
        {
            panelMainMenu.Size = new System.Drawing.Size(162, panelMainMenu.Size.Height);
            lblLineUp.Size = new System.Drawing.Size(panelMainMenu.Size.Width - 12, lblLineUp.Size.Height);
            lblLineDown.Size = lblLineUp.Size;
        }

        /// <summary>
        /// Only reveals the panel; picSaveSettings_Click hides it again after valid values are
        /// saved.
        /// </summary>
        private void timerToolStripMenuItem_Click(object sender, EventArgs e)
        {
            panelSettings.Visible = true;
        }

        private void btnMinimize_Click(object sender, EventArgs e)
        {
            WindowState = FormWindowState.Minimized;
        }

        /// <summary>
        /// Collapses the side menu to its 10-pixel strip, selects the environment, and starts the
        /// database connection attempts.
        /// </summary>
        private void FrmSyncWebCalendar_Load(object sender, EventArgs e)
        {
            panelMainMenu.Size = new System.Drawing.Size(10, panelMainMenu.Size.Height);
            lblLineUp.Size = new System.Drawing.Size(panelMainMenu.Size.Width - 12, lblLineUp.Size.Height);
            lblLineDown.Size = lblLineUp.Size;

            // Must run before StartInizializeTimer, because the connection tick writes PUBLIC_ENV
            // into the labels and the log.
            ConfigLibrary.PUBLIC_ENV = ConfigLibrary.IsDebugRelease ? ConfigLibrary.TEST_ENV : ConfigLibrary.DEPLOY_ENV;
            StartInizializeTimer();
        }

        /// <summary>
        /// Manual full sync. It runs company info, operators, resources, treatments, customers and
        /// events in that order, or only the office company upload in mode "T". Each result is
        /// discarded, so a failing step does not stop the next one.
        /// </summary>
        private void btnSyncro_Click(object sender, EventArgs e)
        {
            if (!IsInizializeNetUrl)
            {
                IsInizializeNetUrl = _objNetData.InizializeNetManager();
            }

            // Empties the shared JSON buffer before the run.
            _objJsonData.JsonData.Clear();

            // The case numbers fix the order. Case 4 (treatments) is written after case 5 but
            // still runs before customers, because the loop counts upward.
            for (int intCount = 1; intCount <= 6; intCount++)
            {
                // In office mode the counter jumps to 7: case 7 runs once, then the increment to 8
                // fails the loop condition, so none of cases 1 to 6 run.
                if (PrimoParser.MOD_OFFICE == "T") { intCount = 7; }
                switch (intCount)
                {
                    // Dati aziendali
                    case 1:
                        _ = CompanyAddInfo_Procedure();
                        break;

                    // Operatori 
                    case 2:
                        _ = Operatori_Procedure(true);
                        break;

                    // Risorse 
                    case 3:
                        _ = Risorse_Procedure(true);
                        break;

                    // Clienti
                    case 5:
                        _ = Clienti_Procedure(true);
                        break;

                    // Trattamenti
                    case 4:
                        _ = Trattamenti_Procedure(true);
                        break;

                    // Eventi
                    case 6:
                        _ = EventsExport_Procedure(true);
                        break;

                    //Office
                    case 7:
                        _ = CompanyOffice_Procedure(true);
                        break;
                }
            }
        }

        /// <summary>
        /// The button and picture-box handlers below each run one procedure with pUpdDb true, so
        /// accepted rows get their sync date written just as in the timed pass. Results are
        /// ignored; failures only appear in the log.
        /// </summary>
        private void btnSyncroOperator_Click(object sender, EventArgs e)
        {
            _ = Operatori_Procedure(true);
        }

        private void picOperatori_Click(object sender, EventArgs e)
        {
            _ = Operatori_Procedure(true);
        }

        private void btnSyncroAddCompanyInfo_Click(object sender, EventArgs e)
        {
            _ = CompanyAddInfo_Procedure();
        }

        private void picAzienda_Click(object sender, EventArgs e)
        {
            _ = CompanyAddInfo_Procedure();
        }

        private void btnSyncroCustomer_Click(object sender, EventArgs e)
        {
            _ = Clienti_Procedure(true);
        }

        private void picClienti_Click(object sender, EventArgs e)
        {
            _ = Clienti_Procedure(true);
        }

        private void btnSyncroRisorse_Click(object sender, EventArgs e)
        {
            _ = Risorse_Procedure(true);
        }

        private void picRisorse_Click(object sender, EventArgs e)
        {
            _ = Risorse_Procedure(true);
        }

        private void btnSyncroTreatment_Click(object sender, EventArgs e)
        {
            _ = Trattamenti_Procedure(true);
        }

        private void picTrattamenti_Click(object sender, EventArgs e)
        {
            _ = Trattamenti_Procedure(true);
        }

        private void btnSyncroEvent_Click(object sender, EventArgs e)
        {
            _ = EventsExport_Procedure(true);
        }

        /// <summary>
        /// Ends the process immediately, without stopping the timers or waiting for a running pass.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            System.Environment.Exit(0);
        }

        /// <summary>
        /// Validates both interval boxes as integers, writes them to the TIMER section of the INI
        /// file, and adopts them in memory. Invalid input leaves the panel open and changes
        /// nothing.
        /// </summary>
        private void picSaveSettings_Click(object sender, EventArgs e)
        {
            // Both values must parse before anything is written. For example, "3600" and "abc"
            // returns here with the panel still visible. A dotted value such as "60.5" also fails
            // int.TryParse, even though the key filter allows one dot.
            if (!int.TryParse(txtTimerAnag.Text, out int _newTimerAnag) || !int.TryParse(txtTimerEvents.Text, out int _newTimerEvents)) return;

            panelSettings.Visible = false;

            // Creo l'istanza della classe IniFileParser
            var parserDate = new FileIniDataParser();

            // Carico il contenuto del file INI
            var parsedDataD = parserDate.ReadFile(ParSyncroConfig.ParPath);

            // Aggiorno i dati in cache
            parsedDataD["TIMER"]["ALL"] = txtTimerAnag.Text.ToString();
            // ALL stores the anagraphics seconds and EVS the events seconds, written as typed.
            parsedDataD["TIMER"]["EVS"] = txtTimerEvents.Text.ToString();

            // Salvo i dati nel file
            parserDate.WriteFile(ParSyncroConfig.ParPath, parsedDataD);

            // Later ticks read these statics when they compute the next due times, and the events
            // finally block reapplies _TimerSyncroEvents to its timer. The anagraphics timer's
            // Interval is not changed here.
            _TimerSyncroEvents = _newTimerEvents;
            _TimerSyncroAnag = _newTimerAnag;
        }

        /// <summary>
        /// KeyPress filter that lets through digits, Backspace and at most one dot. Setting
        /// e.Handled to true discards the key.
        /// </summary>
        public void OnlyNumWithSinglePoint(object sender, KeyPressEventArgs e)
        {
            if (!char.IsDigit(e.KeyChar))
            {
                if (e.KeyChar != (char)ConsoleKey.Backspace)
                {
                    if (e.KeyChar != '.')
                    {
                        e.Handled = true;
                    }
                }
            }
            // sender must be a TextBox; the callers pass the specific box explicitly.
            System.Windows.Forms.TextBox currentTxtBox = (System.Windows.Forms.TextBox)sender;
            // Rejects a second dot: with "12.5" already typed, pressing "." is discarded.
            if (e.KeyChar == '.')
                if (currentTxtBox.Text.Contains("."))
                    e.Handled = true;
        }

        /// <summary>
        /// Passes txtTimerAnag itself rather than sender, so the filter checks that box's current
        /// text.
        /// </summary>
        private void txtTimerAnag_KeyPress(object sender, KeyPressEventArgs e)
        {
            OnlyNumWithSinglePoint(this.txtTimerAnag, e);
        }

        private void txtTimerEvents_KeyPress(object sender, KeyPressEventArgs e)
        {
            OnlyNumWithSinglePoint(this.txtTimerEvents, e);
        }



        #region CompanyAddInfo_Procedure

        /// <summary>
        /// Uploads company details and the planning sections. It runs only when company rows exist
        /// and the access check does not return 401. The sync date is written for planning sections
        /// whose business hours were accepted, and for the company when the division PUT returned
        /// OK. Returns false only when an exception is caught.
        /// </summary>
        public bool CompanyAddInfo_Procedure()
        {
            DataTable dt = new DataTable();
            DataTable dt2 = new DataTable();
            string _jsonData = String.Empty;
            string _uri = String.Empty;
            List<string> _resultOperation = new List<string>();
            List<string> _resultOperation2 = new List<string>();
            Exception lEx = null;
            string _actionSection = "";
            bool inizializeCallCompanyAddInfo = false;

            try
            {
                // One timestamp for the whole run; it is passed to each query and stored as the
                // sync date for accepted rows, so all rows from this pass share it.
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                // Clears leftovers from the previous run, so only planning sections sent in this
                // call are written back.
                _ParserDb.listPlanningTOUpdate.Clear();

                //Legge solo i dati aziendali, se c'è da aggiornare
                dt = _ParserDb.GetDataForJson("ANA_AZIENDE", currentSyncDateTime);

                // With no company rows, nothing is sent, including planning.
                if (dt.Rows.Count > 0)
                {
                    //Interrogo WEB per verificare stato sincro
                    _resultOperation2 = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda + "?custom=addinfo");
                    // Only an explicit 401 blocks the upload; any other code, or the "0" returned
                    // when the hourly gate skips the call, proceeds.
                    if (_resultOperation2[0] != "401")
                    {
                        // Each row becomes a Company object. Double quotes in free text are turned
                        // into apostrophes, and DB NULLs become "" for text or "0" for numeric
                        // flags, so the JSON never carries nulls.
                        foreach (DataRow dr in dt.Rows)
                        {
                            //Serializza i dati relativi all'azienda (ANAFICHE AZIENDA)
                            PRIMOSync_WebCalendar.DBManager.Company _objCompany = new PRIMOSync_WebCalendar.DBManager.Company
                            {
                                C_Code = "",
                                C_Description = (dr["division_name"] == DBNull.Value) ? "" : ((string)dr["division_name"]).Replace(@"""", "'"),
                                C_Address = (dr["division_addr"] == DBNull.Value) ? "" : ((string)dr["division_addr"]).Replace(@"""", "'"),
                                C_Area = (dr["division_area"] == DBNull.Value) ? "" : ((string)dr["division_area"]).Replace(@"""", "'"),
                                C_City = (dr["division_city"] == DBNull.Value) ? "" : ((string)dr["division_city"]).Replace(@"""", "'"),
                                C_Email = (dr["division_email"] == DBNull.Value) ? "" : ((string)dr["division_email"]).Replace(@"""", "'"),
                                C_PostalCode = (dr["division_postal_code"] == DBNull.Value) ? "" : ((string)dr["division_postal_code"]).Replace(@"""", "'"),
                                C_Telephone = (dr["division_telephones1"] == DBNull.Value) ? "" : ((string)dr["division_telephones1"]).Replace(@"""", "'"),
                                C_SmsEnable = (dr["division_smsenable"] == DBNull.Value) ? "0" : Convert.ToString(dr["division_smsenable"]),
                                C_SmsUser = (dr["division_smsuser"] == DBNull.Value) ? "" : (string)dr["division_smsuser"],
                                C_SmsPsw = (dr["division_smspsw"] == DBNull.Value) ? "" : (string)dr["division_smspsw"],
                                C_SmsSender = (dr["division_smssender"] == DBNull.Value) ? "" : (string)dr["division_smssender"],
                                C_SmsPrefix = (dr["division_smsprefix"] == DBNull.Value) ? "" : (string)dr["division_smsprefix"],
                                C_SmsLenAlias = (dr["division_smslenalias"] == DBNull.Value) ? "0" : Convert.ToString(dr["division_smslenalias"]),
                                C_SmsCreditoEstero = (dr["division_smscreditoestero"] == DBNull.Value) ? "0" : Convert.ToString(dr["division_smscreditoestero"]),
                                C_SmsBirthTxt = (dr["division_smsbirthtxt"] == DBNull.Value) ? "" : (string)dr["division_smsbirthtxt"],
                                C_SmsBirthSendHour = (dr["division_smsbirthsendhour"] == DBNull.Value) ? "" : (string)dr["division_smsbirthsendhour"],
                                C_SmsBirthDayVerify = (dr["division_smsbirthdayverify"] == DBNull.Value) ? "0" : Convert.ToString(dr["division_smsbirthdayverify"]),
                                C_SmsBirthLastVerify = (dr["division_smsbirthlastverify"] == DBNull.Value) ? "" : dr["division_smsbirthlastverify"].ToString(),
                                C_SmsReminder = (dr["division_smsreminder"] == DBNull.Value) ? "" : (string)dr["division_smsreminder"],
                                C_SmsHourReminder = (dr["division_smshourreminder"] == DBNull.Value) ? "0" : Convert.ToString(dr["division_smshourreminder"])
                            };

                            // Gestisco parti
                            _jsonData = _ParserDb.DivisionInfo_ToJSON(_objCompany);

                            // Division info is sent as a PUT with the admin token; the company ID
                            // appears twice in the path.
                            _uri = _objNetData._mainUri + @"division/info"; //PUT
                            _uri = _uri + @"/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda;
                            _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), _objNetData._adminToken, "", "", "PUT", false);
                            // This check reads element 2 of the result (the status name), while
                            // most other checks here read element 0. Any single OK row marks the
                            // company for the sync-date update.
                            if (_resultOperation[2] == "OK")
                            {
                                inizializeCallCompanyAddInfo = true;
                            }
                        }

                        // Gestisco il Planning aziendale
                        dt2 = _ParserDb.GetDataForJson("PLANNING", currentSyncDateTime);
                        // Planning sections are processed only in this non-401 branch, after the
                        // division rows.
                        if (dt2.Rows.Count > 0)
                        {
                            foreach (DataRow dr in dt2.Rows)
                            {
                                //Serializza i dati relativi all'azienda (PLANNING)
                                PRIMOSync_WebCalendar.DBManager.SectionCompany _objSCompany = new PRIMOSync_WebCalendar.DBManager.SectionCompany
                                {
                                    Code = (string)dr["section_code"],
                                    Description = ((string)dr["section_description"]).Replace(@"""", "'"),
                                    ScaleTime = Convert.ToInt16(dr["section_timescale"]),
                                    ViewType = Convert.ToString(dr["section_viewtype"]),
                                    TimeView = Convert.ToString(dr["section_timeview"]),
                                    ColorView = Convert.ToString(dr["section_colorview"])
                                };

                                // Turns the stored weekday list into separate names:
                                // "xtpCalendarDayMonday + xtpCalendarDayTuesday" loses the prefix
                                // and spaces to become "Monday+Tuesday", then splits into
                                // ["Monday","Tuesday"].
                                List<string> stringList = new List<string>((((string)dr["section_daywork"]).Replace("xtpCalendarDay", string.Empty)).Replace(" ", string.Empty).Split('+').ToList<string>());

                                PRIMOSync_WebCalendar.DBManager.SectionWortime _objSWorktime = new PRIMOSync_WebCalendar.DBManager.SectionWortime
                                {
                                    StartTime = (string)dr["section_startworktime"],
                                    EndTime = (string)dr["section_endworktime"],
                                    DayWork = stringList
                                };

                                //Recupera il flag per capire se ci sono eventi non cancellati da inviare lato server (False, altrimenti True)
                                bool checkOtherEvents = _ParserDb.VerifyVisibleEvents();


                                // Gestisco parti
                                _jsonData = _ParserDb.SectionInfo_ToJSON(_objSCompany, _objSWorktime, false, checkOtherEvents);

                                // Two JSON forms come from the same objects: _jsonData (third
                                // argument false) goes to the business-hours call, and the
                                // complete-info form (true) is used for the probe and the create
                                // or update call.
                                if (_jsonData.Length > 0)
                                {
                                    //Verifico se è un PUT oppure un POST
                                    //------------------------------------------------------------------------------------------------
                                    string jsonDataSectionCompleteInfo = _ParserDb.SectionInfo_ToJSON(_objSCompany, _objSWorktime, true, checkOtherEvents);

                                    // A GET on the section's complete info decides between
                                    // creating and updating the section on the server.
                                    _uri = _objNetData._mainUri + @"section/complete_info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objSCompany.Code;
                                    _resultOperation = _objNetData.CallAPI_SendData(jsonDataSectionCompleteInfo, (_uri), PrimoParser.DatiAzienda.AZWToken, System.Convert.ToString(_objSCompany.Code), "company", "GET", false);

                                    // OK means the section exists, so it is updated with PUT. KO
                                    // or NotFound means create with POST, but Unauthorized or
                                    // Forbidden empty the action so this section is skipped
                                    // entirely.
                                    if (_resultOperation[2] == "OK")
                                    {
                                        _actionSection = "PUT";
                                    }
                                    else if ((_resultOperation[0] == "KO") || (_resultOperation[2] == "NotFound"))
                                    {
                                        _actionSection = "POST";
                                        if (_resultOperation[2] == "NotFound")
                                        {
                                            _actionSection = "POST";
                                        }
                                        else if (_resultOperation[2] == "Unauthorized")
                                        {
                                            _actionSection = "";
                                        }
                                        else if (_resultOperation[2] == "Forbidden")
                                        {
                                            _actionSection = "";
                                        }
                                    }
                                    // Cleared so that a skipped section does not leave the probe
                                    // result around for the checks below.
                                    _resultOperation.Clear();
                                    //------------------------------------------------------------------------------------------------
                                    if (_actionSection.Length > 0)
                                    {
                                        // POST goes to section/complete_info and PUT to
                                        // section/info; both get the same
                                        // primo/company/company/section suffix.
                                        if (_actionSection == "POST")
                                        {
                                            _uri = _objNetData._mainUri + @"section/complete_info";
                                        }
                                        else if (_actionSection == "PUT")
                                        {
                                            _uri = _objNetData._mainUri + @"section/info";
                                        }
                                        _uri = _uri + @"/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objSCompany.Code;

                                        _resultOperation = _objNetData.CallAPI_SendData(jsonDataSectionCompleteInfo, (_uri), PrimoParser.DatiAzienda.AZWToken, System.Convert.ToString(_objSCompany.Code), "company", _actionSection, false);
                                        // Business hours are sent only after the section itself
                                        // was accepted, so a new section is created before its
                                        // hours arrive.
                                        if (_resultOperation[0] == "OK")
                                        {
                                            _resultOperation.Clear(); //Svuoto campo _resultOperation
                                                                      //Se tutto ok, sono al PUT per la section e invio dati planning
                                                                      //Chiamo per passare i dati Planning e Workhour

                                            _uri = _objNetData._mainUri + @"section/business_hours/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objSCompany.Code;
                                            // Sends the hours form of the JSON with PUT, in both
                                            // the create and the update case.
                                            _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), PrimoParser.DatiAzienda.AZWToken, System.Convert.ToString(_objSCompany.Code), "company", "PUT", false);

                                            // The section is queued for the local sync-date update
                                            // only when the hours were also accepted.
                                            if (_resultOperation[0] == "OK")
                                            {
                                                TableStructure.objPLANNING _objPlanningRow = new TableStructure.objPLANNING();
                                                _objPlanningRow.PLCODICE = _objSCompany.Code;
                                                _objPlanningRow.WSDT = currentSyncDateTime;
                                                _ParserDb.listPlanningTOUpdate.Add(_objPlanningRow);
                                            }
                                        }
                                    }
                                    // Reset per section so that one section's action cannot leak
                                    // into the next.
                                    _jsonData = "";
                                    _actionSection = "";
                                }
                            }
                        }
                        dt2.Dispose();
                    }
                    else
                    {
                        // Denied access: balloon, on-form text, log, modal box, then the process
                        // exits. The rows table is disposed first; the planning table has not been
                        // filled on this path.
                        if (_resultOperation2[0] == "401")
                        {
                            inizializeCallCompanyAddInfo = false;
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation2[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation2[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation2[0].ToString() + "-" + _resultOperation2[1].ToString() + ")", "ALERT");
                            _mexB = "ACCESSO NEGATO! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation2[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            dt.Dispose();
                            System.Environment.Exit(0);
                        }
                    }
                }
                dt.Dispose();

                //Aggiorno i planning inviati lato server
                if (_ParserDb.listPlanningTOUpdate.Count > 0)
                {
                    // Passes the accepted sections, each carrying currentSyncDateTime in WSDT,
                    // back to _ParserDb.
                    _ParserDb.UpdDBPlanning_SyncroDate(_ParserDb.listPlanningTOUpdate);
                }

                //Eseguo aggiornamento del flag di aggiornamento CompanyAddInfo solo se c'è stato un 200 da parte del server
                if (inizializeCallCompanyAddInfo == true)
                {
                    // The company's sync date is written only when at least one division PUT
                    // returned OK.
                    _ParserDb.UpdDBAnaAzienda_SyncroDate(currentSyncDateTime);
                }

                // True also when individual rows were rejected; rejected rows simply keep no new
                // sync date.
                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, "ERRORE: (CompanyAddInfo_Procedure) ", "ERRORE");
                return false;
            }
        }

        #endregion

        #region Operatori_Procedure

        /// <summary>
        /// Uploads operators with their shift data. Info goes first, as a POST for never-synced
        /// rows and a PUT otherwise, then worktime as a PUT. Operators whose info was accepted get
        /// their sync date written when pUpdDb is true. Returns false only on a caught exception.
        /// </summary>
        public bool Operatori_Procedure(bool pUpdDb)
        {
            DataTable dt = new DataTable();
            DataTable dTurni = new DataTable();
            DataTable dTurniDett = new DataTable();
            string _jsonData = String.Empty;
            List<string> _jsonData2 = new List<string>();
            string _uri = String.Empty;
            List<string> _resultOperation = new List<string>();
            List<string> _resultOperation3 = new List<string>();
            string _action = "";
            List<string> _turniFixed = new List<string>();

            Exception lEx = null;
            bool lAvailableForBooking = true;

            try
            {
                // Clears the previous run's accepted operators before collecting new ones.
                _ParserDb.listOperatoriTOUpdate.Clear();
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                dt = _ParserDb.GetDataForJson("OPERATORI", currentSyncDateTime);

                // The shift headers and shift details are fetched once for all operators, then
                // GetJson_Operatori picks each operator's part using the ID in column 0.
                dTurni = _ParserDb.GetDataTurni(dt);
                dTurniDett = _ParserDb.GetDataTurni(dt, true);

                if (dt.Rows.Count > 0)
                {
                    // Skipped entirely when there are no operator rows.
                    _resultOperation3 = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda + "?custom=operators");
                    if (_resultOperation3[0] != "401")
                    {
                        foreach (DataRow dr in dt.Rows)
                        {
                            // Value 1 in AvailableForBooking sends false to the server, and NULL
                            // or any other value sends true. Likewise, Active and ViewInCalendar
                            // below are true when the stored state is "NO". Keep these mappings as
                            // they are unless the server contract changes.
                            lAvailableForBooking = true;
                            if ((dr["AvailableForBooking"] != DBNull.Value) && ((byte)dr["AvailableForBooking"] == 1))
                            {
                                lAvailableForBooking = false;
                            }

                            //Serializza i dati relativi all'operatore
                            PRIMOSync_WebCalendar.DBManager.Operatori _objOperatori = new PRIMOSync_WebCalendar.DBManager.Operatori
                            {
                                Code = (int)dr["operator_id"],
                                Description = (string)dr["description"],
                                Operatore_Section = (dr["operator_section"] == DBNull.Value) ? "" : (string)dr["operator_section"],
                                Color = (string)dr["hex_color"],
                                Active = ((string)dr["state_active"] == "NO") ? true : false,
                                ViewInCalendar = ((string)dr["state_calendar"] == "NO") ? true : false,
                                SortValue = (int)dr["SortValue"],
                                AvailableForBooking = lAvailableForBooking
                            };

                            // Genero i dati dell'operatore con i relativi turni
                            _jsonData2 = _ParserDb.GetJson_Operatori(dTurni, dTurniDett, _objOperatori, (int)dr.ItemArray[0], "", "", true);

                            // A row never synced (last_syncro NULL) is created with POST; any
                            // earlier sync date means update with PUT.
                            _action = (dr["last_syncro"] == DBNull.Value) ? "POST" : "PUT";

                            // Element 0 holds the operator info JSON and element 1 the worktime
                            // JSON; an empty list skips the operator.
                            if (_jsonData2.Count > 0)
                            {
                                // Operators without a section are addressed by their code directly
                                // under the company. Operators with a section put the section code
                                // in the path, followed by the ID from column 0.
                                if (_objOperatori.Operatore_Section == "")
                                {
                                    _uri = _objNetData._mainUri + @"operator/info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + Convert.ToString(_objOperatori.Code); //PUT
                                }
                                else
                                {
                                    _uri = _objNetData._mainUri + @"operator/info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objOperatori.Operatore_Section + "/"
                                            + (int)dr.ItemArray[0];
                                }
                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData2[0], (_uri), PrimoParser.DatiAzienda.AZWToken, Convert.ToString(_objOperatori.Code), "company", _action, false);
                                // Worktime is sent only after the info was accepted, so it never
                                // targets an operator the server rejected.
                                if (_resultOperation[0] == "OK")
                                {
                                    if (_objOperatori.Operatore_Section == "")
                                    {
                                        _uri = _objNetData._mainUri + @"operator/worktime/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + Convert.ToString(_objOperatori.Code);
                                    }
                                    else
                                    {
                                        _uri = _objNetData._mainUri + @"operator/worktime/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objOperatori.Operatore_Section + "/" + Convert.ToString(_objOperatori.Code);
                                    }
                                    // The worktime PUT result is not checked: the operator is
                                    // queued for the sync-date update once its info was accepted.
                                    _resultOperation = _objNetData.CallAPI_SendData(_jsonData2[1], _uri, PrimoParser.DatiAzienda.AZWToken, Convert.ToString(_objOperatori.Code), "company", "PUT", false);

                                    TableStructure.objOPERATORI _objOperatoriRow = new TableStructure.objOPERATORI();
                                    _objOperatoriRow.OPCODICE = _objOperatori.Code;
                                    _objOperatoriRow.WSDT = currentSyncDateTime;
                                    _ParserDb.listOperatoriTOUpdate.Add(_objOperatoriRow);

                                }
                            }
                            // Reset per operator so the next row starts clean.
                            _resultOperation.Clear();
                            _turniFixed.Clear();
                            _action = "";
                        }
                    }
                    else
                    {
                        // Denied access: balloon, on-form text, log, modal box, then the process
                        // exits.
                        if (_resultOperation3[0] == "401")
                        {
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation3[0].ToString() + "-" + _resultOperation3[1].ToString() + ")", "ALERT");
                            _mexB = "ACCESSO NEGATO! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            dt.Dispose();
                            System.Environment.Exit(0);
                        }
                    }

                    // With pUpdDb false the upload still happens, but local sync dates stay
                    // unchanged, so the same rows are offered again next time.
                    if ((pUpdDb == true) && (_ParserDb.listOperatoriTOUpdate.Count > 0))
                    {
                        _ParserDb.UpdDBOperatori_SyncroDate(_ParserDb.listOperatoriTOUpdate);
                    }
                }
                dt.Dispose();

                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, "ERRORE: (Operatori_Procedure) ", "< SYNCRO ERRORE >");
                return false;
            }
        }

        #endregion

        #region Risorse_Procedure

        /// <summary>
        /// Uploads resources with PUT, under the division or under their section depending on
        /// whether a section code is set. Accepted resources get their sync date written when
        /// pUpdDb is true. Returns false only on a caught exception.
        /// </summary>
        public bool Risorse_Procedure(bool pUpdDb)
        {
            DataTable dt = new DataTable();
            string _jsonData = String.Empty;
            string _uri = String.Empty;
            List<string> _rsSezioni = new List<string>();
            List<string> _resultOperation3 = new List<string>();
            Exception lEx = null;

            try
            {
                _ParserDb.listRisorseTOUpdate.Clear();
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                dt = _ParserDb.GetDataForJson("RISORSE", currentSyncDateTime);

                if (dt.Rows.Count > 0)
                {
                    _resultOperation3 = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda + "?custom=resources");
                    if (_resultOperation3[0] != "401")
                    {
                        foreach (DataRow dr in dt.Rows)
                        {
                            //Serializza i dati relativi alla risorsa
                            PRIMOSync_WebCalendar.DBManager.Risorse _objRisorse = new PRIMOSync_WebCalendar.DBManager.Risorse
                            {
                                Code = (int)dr["resource_code"],
                                Description = (string)dr["resource_description"],
                                Color = (string)dr["hex_color"],
                                Active = ((string)dr["resource_state"] == "NO") ? true : false,
                                SortValue = (int)dr["SortValue"]
                            };

                            //Serializza anche la Sezione relativa alla Risorsa con ubicazione: VIENE PASSATO AL FORMATO ARRAY
                            List<RisorseSection> _rsSectionList = new List<RisorseSection>();
                            // The resource's section travels as a one-element list, because the
                            // JSON carries sections as an array; a NULL section becomes "".
                            RisorseSection _rsSectionRow = new RisorseSection
                            {
                                Section_Code = (dr["resource_section"] == DBNull.Value) ? "" : (string)dr["resource_section"]
                            };
                            _rsSectionList.Add(_rsSectionRow);

                            _jsonData = _ParserDb.Resources_ToJSON(_objRisorse, _rsSectionList);

                            // An empty JSON string skips the resource without any request.
                            if (_jsonData.Length > 0)
                            {
                                // An empty section code addresses the resource under the division;
                                // otherwise the section code goes into the path before the
                                // resource code.
                                if (_rsSectionRow.Section_Code == "")
                                {
                                    _uri = _objNetData._mainUri + @"division/resources/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + Convert.ToString(_objRisorse.Code);
                                }
                                else
                                {
                                    _uri = _objNetData._mainUri + @"section/resources/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _rsSectionRow.Section_Code + "/" + Convert.ToString(_objRisorse.Code);
                                }
                                // Always PUT, with no POST branch, for both new and existing
                                // resources. The access-check result variable is reused for the
                                // response.
                                _resultOperation3 = _objNetData.CallAPI_SendData(_jsonData, (_uri), PrimoParser.DatiAzienda.AZWToken, Convert.ToString(_objRisorse.Code), "company", "PUT", false);
                                if (_resultOperation3[0] == "OK")
                                {
                                    TableStructure.objRISORSE _objRisorseRow = new TableStructure.objRISORSE();
                                    _objRisorseRow.RSCODICE = _objRisorse.Code;
                                    _objRisorseRow.WSDT = currentSyncDateTime;
                                    // Queued with the shared pass timestamp; the write-back below
                                    // needs pUpdDb.
                                    _ParserDb.listRisorseTOUpdate.Add(_objRisorseRow);
                                }
                                _jsonData = "";
                            }
                        }
                    }
                    else
                    {
                        // Denied access: balloon, on-form text, log, modal box, then the process
                        // exits.
                        if (_resultOperation3[0] == "401")
                        {
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation3[0].ToString() + "-" + _resultOperation3[1].ToString() + ")", "ALERT");
                            _mexB = "ACCESSO NEGATO! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            dt.Dispose();
                            System.Environment.Exit(0);
                        }
                    }

                    if ((pUpdDb == true) && (_ParserDb.listRisorseTOUpdate.Count > 0))
                    {
                        _ParserDb.UpdDBRisorse_SyncroDate(_ParserDb.listRisorseTOUpdate);
                    }
                }
                dt.Dispose();

                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, "ERRORE: (Risorse_Procedure) ", "< SYNCRO ERRORE >");
                return false;
            }
        }

        #endregion

        #region BillHistory

        /// <summary>
        /// Sends the billed and cashed history as one PUT, but only when its JSON differs from the
        /// last one built in this process. It is also called once just before the anagraphics tick
        /// exits the process. Returns false only on a caught exception.
        /// </summary>
        public bool BillHistory_Procedure()
        {
            DataTable dt = new DataTable();
            string _jsonData = String.Empty;
            string _jsonData1 = String.Empty;
            string _uri = String.Empty;
            List<string> _resultOperation = new List<string>();
            List<string> _resultOperation3 = new List<string>();
            Exception lEx = null;

            try
            {
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                // No rows means no access check and no request; the method still returns true.
                dt = _ParserDb.GetDataForJson("BILL_HISTORY", currentSyncDateTime);

                if (dt.Rows.Count > 0)
                {
                    _resultOperation3 = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda + "?custom=billh");
                    if (_resultOperation3[0] != "401")
                    {
                        // Each row maps to one entry: the date is reformatted as dd/MM/yyyy (for
                        // example 2 March becomes 02/03/yyyy), and the totals are converted to
                        // float.
                        List<DivisionBillHistory> dataList = dt.AsEnumerable().Select(row => new DivisionBillHistory
                        {
                            DateBill = Convert.ToDateTime(row["DATAVALORE"]).ToString("dd/MM/yyyy"),
                            Billed = (float)Convert.ToDouble(row["T_FATTURATO"]),
                            Cashed = (float)Convert.ToDouble(row["T_INCASSATO"])

                        }).ToList();
                        _jsonData = _ParserDb.BillHistory_ToJSON(dataList);

                        if (_jsonData.Length > 0)
                        {
                            _jsonData1 = _jsonData;

                            // Skips the PUT when the payload has not changed since the previous
                            // call in this process.
                            if (PrevJsonWithBillInfo != _jsonData1)
                            {
                                _uri = _objNetData._mainUri + @"division/bill_history/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda;
                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), PrimoParser.DatiAzienda.AZWToken, "", "company", "PUT", false);
                                // A rejected PUT is only logged, with the status name and message
                                // from the result.
                                if (_resultOperation[0] != "OK")
                                {
                                    Log.Write(null, false, false, " - KO BILL_HISTORY " + _resultOperation[1].ToString() + "-" + _resultOperation[2].ToString() + " - [ DIVISIONE ]", "< SYNCRO >");
                                }
                                _jsonData = "";
                            }
                        }

                        // Updated whether or not the PUT succeeded, so a rejected payload is not
                        // sent again until its content changes or the process restarts.
                        PrevJsonWithBillInfo = _jsonData1;
                    }
                    else
                    {
                        // Denied access: balloon, on-form text, log, modal box, then the process
                        // exits.
                        if (_resultOperation3[0] == "401")
                        {
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation3[0].ToString() + "-" + _resultOperation3[1].ToString() + ")", "ALERT");
                            _mexB = "ACCESSO NEGATO! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            dt.Dispose();
                            System.Environment.Exit(0);
                        }
                    }
                }
                dt.Dispose();

                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, $"ERRORE: (BillHistory_Procedure) ", "< SYNCRO ERRORE >");
                return false;
            }
        }

        #endregion

        #region Clienti_Procedure

        /// <summary>
        /// Uploads customers, each with phones, fidelity data, aggregated prepaid credit,
        /// subscriptions and technical-sheet details. It POSTs never-synced customers and PUTs the
        /// rest, then writes sync dates for accepted customers when pUpdDb is true. Returns false
        /// only on a caught exception.
        /// </summary>
        public bool Clienti_Procedure(bool pUpdDb)
        {
            DataTable dt = new DataTable();
            string _jsonData = String.Empty;
            string _uri = String.Empty;
            List<string> _resultOperation3 = new List<string>();
            string _action = "";
            Exception lEx = null;
            bool isManyRecords = false;
            DataTable dtPrepaidSub = new DataTable();
            List<PRIMOSync_WebCalendar.DBManager.CustomersPrepaid> _objPrepPaid = new List<PRIMOSync_WebCalendar.DBManager.CustomersPrepaid>();
            List<PRIMOSync_WebCalendar.DBManager.CustomersSubscription> _objSubscription = new List<PRIMOSync_WebCalendar.DBManager.CustomersSubscription>();
            DataTable dtPsDetail = new DataTable();
            DataTable dtSchedaT = new DataTable();

            try
            {
                // Clears the shared customer update list; CompanyOffice_Procedure uses the same
                // list in office mode.
                _ParserDb.listClientiTOUpdate.Clear();
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                dt = _ParserDb.GetDataForJson("CLIENTI", currentSyncDateTime);

                if (dt.Rows.Count > 0)
                {
                    _resultOperation3 = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda + "?custom=customers");
                    if (_resultOperation3[0] != "401")
                    {
                        // Above 100 rows the user gets a balloon warning; otherwise only the
                        // on-form log gets the row count. isManyRecords is local, so this decision
                        // is made once per call.
                        if ((dt.Rows.Count > 100) && (isManyRecords == false))
                        {
                            iconTray.DisplayBalloon("E' in corso la sincronizzazione di molti record. (CLIENTI)" + Environment.NewLine + "Attendere il completamento delle operazioni!", "ATTESA...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - E' in corso la sincronizzazione di molti record. (CLIENTI)" + Environment.NewLine + "Attendere il completamento delle operazioni!";
                            isManyRecords = true;
                        }
                        else
                        {
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Procedura di sincronizzazione (CLIENTI)" + Environment.NewLine + "(N. " + dt.Rows.Count + " dati da elaborare)";
                        }

                        foreach (DataRow dr in dt.Rows)
                        {

                            // Always three phone entries, in column order; missing numbers become
                            // empty strings, so the JSON keeps a fixed shape.
                            List<string> _customerTelephone = new List<string>
                            {
                                (dr["customers_telephones1"] == DBNull.Value) ? string.Empty : Convert.ToString(dr["customers_telephones1"]),
                                (dr["customers_telephones2"] == DBNull.Value) ? string.Empty : Convert.ToString(dr["customers_telephones2"]),
                                (dr["customers_telephones3"] == DBNull.Value) ? string.Empty : Convert.ToString(dr["customers_telephones3"])
                            };

                            var _listPhones = new List<PRIMOSync_WebCalendar.DBManager.CustomersTelephone>();

                            foreach (string str1 in _customerTelephone)
                            {
                                PRIMOSync_WebCalendar.DBManager.CustomersTelephone _objPhones = new PRIMOSync_WebCalendar.DBManager.CustomersTelephone();
                                _objPhones.Telephone = str1.ToString();
                                _listPhones.Add(_objPhones);
                            }

                            //Serializza i dati dei FIDELITY
                            PRIMOSync_WebCalendar.DBManager.CustomersFidelity _objFidelity = new PRIMOSync_WebCalendar.DBManager.CustomersFidelity
                            {
                                FidelityNumber = (dr["customers_fidelity"] == DBNull.Value) ? string.Empty : (string)dr["customers_fidelity"],
                                FidelityStartDate = (dr["customers_fidelity_start"] == DBNull.Value) ? string.Empty : Convert.ToString(dr["customers_fidelity_start"]),
                                FidelityEndDate = (dr["fidelity_end"] == DBNull.Value) ? string.Empty : Convert.ToString(dr["fidelity_end"]),
                                FidelityPoint = (dr["fidelity_point"] == DBNull.Value) ? "0" : Convert.ToString(dr["fidelity_point"])
                            };

                            //Serializza i dati del cliente
                            PRIMOSync_WebCalendar.DBManager.Customers _objCustomers = new PRIMOSync_WebCalendar.DBManager.Customers
                            {
                                Code = (string)dr["customers_id"],
                                Description = (dr["customers_description"] == DBNull.Value) ? "" : ((string)dr["customers_description"]).Replace(@"""", "'"),
                                Alias = (dr["customers_alias"] == DBNull.Value) ? "" : ((string)dr["customers_alias"]).Replace(@"""", "'"),
                                Sex = (dr["customers_sex"] == DBNull.Value) ? "F" : (string)dr["customers_sex"],
                                Name = (dr["customers_name"] == DBNull.Value) ? "" : ((string)dr["customers_name"]).Replace(@"""", "'"),
                                Surname = (dr["customers_surname"] == DBNull.Value) ? "" : ((string)dr["customers_surname"]).Replace(@"""", "'"),
                                FiscalCode = (dr["customers_fiscalcode"] == DBNull.Value) ? "" : (string)dr["customers_fiscalcode"],
                                Address = (dr["customers_addr"] == DBNull.Value) ? "" : ((string)dr["customers_addr"]).Replace(@"""", "'"),
                                PostalCode = (dr["customers_postalcode"] == DBNull.Value) ? "" : (string)dr["customers_postalcode"],
                                City = (dr["customers_city"] == DBNull.Value) ? "" : (string)dr["customers_city"],
                                Area = (dr["customers_area"] == DBNull.Value) ? "" : (string)dr["customers_area"],
                                DateOfBirth = (dr["customers_dateofbirth"] == DBNull.Value) ? "" : Convert.ToString(dr["customers_dateofbirth"]),
                                Mobile = (dr["customers_mobile"] == DBNull.Value) ? "" : (string)dr["customers_mobile"],
                                Email = (dr["customers_email"] == DBNull.Value) ? "" : (string)dr["customers_email"],
                                WebSite = (dr["customers_website"] == DBNull.Value) ? "" : (string)dr["customers_website"],
                                Twitter = (dr["customers_twitter"] == DBNull.Value) ? "" : (string)dr["customers_twitter"],
                                Skype = (dr["customers_skype"] == DBNull.Value) ? "" : (string)dr["customers_skype"],
                                Facebook = (dr["customers_facebook"] == DBNull.Value) ? "" : (string)dr["customers_facebook"],
                                Active = ((string)dr["customers_state"] == "NO") ? true : false,
                                Preferred_Operator = (dr["customers_preferred_operator"] == DBNull.Value) ? 0 : (int)dr["customers_preferred_operator"],
                                Web_Access = ((string)dr["customer_web_access"] == "N") ? 0 : 1,
                                Web_Pin = (dr["customer_web_pin"] == DBNull.Value) ? "" : (string)dr["customer_web_pin"],
                                IdmUserId = (dr["customer_IdmUserId"] == DBNull.Value) ? "0" : (string)dr["customer_IdmUserId"],
                                ListFidelity = _objFidelity
                            };

                            // The table was disposed and set to null at the end of the previous
                            // customer, so it is recreated before reuse. The query below replaces
                            // it anyway.
                            if (dtPrepaidSub == null)
                            {
                                dtPrepaidSub = new DataTable();
                            }

                            _objPrepPaid = new List<PRIMOSync_WebCalendar.DBManager.CustomersPrepaid>();
                            _objSubscription = new List<PRIMOSync_WebCalendar.DBManager.CustomersSubscription>();
                            // Active prepaid (PR) and subscription (AB) documents, queried per
                            // customer by customer code.
                            dtPrepaidSub = _ParserDb.GetDataForJson("ABBPRE_ATTIVI", currentSyncDateTime, (string)dr["customers_id"]);
                            if (dtPrepaidSub.Rows.Count > 0)
                            {
                                // Verifico se le tabelle sono del primo modello oppure del secondo
                                if (PrimoParser.TypeDB == "1") // Vecchio modello senza i campi: QTAPRE, MVATTIV, MVQTAEVA
                                {
                                    // Grouping by the constant 1 folds all PR rows into one entry,
                                    // or none when there are no PR rows. Example: totals 100 and
                                    // 50 with used 30 and 20 give total 150, used 50, to use 100.
                                    _objPrepPaid = (from DataRow abbonamenti in dtPrepaidSub.AsEnumerable()
                                                                .Where(prepagati => prepagati.Field<string>("MVCATDOC") == "PR")
                                                    group abbonamenti by 1 into prepaidGroup
                                                    select new PRIMOSync_WebCalendar.DBManager.CustomersPrepaid
                                                    {
                                                        PrepaidTotalAmount = (double)prepaidGroup.Sum(x => x.Field<double>("TotaleValore")),
                                                        PrepaidUsedAmount = (double)prepaidGroup.Sum(x => x.Field<double>("TotaleUsato")),
                                                        PrepaidToUseAmount = (double)(prepaidGroup.Sum(x => x.Field<double>("TotaleValore")) - prepaidGroup.Sum(x => x.Field<double>("TotaleUsato")))
                                                    }).ToList();

                                    // One entry per AB row. The treatment counts are converted to
                                    // Int16, and the open validity dates stay nullable.
                                    _objSubscription = (from DataRow abbonamenti in dtPrepaidSub.AsEnumerable()
                                                                   .Where(abbonamenti => abbonamenti.Field<string>("MVCATDOC") == "AB")
                                                        select new PRIMOSync_WebCalendar.DBManager.CustomersSubscription
                                                        {
                                                            SubscriptionSerial = Convert.ToInt64(abbonamenti.Field<int>("MVSERIAL")),
                                                            SubscriptionNumber = Convert.ToString(abbonamenti.Field<int>("MVNUMDOC")),
                                                            SubscriptionDate = Convert.ToString(abbonamenti.Field<DateTime>("MVDATDOC")),
                                                            SubscriptionStartValidity = abbonamenti.Field<DateTime?>("MVDATABBDAL"),
                                                            SubscriptionEndValidity = abbonamenti.Field<DateTime?>("MVDATABB_AL"),
                                                            SubscriptionID = Convert.ToString((abbonamenti.Field<string>("MVCODART")).Replace(@"""", "'")),
                                                            SubscriptionTreatment = Convert.ToString((abbonamenti.Field<string>("MVDESART")).Replace(@"""", "'")),
                                                            SubscriptionTotalTreatment = Convert.ToInt16(abbonamenti.Field<double>("TotaleValore")),
                                                            SubscriptionUsedTreatment = Convert.ToInt16(abbonamenti.Field<double>("TotaleUsato")),
                                                            SubscriptionToUseTreatment = Convert.ToInt16(abbonamenti.Field<double>("TotaleValore") - abbonamenti.Field<double>("TotaleUsato"))
                                                        }).ToList();
                                }
                                else // Nuovo modello con i campi: QTAPRE, MVATTIV, MVQTAEVA
                                {
                                    // Same aggregation as the branch above, but the decimal
                                    // columns are converted to double before summing.
                                    _objPrepPaid = (from DataRow abbonamenti in dtPrepaidSub.AsEnumerable()
                                                                .Where(prepagati => prepagati.Field<string>("MVCATDOC") == "PR")
                                                    group abbonamenti by 1 into prepaidGroup
                                                    select new PRIMOSync_WebCalendar.DBManager.CustomersPrepaid
                                                    {
                                                        PrepaidTotalAmount = (double)prepaidGroup.Sum(x => (double)x.Field<decimal>("TotaleValore")),
                                                        PrepaidUsedAmount = (double)prepaidGroup.Sum(x => (double)x.Field<decimal>("TotaleUsato")),
                                                        PrepaidToUseAmount = (double)(prepaidGroup.Sum(x => (double)x.Field<decimal>("TotaleValore"))
                                                                              - prepaidGroup.Sum(x => (double)x.Field<decimal>("TotaleUsato")))
                                                    }).ToList();

                                    _objSubscription = (from DataRow abbonamenti in dtPrepaidSub.AsEnumerable()
                                                                   .Where(abbonamenti => abbonamenti.Field<string>("MVCATDOC") == "AB")
                                                        select new PRIMOSync_WebCalendar.DBManager.CustomersSubscription
                                                        {
                                                            SubscriptionSerial = Convert.ToInt64(abbonamenti.Field<int>("MVSERIAL")),
                                                            SubscriptionNumber = Convert.ToString(abbonamenti.Field<int>("MVNUMDOC")),
                                                            SubscriptionDate = Convert.ToString(abbonamenti.Field<DateTime>("MVDATDOC")),
                                                            SubscriptionStartValidity = abbonamenti.Field<DateTime?>("MVDATABBDAL"),
                                                            SubscriptionEndValidity = abbonamenti.Field<DateTime?>("MVDATABB_AL"),
                                                            SubscriptionID = Convert.ToString((abbonamenti.Field<string>("MVCODART")).Replace(@"""", "'")),
                                                            SubscriptionTreatment = Convert.ToString((abbonamenti.Field<string>("MVDESART")).Replace(@"""", "'")),
                                                            SubscriptionTotalTreatment = Convert.ToInt16(abbonamenti.Field<decimal>("TotaleValore")),
                                                            SubscriptionUsedTreatment = Convert.ToInt16(abbonamenti.Field<decimal>("TotaleUsato")),
                                                            SubscriptionToUseTreatment = Convert.ToInt16(abbonamenti.Field<decimal>("TotaleValore") - abbonamenti.Field<decimal>("TotaleUsato"))
                                                        }).ToList();

                                }
                            }
                            // Released per customer; the null check at the top of the next
                            // iteration recreates it.
                            dtPrepaidSub.Dispose();
                            dtPrepaidSub = null;

                            if (dtPsDetail == null)
                            {
                                dtPsDetail = new DataTable();
                            }

                            if (dtSchedaT == null)
                            {
                                dtSchedaT = new DataTable();
                            }

                            // Technical sheets are looked up per customer; each sheet with a
                            // positive serial contributes its detail rows.
                            dtSchedaT = _ParserDb.GetDataForJson("SCHEDE_TECNICHE", currentSyncDateTime, (string)dr["customers_id"]); //Legge custom servizi e pagamento
                            if (dtSchedaT.Rows.Count > 0)
                            {
                                foreach (DataRow dr2 in dtSchedaT.Rows)
                                {
                                    // A serial of 0 or less has no detail to fetch and is skipped.
                                    if ((int)dr2["STSERIAL"] > 0)
                                    {
                                        DataTable dtTechSch = _ParserDb.GetDataForJson("SCHEDE_TECNICHE_DETAIL", currentSyncDateTime, "", (int)dr2["STSERIAL"]);
                                        if (dtTechSch.Rows.Count > 0)
                                        {
                                            // Merge appends the detail rows from every sheet of
                                            // this customer into one table, which is passed to the
                                            // JSON builder.
                                            dtPsDetail.Merge(dtTechSch);
                                        }
                                    }
                                }
                            }

                            // Gestisco parti
                            _jsonData = _ParserDb.Customers_ToJSON(_objCustomers, _objFidelity, _listPhones, _objPrepPaid, _objSubscription, dtPsDetail);
                            // Dropped after each customer, so the next customer starts from a
                            // fresh empty table and details never carry across customers.
                            dtPsDetail.Dispose();
                            dtPsDetail = null;

                            // Never synced (last_syncro NULL) means POST; otherwise PUT.
                            _action = (dr["last_syncro"] == DBNull.Value) ? "POST" : "PUT";

                            if (_jsonData.Length > 0)
                            {
                                //Aggiunto nel path IdmUserId
                                _uri = _objNetData._mainUri + @"customer/info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objCustomers.Code + "/" + _objCustomers.IdmUserId;
                                // The path carries the company, the customer code and the
                                // IdmUserId, which defaults to "0" when NULL.
                                _resultOperation3 = _objNetData.CallAPI_SendData(_jsonData, (_uri), PrimoParser.DatiAzienda.AZWToken, _objCustomers.Code, "company", _action, false);
                                // Accepted customers are queued with an empty TOKEN; only the
                                // office flow stores a real token in this list.
                                if (_resultOperation3[0] == "OK")
                                {
                                    TableStructure.objCLIENTI _objClientiRow = new TableStructure.objCLIENTI();
                                    _objClientiRow.ANCODICE = _objCustomers.Code;
                                    _objClientiRow.WSDT = currentSyncDateTime;
                                    _objClientiRow.TOKEN = "";
                                    _ParserDb.listClientiTOUpdate.Add(_objClientiRow);
                                }
                                _jsonData = "";
                            }
                            _action = "";
                        }
                    }
                    else
                    {
                        // Denied access: balloon, on-form text, log, modal box, then the process
                        // exits.
                        if (_resultOperation3[0] == "401")
                        {
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation3[0].ToString() + "-" + _resultOperation3[1].ToString() + ")", "ALERT");
                            _mexB = "ACCESSO NEGATO! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            dt.Dispose();
                            System.Environment.Exit(0);
                        }
                    }

                    if ((pUpdDb == true) && (_ParserDb.listClientiTOUpdate.Count > 0))
                    {
                        // The second argument is false here and true in CompanyOffice_Procedure,
                        // which fills the same list with company rows.
                        _ParserDb.UpdDBClienti_SyncroDate(_ParserDb.listClientiTOUpdate, false);
                    }
                }
                dt.Dispose();

                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, "ERRORE: (Clienti_Procedure) ", "< SYNCRO ERRORE >");
                return false;
            }
        }

        #endregion

        #region Trattamenti_Procedure

        /// <summary>
        /// Uploads treatments with their price including VAT and their operator list, always with
        /// PUT. Accepted treatments get their sync date written when pUpdDb is true. Returns false
        /// only on a caught exception.
        /// </summary>
        public bool Trattamenti_Procedure(bool pUpdDb)
        {
            DataTable dt = new DataTable();
            string _jsonData = String.Empty;
            string _uri = String.Empty;
            float _artPrice;
            List<string> _resultOperation3 = new List<string>();
            Exception lEx = null;
            bool isManyRecords = false;
            DataTable dtOpArt = new DataTable();
            List<string> _listOp = new List<string>();

            try
            {
                _ParserDb.listTrattamentiTOUpdate.Clear();
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                dt = _ParserDb.GetDataForJson("TRATTAMENTI", currentSyncDateTime);

                if (dt.Rows.Count > 0)
                {
                    _resultOperation3 = GetResultRequest(_objNetData._mainUri + "company/knock/primo/" + PrimoParser.DatiAzienda.IDAzienda + "?custom=treatments");
                    if (_resultOperation3[0] != "401")
                    {
                        // Above 100 rows the user gets a balloon warning; otherwise only the
                        // on-form log gets the row count.
                        if ((dt.Rows.Count > 100) && (isManyRecords == false))
                        {
                            iconTray.DisplayBalloon("E' in corso la sincronizzazione di molti record. (TRATTAMENTI)" + Environment.NewLine + "Attendere il completamento delle operazioni!", "ATTESA...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - E' in corso la sincronizzazione di molti record. (TRATTAMENTI)" + Environment.NewLine + "Attendere il completamento delle operazioni!";
                            isManyRecords = true;
                        }
                        else
                        {
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " Procedura di sincronizzazione (TRATTAMENTI)" + Environment.NewLine + "(N. " + dt.Rows.Count + " dati da elaborare)";
                        }

                        _artPrice = 0;

                        foreach (DataRow dr in dt.Rows)
                        {
                            // When the price is stored without VAT (ARFLPRZIVAT "N") and the rate
                            // is positive, the rate is added: 100 at 22 gives 100 × 122 / 100 =
                            // 122. Otherwise the stored price is used as is.
                            _artPrice = ((string)dr["ARFLPRZIVAT"] == "N") && (Convert.ToDouble(dr["treat_aliquota"]) > 0) ? (float)Convert.ToDouble(dr["treat_price"]) * (100f + (float)Convert.ToDouble(dr["treat_aliquota"])) / 100f : (float)Convert.ToDouble(dr["treat_price"]);
                            // Only the exact value "SI" makes the treatment visible on the web;
                            // NULL or anything else means not visible. Active, set just below, is
                            // true when the stored state is "NO".
                            string visible = (dr["treat_visibleonweb"] == DBNull.Value) ? "" : (string)dr["treat_visibleonweb"];

                            //Serializza i dati del trattamento
                            PRIMOSync_WebCalendar.DBManager.Treatments _objTreatments = new PRIMOSync_WebCalendar.DBManager.Treatments
                            {
                                Code = (string)dr["treat_code"],
                                Description = ((string)dr["treat_description"]).Replace(@"""", "'"),
                                Description2 = (dr["treat_description2"] == DBNull.Value) ? "" : ((string)dr["treat_description2"]).Replace(@"""", "'"),
                                Price = _artPrice,
                                Duration = Convert.ToInt16(dr["treat_duration"]),
                                WaitTime = Convert.ToInt16(dr["treat_waittime"]),
                                VisibleOnWeb = (visible == "SI") ? true : false,
                                Active = ((string)dr["treat_state"] == "NO") ? true : false,
                                SortValue = (int)dr["SortValue"]
                            };

                            if (dtOpArt == null)
                            {
                                dtOpArt = new DataTable();
                            }

                            // Fetches the operators linked to this treatment by treatment code;
                            // NULL operator codes are added as empty strings.
                            dtOpArt = _ParserDb.GetDataForJson("TRATTAMENTI_OPERATORI", currentSyncDateTime, (string)dr["treat_code"]);
                            if (dtOpArt.Rows.Count > 0)
                            {
                                foreach (DataRow dr2 in dtOpArt.Rows)
                                {
                                    _listOp.Add((dr2["treat_operator"] == DBNull.Value) ? string.Empty : Convert.ToString(dr2["treat_operator"]));
                                }
                            }
                            dtOpArt.Dispose();
                            dtOpArt = null;

                            _jsonData = _ParserDb.Treatments_ToJSON(_objTreatments, _listOp);
                            if (_jsonData.Length > 0)
                            {
                                // A slash in the code would split the URL path, so it is
                                // percent-encoded: code "A/B" becomes "A%2FB". The unencoded code
                                // is used for the local write-back.
                                _uri = _objNetData._mainUri + @"division/treatments/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objTreatments.Code.Replace("/", "%2F");
                                _resultOperation3 = _objNetData.CallAPI_SendData(_jsonData, (_uri), PrimoParser.DatiAzienda.AZWToken, _objTreatments.Code, "company", "PUT", false);
                                if (_resultOperation3[0] == "OK")
                                {
                                    TableStructure.objTRATTAMENTI _objTrattamentiRow = new TableStructure.objTRATTAMENTI();
                                    _objTrattamentiRow.ARCODICE = _objTreatments.Code;
                                    _objTrattamentiRow.WSDT = currentSyncDateTime;
                                    _ParserDb.listTrattamentiTOUpdate.Add(_objTrattamentiRow);
                                }
                                _jsonData = "";
                                // The operator list is emptied only inside this branch, after a
                                // request.
                                _listOp.Clear();
                            }
                        }
                    }
                    else
                    {
                        // Denied access: balloon, on-form text, log, modal box, then the process
                        // exits.
                        if (_resultOperation3[0] == "401")
                        {
                            iconTray.DisplayBalloon("Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.", "Accesso Negato...", 10000);
                            txtLogText.Text += Environment.NewLine + " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Accesso Negato! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") " + Environment.NewLine + "Contattare il Supporto Tecnico!" + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";
                            Log.Write(lEx, false, false, "Sincronizzazione NON consentita per Accesso Negato! Verificare la licenza con il Supporto Tecnico! (Result: " + _resultOperation3[0].ToString() + "-" + _resultOperation3[1].ToString() + ")", "ALERT");
                            _mexB = "ACCESSO NEGATO! Sincronizzazione NON consentita." + Environment.NewLine + " (" + _resultOperation3[1].ToString() + ") "
                                    + Environment.NewLine + "Contattare supporto Syvivan." + Environment.NewLine + "L'applicazione GetWeb verrà chiusa.";

                            MessageBox.Show(_mexB,
                                            "Errore",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error);
                            dt.Dispose();
                            System.Environment.Exit(0);
                        }
                    }

                    if ((pUpdDb == true) && (_ParserDb.listTrattamentiTOUpdate.Count > 0))
                    {
                        _ParserDb.UpdDBTrattamenti_SyncroDate(_ParserDb.listTrattamentiTOUpdate);
                    }
                }
                dt.Dispose();

                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, $"ERRORE: (Trattamenti_Procedure) ", "< SYNCRO ERRORE >");
                return false;
            }
        }

        #endregion

        #region CompanyOffice_RegistrationNewContacts

        /// <summary>
        /// Office mode: fetches the web's pending company registrations with the admin token, hands
        /// them to _ParserDb to create local contacts, then deletes each registration that has a
        /// REG_ID on the server, logging every outcome. Returns false only on a caught exception.
        /// </summary>
        public bool CompanyOffice_RegistrationNewContacts()
        {
            string _uri = string.Empty;
            List<string> _billList = new List<string>();
            List<string> _resultOperation = new List<string>();
            List<CompanyNewContacts> _NewContactsList = new List<CompanyNewContacts>();
            bool _createContact = false;
            DataTable dt = new DataTable();

            try
            {
                _uri = _objNetData._mainUri + @"company/registered_company";

                // An empty body with GET; the code reads element 0 as OK/KO and element 4 as the
                // response body.
                _resultOperation = _objNetData.CallAPI_SendData("", _uri, _objNetData._adminToken, "", "", "GET", false);

                if (_resultOperation[0] == "OK")
                {
                    _createContact = true;
                }

                if (_createContact == true)
                {
                    // The body is converted only when it is not empty; an empty body leaves the
                    // contact list empty, so no deletions follow.
                    if (_resultOperation[4].Length > 0)
                    {
                        // Json.NET builds a DataTable from the JSON array, one row per pending
                        // registration.
                        DataTable resultFromWeb = (DataTable)JsonConvert.DeserializeObject(_resultOperation[4], (typeof(DataTable)));

                        _NewContactsList = _ParserDb.CreateNewContacts_FromWeb(resultFromWeb);
                    }
                }

                //Elimino lato WEB le registrazioni dei nuovi contatti
                if (_NewContactsList != null && _NewContactsList.Count > 0)
                {
                    for (int i = 0; i < _NewContactsList.Count; i++)
                    {
                        if (_NewContactsList[i].REG_ID.Length > 0)
                        {
                            _uri = _objNetData._mainUri + @"company/registered_company/" + _NewContactsList[i].REG_ID.ToString() + "/" + _NewContactsList[i].NEW_ANCODICE.ToString();
                            _resultOperation = _objNetData.CallAPI_SendData("", _uri, _objNetData._adminToken, "", "", "DELETE", false);

                            if (_resultOperation[0] == "OK")
                            {
                                _createContact = true;
                                // Both outcomes go to the new-contacts log; the boolean arguments
                                // differ only in the success flag. A failed DELETE is also written
                                // to the error log.
                                Log.WriteNewContact("", "//", _NewContactsList[i].REG_ID.ToString(), true, true, true);
                            }
                            else
                            {
                                Log.Write(null, false, true, "DELETE RegistrationID " + _NewContactsList[i].REG_ID.ToString() + " -- KO (CompanyOffice_RegistrationNewContacts)", "< NEW CONTACTS >");
                                Log.WriteNewContact("", "//", _NewContactsList[i].REG_ID.ToString(), true, false, true);
                            }
                        }
                    }
                }

                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, $"ERRORE: (CompanyOffice_RegistrationNewContacts)", "< NEW CONTACTS >");
                return false;
            }
        }

        #endregion

        #region CompanyOffice_Procedure

        /// <summary>
        /// Office mode: for each company row, creates or updates the company licence, ensures a
        /// superuser account and owner, uploads company info and stats, and, when needed, creates
        /// its division and planning section PLAN1. Companies whose stats were accepted get their
        /// sync data written locally, including on the error path.
        /// </summary>
        public bool CompanyOffice_Procedure(bool pUpdDb)
        {
            // Invio/Aggiornamento Aziende
            // Creazione superuser e owner dell'azienda
            // Invio division e planning

            DataTable dt = new DataTable();
            string _jsonData = String.Empty;
            string _jsonStats = String.Empty;
            string _uri = String.Empty;
            List<string> _resultOperation = new List<string>();
            List<string> _resultOperation3 = new List<string>();
            string _actionSC = ""; string _kt = ""; string _superUser = "";
            bool resultOp = false; string _psw_superuser = "";
            string _arrResultClient = "";
            bool _isError = false; string compId = "";

            try
            {
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                // This is the same list Clienti_Procedure uses, but here each entry describes a
                // company together with its token and superuser credentials.
                _ParserDb.listClientiTOUpdate.Clear();
                dt = _ParserDb.GetDataForJson("COMPANY", currentSyncDateTime);

                //------------------------------------------------------------------------------------------------
                // Leggo le aziende
                if (dt.Rows.Count > 0)
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        // Column 0 holds the company code; it is kept in compId so the catch block
                        // can name the company that failed.
                        compId = (string)dr.ItemArray[0];

                        resultOp = false;

                        // Never synced means POST to company/complete_info; already synced means
                        // PUT to company/licence.
                        _actionSC = dr["last_syncro"] == DBNull.Value ? "POST" : "PUT";

                        _jsonData = _ParserDb.GetJSONFromDRow(dr, "company", dt);

                        if (_jsonData.Length > 0)
                        {
                            if (_actionSC == "POST")
                            {
                                _uri = _objNetData._mainUri + @"company/complete_info/primo/" + (string)dr.ItemArray[0]; //POST    /company/complete_info/primo/AA
                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), _objNetData._adminToken, (string)dr.ItemArray[0], "", _actionSC, false);
                            }
                            else if (_actionSC == "PUT")
                            {
                                _uri = _objNetData._mainUri + @"company/licence/primo/" + (string)dr.ItemArray[0]; //PUT     /company/licence/primo/AA
                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), _objNetData._adminToken, (string)dr.ItemArray[0], "", _actionSC, false);
                            }

                            // OK continues. KO with Conflict means the company already exists on
                            // the server: the local sync date is written at once, and the flow
                            // continues if that write returns true.
                            if (_resultOperation[0] == "OK")
                            {
                                resultOp = true;
                            }
                            else if (_resultOperation[0] == "KO" && _resultOperation[2] == "Conflict")
                            {
                                resultOp = _ParserDb.UpdWSDT_Company((string)dr.ItemArray[0], Convert.ToDateTime(currentSyncDateTime), true);
                            }

                            if (resultOp == true)
                            {
                                // Element 4 is the response body; its company_token value is
                                // stored with the company. An empty body leaves the token from the
                                // previous company cleared by the reset at the end of the loop.
                                if (_resultOperation[4].Length > 0)
                                {
                                    _kt = PrimoParser.GetKeyValue_FromJson(_resultOperation[4].ToString(), "company_token");
                                }

                                // Creo l'account superuser dell'azienda
                                _superUser = "superuser@" + dr.ItemArray[0].ToString() + ".it";
                                // The superuser account name is built from the company code, and
                                // its password is the last 10 characters of the MD5 hash of that
                                // name, so the same company always gets the same password. An
                                // empty hash gives an empty password.
                                _psw_superuser = PRIMOGetWeb.Utils.Lib.WInfoDefinition.CalculateMD5Hash(_superUser);
                                _psw_superuser = _psw_superuser.Length != 0 ? _psw_superuser.Substring(_psw_superuser.Length - 10, 10) : "";
                                _arrResultClient = _ParserDb.UserCompany_ToJSON(_superUser, _psw_superuser);
                                _uri = _objNetData._mainUri + @"user";
                                _resultOperation3 = _objNetData.CallAPI_SendData(_arrResultClient, (_uri), _objNetData._adminToken, "", "", "POST", false);

                                // A failure other than Conflict clears the credentials, so empty
                                // values are stored and sent. On OK the company owner is set to
                                // the new user. On Conflict the user already exists, so the owner
                                // call is skipped and the credentials are kept.
                                if (_resultOperation3[0] != "OK" && _resultOperation3[2] != "Conflict")
                                {
                                    _superUser = "";
                                    _psw_superuser = "";
                                }
                                else if (_resultOperation3[2] != "Conflict")
                                {
                                    _resultOperation3.Clear();
                                    _uri = _objNetData._mainUri + @"company/owner/primo/" + (string)dr.ItemArray[0];
                                    _arrResultClient = _ParserDb.OwnerCompany_ToJSON(_superUser);
                                    _resultOperation3 = _objNetData.CallAPI_SendData(_arrResultClient, (_uri), _objNetData._adminToken, "", "", "PUT", false);
                                }

                                // The superuser credentials are added as two extra JSON fields
                                // when the company info JSON is rebuilt.
                                List<string> _lClient = new List<string>();
                                string _clientPSW = $"\"user_account\":\"{_superUser}\"";
                                _lClient.Add(_clientPSW);
                                _clientPSW = $"\"user_psw\":\"{_psw_superuser}\"";
                                _lClient.Add(_clientPSW);
                                _jsonData = _ParserDb.GetJSONFromDRow(dr, "company", dt, _lClient);

                                //Imposto COMPANY                           
                                _uri = _objNetData._mainUri + @"company/info/primo/" + (string)dr.ItemArray[0];

                                // The result of the company info PUT is overwritten by the stats
                                // call below, so only the stats result decides the local update.
                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), _objNetData._adminToken, (string)dr.ItemArray[0], "", "PUT", false);

                                //Imposto INFO DI CONTEGGIO RECORD SU COMPANY
                                _jsonStats = _ParserDb.GetStatsJSONFromDataRow(dr, "company");
                                _uri = _objNetData._mainUri + @"company/stats/primo/" + (string)dr.ItemArray[0];
                                _resultOperation = _objNetData.CallAPI_SendData(_jsonStats, _uri, _objNetData._adminToken, (string)dr.ItemArray[0], "", "PUT", false);

                                // Only an accepted stats PUT queues the company for the local
                                // update, with the token, installation ID, credentials and the
                                // action used.
                                if (_resultOperation[0] == "OK")
                                {
                                    TableStructure.objCLIENTI _objClientiRow = new TableStructure.objCLIENTI();
                                    _objClientiRow.ANCODICE = (string)dr.ItemArray[0];
                                    _objClientiRow.WSDT = currentSyncDateTime;
                                    _objClientiRow.TOKEN = _kt;
                                    _objClientiRow.INSTALLATIONTOKEN = (dr["installation_id"] == DBNull.Value) ? "" : dr["installation_id"].ToString();
                                    _objClientiRow.SUPERUSER = _superUser;
                                    _objClientiRow.PSW_SUPERUSR = _psw_superuser;
                                    // When ANWMACHINE is NULL, the installation ID is stored in
                                    // its place.
                                    _objClientiRow.ANWMACHINE = (dr["ANWMACHINE"] == DBNull.Value) ? _objClientiRow.INSTALLATIONTOKEN : dr["ANWMACHINE"].ToString();
                                    _objClientiRow.Action = _actionSC;

                                    _ParserDb.listClientiTOUpdate.Add(_objClientiRow);
                                }

                                // Writes element 1 of the stats result (the server message) with
                                // the company code to the log.
                                Log.Write(null, false, false, compId + ": " + _resultOperation[1], "");

                                _jsonData = "";
                                // "OK" when a licence start date exists; without it, no division
                                // or planning is created.
                                string endDate = dr["company_licence_start"] == DBNull.Value ? "" : "OK";

                                bool checkEndDate = true;

                                // For an existing company, probes whether its division exists.
                                // NotFound together with a licence start date clears checkEndDate,
                                // which forces the division and planning to be created.
                                if (_actionSC == "PUT")
                                {
                                    //Verifico esistenza se c'è la division completa
                                    _uri = _objNetData._mainUri + @"division/complete_info/primo/" + (string)dr.ItemArray[0] + "/" + (string)dr.ItemArray[0];

                                    List<string> chkEndDate = _objNetData.CallAPI_SendData("", _uri, _objNetData._adminToken, (string)dr.ItemArray[0], "", "GET", false);
                                    if ((chkEndDate[2] == "NotFound" && endDate == "OK"))
                                    {
                                        checkEndDate = false;
                                    }
                                }
                                // Division and planning are created for new companies, or for
                                // existing ones whose division is missing.
                                if ((_actionSC == "POST") || (checkEndDate == false))
                                {
                                    if (endDate == "OK")
                                    {
                                        //Creo Division
                                        if (_resultOperation[0].Length > 0 && _resultOperation[0] == "OK")
                                        {
                                            // Guarded by the stats PUT result just above; a
                                            // rejected stats call skips both division and section.
                                            _resultOperation.Clear();
                                            _jsonData = _ParserDb.GetJSONFromDRow(dr, "division", dt);

                                            if (_jsonData.Length > 0)
                                            {
                                                // For the missing-division case the action switches
                                                // to POST, so both the division and PLAN1 are
                                                // created rather than updated.
                                                if (endDate == "OK" && checkEndDate == false) { _actionSC = "POST"; }

                                                if (_actionSC == "POST")
                                                {
                                                    _uri = _objNetData._mainUri + @"division/complete_info"; //POST
                                                }
                                                else if (_actionSC == "PUT")
                                                {
                                                    _uri = _objNetData._mainUri + @"division/info"; //PUT
                                                }
                                                _uri = _uri + @"/primo/" + (string)dr.ItemArray[0] + "/" + (string)dr.ItemArray[0];
                                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), _objNetData._adminToken, "", "", _actionSC, false);
                                            }
                                            _jsonData = "";
                                        }

                                        //Creo Planning
                                        if (_resultOperation[0].Length > 0 && _resultOperation[0] == "OK")
                                        {
                                            // The section is sent only if the division call
                                            // returned OK, so a section never targets a missing
                                            // division.
                                            _resultOperation.Clear();

                                            _jsonData = "";
                                            _jsonData = _ParserDb.GetJSONFromDRow(dr, "section", dt);

                                            if (_jsonData.Length > 0)
                                            {
                                                if (_actionSC == "POST")
                                                {
                                                    _uri = _objNetData._mainUri + @"section/complete_info"; //POST
                                                }
                                                else if (_actionSC == "PUT")
                                                {
                                                    _uri = _objNetData._mainUri + @"section/info"; //PUT
                                                }
                                                // Every office company gets a single planning
                                                // section with the fixed code PLAN1.
                                                _uri = _uri + @"/primo/" + (string)dr.ItemArray[0] + "/" + (string)dr.ItemArray[0] + "/" + "PLAN1";
                                                _resultOperation = _objNetData.CallAPI_SendData(_jsonData, (_uri), _objNetData._adminToken, "", "", _actionSC, false);
                                            }
                                        }
                                    }
                                }
                                // The action and token are reset so that the next company cannot
                                // inherit them.
                                _actionSC = ""; _kt = "";
                            }
                        }
                    }
                    //------------------------------------------------------------------------------------------------
                    //Aggiorno le [ANACON] importate
                    if (_ParserDb.listClientiTOUpdate.Count > 0)
                    {
                        // Writes all queued companies at once after the loop; the second argument
                        // true selects the company variant of this update.
                        _ParserDb.UpdDBClienti_SyncroDate(_ParserDb.listClientiTOUpdate, true);
                        Log.Write(null, false, false, $" - FINE Aggiornamento di n. " + _ParserDb.listClientiTOUpdate.Count.ToString() + $" record. - [ CLIENTI - COMPANY ]", "< SYNCRO >");
                    }

                }
                dt.Dispose();

                return true;
            }
            catch (Exception exept)
            {
                // Logs the failing company code and sets _isError, so the finally block still
                // saves the companies accepted before the failure.
                Log.Write(exept, false, true, $"ERRORE: (CompanyOffice_Procedure) - CompanyID: " + compId, "< SYNCRO ERRORE >");
                _isError = true;
                return false;
            }
            finally
            {
                // On the error path only, saves the partial list. On success it was already
                // written inside the try block, and the flag stays false. The non-short-circuit &
                // evaluates both operands.
                if ((_ParserDb.listClientiTOUpdate.Count > 0) & (_isError == true))
                {
                    _ParserDb.UpdDBClienti_SyncroDate(_ParserDb.listClientiTOUpdate, true);
                    Log.Write(null, false, false, $" - FINE Aggiornamento di n. " + _ParserDb.listClientiTOUpdate.Count.ToString() + $" record. - [ CLIENTI - COMPANY ]", "< SYNCRO >");
                }
            }
        }

        #endregion

        #region API - Reply Function


        /// <summary>
        /// Access check used by every procedure, limited to one real call per 60 minutes across the
        /// whole process. It returns the HTTP status as a numeric string ("0" for OK) followed by a
        /// message, or just ["0"] when the call is skipped.
        /// </summary>
        public List<string> GetResultRequest(string pUri)
        {
            List<string> _resultRequest = new List<string>();
            List<string> _resultOperation3 = new List<string>();
            string errorMessage = "";

            // The gate opens once 60 minutes have passed since the last real call. Example: last
            // call at 10:00, so a check at 10:59 returns ["0"] without calling, and a check at
            // 11:00 calls the server.
            if (DateTime.Now >= LastHourKnock.AddMinutes(60))
            {
                _resultOperation3 = _objNetData.CallAPI_SendData("", (pUri), PrimoParser.DatiAzienda.AZWToken, "", "company", "GET", false);
                // The error_msg value is taken from the response body before the status is
                // examined, so it is ready for any non-500 case.
                errorMessage = PrimoParser.GetKeyValue_FromJson(_resultOperation3[4].ToString(), "error_msg");

                // Maps the status name in element 2 to its numeric code, and OK to "0". A status
                // name not listed here adds nothing, so the message below becomes element 0.
                switch (_resultOperation3[2].ToString())
                {
                        case "Unauthorized":
                            _resultRequest.Add("401");
                            break;
                        case "RequestTimeout":
                            _resultRequest.Add("408");
                            break;
                        case "NotFound":
                            _resultRequest.Add("404");
                            break;
                        case "NoContent":
                            _resultRequest.Add("204");
                            break;
                        case "Found":
                            _resultRequest.Add("302");
                            break;
                        case "Conflict":
                            _resultRequest.Add("409");
                            break;
                        case "BadRequest":
                            _resultRequest.Add("400");
                            break;
                        case "Accepted":
                            _resultRequest.Add("202");
                            break;
                        case "Ambiguous":
                            _resultRequest.Add("300");
                            break;
                        case "Continue":
                            _resultRequest.Add("100");
                            break;
                        case "Forbidden":
                            _resultRequest.Add("403");
                            break;
                        case "OK":
                            _resultRequest.Add("0");
                            break;
                        case "InternalServerError":
                            _resultRequest.Add("500");
                            break;
                }

                // For 500 the second element is element 3 of the response; for every other status
                // it is error_msg from the body.
                if (_resultOperation3[2].ToString() == "InternalServerError")
                {
                    _resultRequest.Add(_resultOperation3[3].ToString());
                }
                else
                {
                    _resultRequest.Add(errorMessage);
                }

                // Only real calls move the gate forward, so skipped checks do not extend the wait.
                LastHourKnock = DateTime.Now;
            }
            else //Non eseguo call
            {
                // Skipped calls always return a single element, so callers must read element 1
                // only after a real call.
                _resultRequest.Add("0");
            }

            return _resultRequest;
        }

        #endregion

        #region Eventi


        /// <summary>
        /// Each call first processes the queued deletions and insertions, then either exports local
        /// events from the last six months or imports web events when the server-given delay has
        /// passed. The next call switches to the other direction. Sync dates of accepted events are
        /// written when pUpdDb is true.
        /// </summary>
        public bool EventsExport_Procedure(bool pUpdDb)
        {
            DataTable dt = new DataTable();
            string _jsonData = String.Empty;
            string _uri = String.Empty;
            List<string> _resultOperation3 = new List<string>();
            string _action = "";
            DateTime? startDate;
            startDate = new DateTime?();
            DateTime? endDate;
            endDate = new DateTime?();
            int recordId = 0;
            long serialDocument = 0;
            string _bodyDescriptionEvent = "";
            bool isManyRecords = false;

            try
            {
                // Both queue steps run on every call, before either direction; their results are
                // not used here.
                _ = _ParserDb.GetCodaEventi_Exp_ForDelete(_objNetData, true);
                _ = _ParserDb.GetCodaEventi_Exp_ForInserted(_objNetData);
                string currentSyncDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

                // Clears accepted events from the previous export before collecting new ones.
                _ParserDb.listEventiTOUpdate.Clear();


                if (isLocalToWeb)
                {
                    //Eseguo export locale-web-mobile...
                    var _StartDateExpEvents = DateTime.Now.AddMonths(-6);
                    // The export window starts six months before now, for example 15 September for
                    // a call on 15 March, and that date is passed as the query's date argument.
                    string _solaDataPerSitoExport = _StartDateExpEvents.ToString("yyyy-MM-dd HH:mm:ss");

                    Log.Write(null, false, false, $" *** Data Sincro Eventi  {_solaDataPerSitoExport} *** [ EVENTI ]", "< SYNCRO TO-WEB>");
                    dt = _ParserDb.GetDataForJson("EVENTI", _solaDataPerSitoExport);

                    if (dt.Rows.Count > 0)
                    {
                        // Above 100 rows the user gets a balloon warning; otherwise the on-form
                        // log gets the row count. Unlike the other procedures, the text is
                        // appended without a leading line break.
                        if ((dt.Rows.Count > 100) && (isManyRecords == false))
                        {
                            iconTray.DisplayBalloon("E' in corso la sincronizzazione di molti record. (EVENTI)" + Environment.NewLine + "Attendere il completamento delle operazioni!", "ATTESA...", 10000);
                            txtLogText.Text += " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - E' in corso la sincronizzazione di molti record. (EVENTI)" + Environment.NewLine + "Attendere il completamento delle operazioni!";
                            isManyRecords = true;
                        }
                        else
                        {
                            txtLogText.Text += " -- " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " - Procedura di sincronizzazione (EVENTI)" + Environment.NewLine + "(N. " + dt.Rows.Count + " dati da elaborare)";
                        }

                        foreach (DataRow dr in dt.Rows)
                        {
                            // Row times: an event with no row ID keeps its own end time. A
                            // treatment row ends its duration after the start, with 30 minutes
                            // when EVDURMIN is NULL.
                            startDate = new DateTime?(Convert.ToDateTime(dr["StartDateTime"]));
                            if (dr["EVROW_ID"] == DBNull.Value)
                            {
                                endDate = new DateTime?(Convert.ToDateTime(dr["EndDateTime"]));
                            }
                            else
                            {
                                // Example: a start at 10:00 with EVDURMIN 45 ends at 10:45; with
                                // NULL it ends at 10:30.
                                endDate = new DateTime?(((System.DateTime)startDate).AddMinutes(dr["EVDURMIN"] == DBNull.Value ? (double)30 : Convert.ToDouble(dr["EVDURMIN"])));

                            }

                            // A NULL EVENTID becomes -1 in this ID; EventID_Mast below reads the
                            // same column directly.
                            recordId = dr["EVENTID"] == DBNull.Value ? -1 : (int)dr["EVENTID"];

                            // A sale serial greater than 0 marks the event as Completed in the
                            // State field.
                            serialDocument = dr["EVSERDOC"] == DBNull.Value ? 0 : (int)dr["EVSERDOC"];
                            _bodyDescriptionEvent = dr["Body"] == DBNull.Value ? "" : (string)dr["Body"];
                            // Notes longer than 255 characters are cut to their first 254; notes
                            // of 255 or fewer pass unchanged.
                            _bodyDescriptionEvent = _bodyDescriptionEvent.Length > 255 ? _bodyDescriptionEvent.Substring(0, 254) : _bodyDescriptionEvent;

                            //Serializza i dati dell'evento
                            PRIMOSync_WebCalendar.DBManager.EventsCalendar _objEvents = new PRIMOSync_WebCalendar.DBManager.EventsCalendar
                            {
                                EventID = recordId,
                                EventID_Mast = (int)dr["EVENTID"],
                                Server_EventID = dr["W_EVENTID"] == DBNull.Value ? 0 : (int)dr["W_EVENTID"],
                                StartDateTime = Convert.ToDateTime(dr["StartDateTime"]),
                                EndDateTime = Convert.ToDateTime(dr["EndDateTime"]),
                                RowEvent = dr["EVROWORD"] == DBNull.Value ? 0 : (int)dr["EVROWORD"],
                                DescriptionEvent = ((string)dr["Subject"] + " " + (string)dr["Location"]).Replace(@"""", "'"),
                                Operator_Code = (int)dr["COD_OPERATORE"],
                                Resourse_Code = (int)dr["VAL_RISORSA"],
                                Section_Code = (string)dr["EVPLANNI"],
                                Customer_Type = dr["TIP_CONTO"] == DBNull.Value ? "" : (string)dr["TIP_CONTO"],
                                Customer_Code = dr["COD_CONTO"] == DBNull.Value ? "" : (string)dr["COD_CONTO"],
                                RowType = dr["EVTIPART"] == DBNull.Value ? "" : (string)dr["EVTIPART"],
                                Treatment_Code = dr["EVCODART"] == DBNull.Value ? "" : (string)dr["EVCODART"],
                                Treatment_Qty = dr["EVQUANTI"] != DBNull.Value ? Convert.ToInt16(dr["EVQUANTI"]) : 0,
                                Treatment_Duration = dr["EVDURMIN"] == DBNull.Value ? 0 : (int)dr["EVDURMIN"],
                                Treatment_RowID = dr["EVROW_ID"] == DBNull.Value ? 0 : (int)dr["EVROW_ID"],
                                Row_StartDateTime = Convert.ToDateTime(startDate),
                                Row_EndDateTime = Convert.ToDateTime(endDate),
                                State = (serialDocument > 0) ? "Completed" : "NotCompleted", //Eventi completati se esiste la serialvendita POS
                                EventNote = _bodyDescriptionEvent,
                            };

                            // POST only when the row has never been synced locally and has no
                            // server ID; otherwise PUT. A row in state "Deleted" overrides both
                            // with DELETE.
                            _action = (dr["WSDT"] == DBNull.Value && _objEvents.Server_EventID == 0) ? "POST" : "PUT";
                            if ((string)dr["StateEvent"] == "Deleted")
                            {
                                // Passo su DELETE
                                _action = "DELETE";
                            }

                            // Gestisco parti
                            _jsonData = _ParserDb.Events_ToJSON(_objEvents, _action, false);


                            if (_jsonData.Length > 0)
                            {
                                // The path carries the section, then the local row ID, then the
                                // server event ID (0 when not yet known).
                                _uri = _objNetData._mainUri + @"event/primo_desktop_info/primo/" + PrimoParser.DatiAzienda.IDAzienda + "/" + PrimoParser.DatiAzienda.IDAzienda + "/" + _objEvents.Section_Code;
                                _uri = _uri + "/" + (int)_objEvents.EventID; //Parte 1 di rigaEvento
                                _uri = _uri + "/" + (int)_objEvents.Server_EventID; //Parte 2 di eventoMaster
                                _resultOperation3 = _objNetData.CallAPI_SendData(_jsonData, (_uri), PrimoParser.DatiAzienda.AZWToken, Convert.ToString(_objEvents.EventID), "company", _action, false);
                                // Guarded against an empty result list before element 0 is read.
                                if (_resultOperation3.Count > 0)
                                {
                                    if (_resultOperation3[0] == "OK")
                                    {
                                        TableStructure.objEVENTI _objEventiRow = new TableStructure.objEVENTI();
                                        _objEventiRow.EventID = (int)_objEvents.EventID_Mast;
                                        _objEventiRow.EvRow_ID = (int)_objEvents.EventID;
                                        _objEventiRow.WSDT = currentSyncDateTime;
                                        // Marks the row as coming from the deleted table when
                                        // DeleteDateTime is set and not "0"; this is passed on
                                        // with the update.
                                        _objEventiRow.DeletedTable = (dr["DeleteDateTime"] == DBNull.Value || Convert.ToString(dr["DeleteDateTime"]) == "0") ? false : true;
                                        _ParserDb.listEventiTOUpdate.Add(_objEventiRow);
                                    }
                                }
                                _jsonData = "";
                            }
                            _action = "";
                            // The dates are cleared per row so that one event's times cannot carry
                            // into the next.
                            startDate = new DateTime?();
                            endDate = new DateTime?();
                        }
                        // With pUpdDb false the events are still sent, but nothing is written
                        // locally, so the same rows are offered again.
                        if ((pUpdDb == true) && (_ParserDb.listEventiTOUpdate.Count > 0))
                        {
                            _ParserDb.UpdDBEventi_SyncroDate(_ParserDb.listEventiTOUpdate);
                        }
                    }
                    dt.Dispose();

                    // Reached only without an exception, so a failed export is retried in the same
                    // direction next time.
                    isLocalToWeb = false;
                }
                else
                {
                    //Importo dal web solo se è trascorso l'intervallo indicato dal server
                    if (NextSync_FromWeb.Length == 0 || Convert.ToDateTime(NextSync_FromWeb) <= Convert.ToDateTime(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")))
                    {
                        // The import returns a delay in seconds that the server asks for before
                        // the next import.
                        short returnTimerWeb = _ParserDb.RequestWebEventi_Imp(_objNetData, true, currentSyncDateTime);

                        // A positive delay schedules the next import: now 10:00:00 plus 300 gives
                        // 10:05:00. Zero or negative stores now, so the next import pass runs
                        // again at once.
                        if (returnTimerWeb > 0)
                        {
                            NextSync_FromWeb = Convert.ToDateTime(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")).AddSeconds(returnTimerWeb).ToString();
                        }
                        else
                        {
                            NextSync_FromWeb = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                        }
                    }

                    // The next call exports again.
                    isLocalToWeb = true;
                }
                // True also when individual events were rejected; false only on a caught
                // exception.
                return true;
            }
            catch (Exception exept)
            {
                Log.Write(exept, false, true, "ERRORE: (Events_Procedure) ", "< SYNCRO ERRORE >");
                return false;
            }
        }
        #endregion



        #region Function Core

        /// <summary>
        /// Closes the application only when pause and force are explicitly false and close is true
        /// or unset. A null pause or force counts as true, which blocks closing. Example:
        /// pause=false, force=false, close=null closes; pause=null does nothing.
        /// </summary>
        private void CheckPriority(IniSettingsUtils.ParSyncro parSyncro)
        {
            if ((parSyncro.pause ?? true) == false)
            {
                if ((parSyncro.force ?? true) == false)
                {
                    if (parSyncro.close ?? true)
                    {
                        //Chiude l'applicazione
                        KillApp();
                    }
                }
            }
        }

        /// <summary>
        /// Resets the AZIONE/CLOSE flag to "F" in the INI file before exiting, so the next run does
        /// not read the close request and exit again.
        /// </summary>
        private void KillApp()
        {
            try
            {
                // Creo l'istanza della classe IniFileParser
                var parser = new FileIniDataParser();

                // Carico il contenuto del file INI
                var parsedData = parser.ReadFile(ParSyncroConfig.ParPath);

                // Aggiorno il valore
                parsedData["AZIONE"]["CLOSE"] = "F";

                // Salvo le modifiche nel file
                parser.WriteFile(ParSyncroConfig.ParPath, parsedData);

                // Exits only after the write succeeded. If reading or writing the INI throws, the
                // error is logged and the application keeps running, so the poll may try again on
                // its next tick.
                System.Environment.Exit(0);
            }
            catch (Exception ex)
            {
                Log.Write(ex, false, true, $"ERRORE: (Verifica parametri esterni) ", "ERRORE");
            }
        }

        /// <summary>
        /// Opens the log viewer; a false result from ShowLog is reported to the user as a missing
        /// log file or folder.
        /// </summary>
        private void picLogFile_Click(object sender, EventArgs e)
        {
            if (Log.ShowLog() == false)
            {
                MessageBox.Show("File Log o cartella non esistente!",
                                "Web Syncro Service",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation);
            }
        }
        #endregion
    }
}
