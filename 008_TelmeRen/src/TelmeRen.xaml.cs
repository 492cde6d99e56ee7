/*
 * Runs the main window of a periodic synchronization tool. A DispatcherTimer fires every SyncRange
 * minutes and starts a BackgroundWorker that calls Sync.StartSync, unless Helper.IsInRange says to
 * skip and no forced run is pending. A second timer ticks every second and runs another worker
 * that reads INI settings. Their pause, force and close flags skip the next run, start one now or
 * end the process, and the handled flag is written back as "F". The completion handler turns the
 * _exit, _skip and error state into counters, a tray balloon and a log line, then rearms both
 * timers. UI changes made from worker threads go through the dispatcher.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using MahApps.Metro.Controls;
using MahApps.Metro.Controls.Dialogs;
using TelmeRen.GeneralHelper;
using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Settings;
using TelmeRen.Utils.Controls;
using TelmeRen.Utils.Lib;
using System.Windows.Threading;
using TelmeRen.Synchronization;
using TelmeRen.Parser;
using ExportGoogleCalendar.SettingsIni;
using IniParser;

namespace TelmeRen
{
    /// <summary>
    /// Logica di interazione per TelmeRen.xaml
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        /// Performs the actual synchronization and refreshes statistics; it is shared by every run
        /// and never recreated.
        /// </summary>
        private Sync _sc = new Sync();
        private readonly DispatcherTimer _dispatcherTimer = new DispatcherTimer();
        private readonly DispatcherTimer _dispatcherTimerIni = new DispatcherTimer();
        public readonly BackgroundWorker worker = new BackgroundWorker();
        private readonly BackgroundWorker _workerIni = new BackgroundWorker();
        public MinimizeToTray iconTray;
        private bool _exit = false;
        private bool _skip = false;
        /// <summary>
        /// Set by the Sync button or an INI force request; worker_DoWork reads it to bypass the
        /// Helper.IsInRange check, then clears it.
        /// </summary>
        public bool forceSync = false;
        /// <summary>
        /// Static handle to the most recently constructed window.
        /// </summary>
        public static MainWindow AppWindow;

        public MainWindow()
        {
            InitializeComponent();
            AppWindow = this;
            AppDomain.CurrentDomain.UnhandledException += UnhandledExceptionTrapper;
            iconTray = new MinimizeToTray(this);

            ViewModelClass.Instance = new ViewModelClass();

            DataContext = ViewModelClass.Instance;
            // Do the work.
            worker.DoWork += worker_DoWork;

            // Report the results.
            worker.RunWorkerCompleted += worker_RunWorkerCompleted;

            // Permette di cancellare l'operazione.
            worker.WorkerSupportsCancellation = true;

            // Do the work.
            _workerIni.DoWork += workerIni_DoWork;
            // Report the results.
            _workerIni.RunWorkerCompleted += workerIni_RunWorkerCompleted;
            // Permette di cancellare l'operazione.
            _workerIni.WorkerSupportsCancellation = true;

            // Without valid settings the constructor stops here, so neither timer is armed; the
            // worker handlers are still attached, so Save can start the system later.
            if (!Configuration.ReadSettings()) return;

            ViewModelClass.Instance.NextSynchronization = CScheduler.GetNextSync();

            ReadIni();
            
            StartSystem();
            
        }

        #region Synchronization
        /// <summary>
        /// With force false and the worker idle, this rearms the periodic timer. With force true, a
        /// running worker prompts the user to cancel it, and an idle one starts a run at once. When
        /// force is false and a run is in progress, nothing happens, because the completion handler
        /// calls this method again.
        /// </summary>
        public async void StartSystem(bool force = false)
        {
            if (!force)
            {
                if (!worker.IsBusy)
                {
                    _dispatcherTimer.Stop();
                    // Removing the handler before adding it keeps exactly one subscription,
                    // however often this method runs.
                    _dispatcherTimer.Tick -= SyncEvents_Tick;
                    _dispatcherTimer.Tick += SyncEvents_Tick;
                    // SyncRange is in minutes, so a value of 30 gives one run every 30 minutes,
                    // counted from this restart.
                    _dispatcherTimer.Interval = TimeSpan.FromMinutes(ViewModelClass.Instance.SyncRange);
                    _dispatcherTimer.Start();
                }
            }
            else if (worker.IsBusy)
            {
                MessageDialogResult result = await DialogManager.ShowMessageAsync(this, "Attenzione", "È in corso una sincronizzazione, annullarla?", MessageDialogStyle.AffirmativeAndNegative, Configuration.DialogSettings);

                if (result == MessageDialogResult.Affirmative)
                {
                    ViewModelClass.Instance.LogCollection.Insert(0, new global::TelmeRen.Resources.UI.Controls.Models.Log { Ora = DateTime.Now.ToString(), Messaggio = "Annullamento sincronizzazione." });
                    Sync.IsEnabled = false;
                    ManualSync(false);
                }
            }
            else
            {
                ManualSync(true);
            }
        }

        /// <summary>
        /// Both paths stop the timer. CancelAsync only raises the worker's cancellation request.
        /// With firstExecution false, _exit makes the completion handler report the run as
        /// cancelled. With firstExecution true, a new run starts.
        /// </summary>
        private void ManualSync(bool firstExecution = true)
        {
            _dispatcherTimer.Stop();
            worker.CancelAsync();

            if (!firstExecution)
            {
                _exit = true;
            }
            else
            {
                worker.RunWorkerAsync();
            }
        }

        private void SyncEvents_Tick(object sender, EventArgs e)
        {
            ChangeControlSyncStatus();
            worker.RunWorkerAsync();
        }

        /// <summary>
        /// Runs on a thread-pool thread, so UI updates go through ChangeControlSyncStatus, which
        /// posts to the dispatcher.
        /// </summary>
        private void worker_DoWork(object sender, DoWorkEventArgs e)
        {
            ChangeControlSyncStatus();
            _dispatcherTimer.Stop();

            if (forceSync || !Helper.IsInRange)
            {
                forceSync = false;

                if (CyvevioDB.Start())
                {
                    // Pausing the INI timer keeps the one-second checks idle while the sync runs;
                    // the completion handler restarts it.
                    _dispatcherTimerIni.Stop();
                    _sc.StartSync(worker, e);
                }
                else
                {
                    Log.Write("Non è stato possibile avviare la sincronizzazione.", true);
                    // An exception thrown here reaches worker_RunWorkerCompleted as e.Error, which
                    // leads to the "failed" branch.
                    throw new InvalidOperationException("Non è stato possibile avviare la sincronizzazione.");
                }
            }
            else
            {
                // No sync runs; the flag makes the completion handler report a skip instead of a
                // success.
                _skip = true;
            }
        }

        /// <summary>
        /// Branch order matters. A cancellation set through _exit wins over a skip or an error, and
        /// an error is counted as skipped through NextScheduling(false, true). Each path then
        /// restarts the INI timer and calls StartSystem, which rearms the periodic timer because
        /// the worker is no longer busy.
        /// </summary>
        private void worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            string message = "Sincronizzazione annullata.";

            if (_exit)
            {
                iconTray.DisplayBalloon(message, null);
                Sync.IsEnabled = true;
                // Passing the current _exit value (true) matters because the field is reset on the
                // next line, before the posted NextScheduling delegate runs.
                NextScheduling(_exit, false);
                _exit = false;
            }
            else if (_skip)
            {
                message = "Sincronizzazione saltata.";
                iconTray.DisplayBalloon(message, null);
                NextScheduling(_exit, _skip);
                _skip = false;
            }
            else if (e.Error != null)
            {
                message = "Sincronizzazione non riuscita.";
                Log.Write(e.Error, false);
                iconTray.DisplayBalloon(message, null);
                NextScheduling(false, true);
            }
            else
            {
                message = "Sincronizzazione completata con successo!";
                iconTray.DisplayBalloon(message, null);
                NextScheduling(false, false);
            }

            _dispatcherTimerIni.Start();
            StartSystem();
            Log.Write(message, false);

            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Any exception that escapes on any thread is logged, and the process ends with exit code
        /// 1.
        /// </summary>
        private static void UnhandledExceptionTrapper(object sender, UnhandledExceptionEventArgs e)
        {
            Log.Write((Exception)e.ExceptionObject, false);
            Environment.Exit(1);
        }
        #endregion

        #region Controls
        /// <summary>
        /// Can be called from the worker thread, so the changes are queued on the UI dispatcher at
        /// background priority and may apply after the run has begun.
        /// </summary>
        private void ChangeControlSyncStatus()
        {
            Action delegateVoid = () => {
                ViewModelClass.Instance.LogCollection.Clear();
                iconTray.SetTrayTitle("Sincronizzazione in corso...");
                //MainWindow pointer.
                Sync.Content = "Ferma sincronizzazione";
                CSettings.IsEnabled = false;
                //MainWindow pointer.
                Save.IsEnabled = false;
            };

            Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Background, delegateVoid);
        }

        /// <summary>
        /// The parameters shadow the fields of the same name. The delegate captures these values,
        /// so resetting the fields after the call does not change which counter is incremented.
        /// SyncExecuted always increases, plus exactly one of SyncDeleted, SyncSkipped or
        /// SyncCompleted.
        /// </summary>
        private void NextScheduling(bool _exit = false, bool _skip = false)
        {
            Action delegateVoid = () => {
                UpdateSettings();
                //MainWindow pointer.
                Sync.Content = "Esegui sincronizzazione";
                ViewModelClass.Instance.SyncLast = DateTime.Now.ToString();
                ViewModelClass.Instance.SyncExecuted++;

                if (_exit)
                {
                    ViewModelClass.Instance.SyncDeleted++;
                }
                else if (_skip)
                {
                    ViewModelClass.Instance.SyncSkipped++;
                }
                else
                {
                    ViewModelClass.Instance.SyncCompleted++;
                }

                _sc.UpdateStat();

                CSettings.IsEnabled = true;
                //MainWindow pointer.
                Save.IsEnabled = true;
            };

            Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Background, delegateVoid);
        }

        private void UpdateSettings()
        {
            string nextSync = CScheduler.GetNextSync();

            ViewModelClass.Instance.NextSynchronization = nextSync;
            ViewModelClass.Instance.SynchronizationRange = CScheduler.GetSyncRange();
            iconTray.SetTrayTitle("Prossima sincronizzazione: " + nextSync);
        }

        /// <summary>
        /// Async void with no caller awaiting it: callers go on while the dialog is still shown.
        /// </summary>
        public async void DisplayPopup(ResultValidation type)
        {
            if (type.Status)
            {
                await DialogManager.ShowMessageAsync(this, "Info", "Impostazioni salvate con successo!");
            }
            else
            {
                if (!string.IsNullOrEmpty(type.Info))
                {
                    await DialogManager.ShowMessageAsync(this, "Attenzione!", "Si è verificato un errore! Descrizione: " + type.Info);
                }
                else
                {
                    await DialogManager.ShowMessageAsync(this, "Attenzione!", "Si è verificato un errore!");
                }
            }
        }

        private void ClearSyngLog_Click(object sender, RoutedEventArgs e)
        {
            ViewModelClass.Instance.LogCollection.Clear();
        }

        private void Undone_Click(object sender, RoutedEventArgs e)
        {
            WindowState = WindowState.Minimized;
        }

        /// <summary>
        /// Settings are stored and the result is shown. Only on success are the schedule display
        /// refreshed and both timers rearmed from now.
        /// </summary>
        private void Save_Click(object sender, RoutedEventArgs e)
        {
            ResultValidation tempSet = Configuration.StoreSettings();

            DisplayPopup(tempSet);

            if (tempSet.Status)
            {
                UpdateSettings();
                ReadIni();
                StartSystem();
            }
        }

        /// <summary>
        /// Reading the settings again guards against running before configuration. forceSync makes
        /// the run ignore Helper.IsInRange.
        /// </summary>
        private void Sync_Click(object sender, RoutedEventArgs e)
        {
            if (Configuration.ReadSettings())
            {
                forceSync = true;
                StartSystem(true);
            }
            else
            {
                DisplayPopup(new ResultValidation { Info = "È necessario configurare il programma prima di eseguire la sincronizzazione." });
            }
        }

        private void ShowLog_Click(object sender, RoutedEventArgs e)
        {
            if (!Log.ShowLog())
            {
                DisplayPopup(new ResultValidation { Info = "File Log o cartella non esistente!" });
            }
        }
        #endregion

        #region Events

        /// <summary>
        /// Closing is always cancelled and the window is minimized instead, so the process ends
        /// only through an INI close request, an unhandled exception or something outside this
        /// class.
        /// </summary>
        private void MetroWindow_Closing(object sender, CancelEventArgs e)
        {
            e.Cancel = true;
            WindowState = WindowState.Minimized;
        }

        private void ReadIni()
        {
            _dispatcherTimerIni.Stop();
            _dispatcherTimerIni.Tick -= CheckIni_Tick;
            _dispatcherTimerIni.Tick += CheckIni_Tick;
            _dispatcherTimerIni.Interval = TimeSpan.FromSeconds(1);
            _dispatcherTimerIni.Start();
        }

        /// <summary>
        /// Reading is skipped while either worker is busy, so INI reads never overlap each other or
        /// a running sync. Such a tick is simply lost, and the next one follows a second later.
        /// </summary>
        private void CheckIni_Tick(object sender, EventArgs e)
        {
            if (!worker.IsBusy && !_workerIni.IsBusy)
            {
                _workerIni.RunWorkerAsync();
            }
            else
            {
                Console.WriteLine("Uno dei BackgroundWorker è impegnato.");
            }
        }

        private void workerIni_DoWork(object sender, DoWorkEventArgs e)
        {
            //Parametri Synchro Init
            var IniData = new IniSettingsManager().IniReader();
            // A null result from IniReader means no action is taken on this tick.
            if (IniData != null)
            {
                CheckPriority(IniData); // Check priopità di esecuzione
            }
        }

        private void workerIni_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {

        }

        /// <summary>
        /// Change ini || Sync
        /// </summary>
        /// <param name="parSyncro"></param>
        private void CheckPriority(IniSettingsManager.ParSyncro parSyncro)
        {
            // A null flag counts as set because of "?? true". Only the first matching flag is
            // handled, checked in the order pause, force, close, so a pending pause hides a force
            // or close request.
            if (parSyncro.pause ?? true) // Skip Sync
            {
                SkipSync();
            }
            else if (parSyncro.force ?? true) // Force Sync
            {
                forceSync = true;
                ForceSync();
            }
            else if (parSyncro.close ?? true) // Close App
            {
                KillApp();
            }
        }

        /// <summary>
        /// Runs on the INI worker thread. While no sync is running, it restarts the period from now
        /// and records a skipped run, then writes PAUSE back as "F". Any failure, such as a missing
        /// or unreadable file, is only logged.
        /// </summary>
        private void SkipSync()
        {
            try {
                if (!worker.IsBusy)
                {
                    _dispatcherTimer.Stop();
                    _dispatcherTimer.Interval = TimeSpan.FromMinutes(ViewModelClass.Instance.SyncRange);
                    _dispatcherTimer.Start();

                    NextScheduling(false, true);

                    var parser = new FileIniDataParser();
                    var parsedData = parser.ReadFile(ParSyncroConfig.ParPath);
                    parsedData["AZIONE"]["PAUSE"] = "F";
                    parser.WriteFile(ParSyncroConfig.ParPath, parsedData);

                }
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
            }
        }

        /// <summary>
        /// The worker is started on the UI thread with Dispatcher.Invoke, and only after FORCE has
        /// been written back as "F". If a sync is already running, the request is left in place and
        /// nothing is done.
        /// </summary>
        private void ForceSync()
        {
            try
            {
                // verify worker busy
                if (!worker.IsBusy)
                {
                    var parser = new FileIniDataParser();
                    var parsedData = parser.ReadFile(ParSyncroConfig.ParPath);
                    parsedData["AZIONE"]["FORCE"] = "F";
                    parser.WriteFile(ParSyncroConfig.ParPath, parsedData);
                    Application.Current.Dispatcher.Invoke(new Action(() => worker.RunWorkerAsync()));
                    
                }
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
            }
        }

        /// <summary>
        /// Only while no sync is running, CLOSE is written back as "F" and the process ends with
        /// exit code 0. If a run is in progress, the request stays pending.
        /// </summary>
        private void KillApp()
        {
            try
            {
                // verify worker busy
                if (!worker.IsBusy)
                {
                    var parser = new FileIniDataParser();
                    var parsedData = parser.ReadFile(ParSyncroConfig.ParPath);
                    parsedData["AZIONE"]["CLOSE"] = "F";
                    parser.WriteFile(ParSyncroConfig.ParPath, parsedData);
                    Environment.Exit(0);
                    
                }
            }
            catch (Exception ex)
            {
                Log.Write(ex, false);
            }
        }
        #endregion
    }
}
