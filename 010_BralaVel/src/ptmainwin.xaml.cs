/*
 * Runs the tray-resident main window that polls a shared table and two message queues, then sends
 * the pending SMS and emails. Two one-second DispatcherTimers take turns. The queue timer stops
 * itself, imports the shared table and both queues, and then starts the send timer. The send timer
 * stops itself and calls OnTimerSend, which runs OnTimerSms and then OnTimerEmail and may email a
 * failure summary before polling resumes. BIsWorkingOnCodaPrimo and BIsWorkingOnSendSms act as
 * busy guards, because modal dialogs run a nested message loop in which timer ticks still fire.
 * Most error handlers end in Hide_Click, which stops the send timer and restarts the queue timer,
 * so polling continues after a failure.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using BralaVel.UserCtrl;
using System.Collections.ObjectModel;
using System.Windows.Threading;
using BralaVel.Class;
using SMStrend;
using BralaVel.Status;
using System.Data.OleDb;
using BralaVel.Dlg;
using BralaVel.DbMngr;
using System.Windows.Input;
using BralaVel.DbWrapper;
using BralaVel.CustomControl;
using System.Windows.Media;
using System.Diagnostics;
using BralaVel.Utility;
using BralaVel.Support;
using System.Windows.Forms;

namespace BralaVel
{
    /// <summary>
    /// Finestra principale del tool.
    /// </summary>
    public partial class PTMainWin : Window
    {
        #region Private Members

        private const int CTIMER_CODA = 1;
        private const int CTIMER_SEND = 1;
        /// <summary>
        /// Age limit in hours: OnTimerSms skips a pending message created more than 24 hours
        /// earlier. The same value is also passed as the width and height of the tray icon.
        /// </summary>
        private const int CN_DELAY_HOURS = 24;
        private const int CTIMER_POPUP = 5000;


        private eStartTab m_ePreviousStartTab = eStartTab.NotDefined;
        private eStartTab m_eStartTab = eStartTab.NotDefined;
        /// <summary>
        /// Figures of the last SMS run that reached its summary. OnTimerSms only ever replaces the
        /// whole object, at the end of a run, and never edits it. That is what lets OnTimerSend
        /// spot a new run by comparing references.
        /// </summary>
        private CPTBalloonDetail m_cBallDetail;
        /// <summary>
        /// Figures of the last email run that reached its summary. Like m_cBallDetail, OnTimerEmail
        /// only ever replaces it as a whole.
        /// </summary>
        private CPTBalloonEmailDetail m_cBallEmailDetail;
        /// <summary>
        /// Polls the shared table and the queues every second. It starts in CreateTimer, and its
        /// own tick stops it while the queue work runs.
        /// </summary>
        private DispatcherTimer m_cTimerCoda;
        /// <summary>
        /// Created stopped. Only the end of a successful queue tick starts it, and its own tick
        /// stops it at once, so there is one send pass per queue pass.
        /// </summary>
        private DispatcherTimer m_cTimerSend;
        /// <summary>
        /// True while m_cTimerCoda_Tick imports the queues. The finally block of that tick sets it
        /// back to false.
        /// </summary>
        private bool m_bIsWorkingOnCodaPrimo;
        /// <summary>
        /// True while OnTimerSms or OnTimerEmail works. Every tick handler and both send runs
        /// return early while it is set, and this is what keeps ticks fired inside a modal dialog's
        /// nested loop from starting a second run.
        /// </summary>
        private bool m_bIsWorkingOnSendSms;
        /// <summary>
        /// Starts true. The first queue tick that gets through both imports clears it.
        /// </summary>
        private bool m_bIsPrimaLetturaCoda = true;
        private NotifyIcon m_notifyicon;
        private System.Windows.Forms.ContextMenu m_menu;
        /// <summary>
        /// Last row read from the shared table. It is refilled by ref before each use, and its
        /// NStartTab drives SetStartTabFromComunica.
        /// </summary>
        private CPTTblComUnica m_cTblCom = null;

        #endregion

        #region Public Properties

        public eStartTab PreviousStartTab
        {
            set { this.m_ePreviousStartTab = value; }
            get { return this.m_ePreviousStartTab; }
        }

        /// <summary>
        /// Panel that the frame shows. SetCurrentTabState reads it; SetStartTabFromComunica and the
        /// Sms and Email buttons set it.
        /// </summary>
        public eStartTab StartTab
        {
            set { this.m_eStartTab = value; }
            get { return this.m_eStartTab; }
        }

        public DispatcherTimer CTimerCoda
        {
            get { return m_cTimerCoda; }
            set { m_cTimerCoda = value; }
        }

        public DispatcherTimer CTimerSend
        {
            get { return m_cTimerSend; }
            set { m_cTimerSend = value; }
        }

        public bool BIsWorkingOnCodaPrimo
        {
            get { return m_bIsWorkingOnCodaPrimo; }
            set { m_bIsWorkingOnCodaPrimo = value; }
        }

        public bool BIsWorkingOnSendSms
        {
            get { return m_bIsWorkingOnSendSms; }
            set { m_bIsWorkingOnSendSms = value; }
        }

        public System.Windows.Forms.NotifyIcon Notifyicon
        {
            get { return m_notifyicon; }
            set { m_notifyicon = value; }
        }

        #endregion

        #region Public Classes

        /// <summary>
        /// Pairs a message record with the log text to write for it. OnTimerSms collects these
        /// during its send loop and writes the logs only after the loop ends.
        /// </summary>
        public class InvioLog
        {
            private CPTInvii m_cInvio;
            private string m_csMsg;

            public InvioLog(CPTInvii cInvio, string csMsg)
            {
                this.m_cInvio = cInvio;
                this.m_csMsg = csMsg;
            }

            public CPTInvii CInvio
            {
                get { return this.m_cInvio; }
                set { this.m_cInvio = value; }
            }

            public string CsMsg
            {
                get { return this.m_csMsg; }
                set { this.m_csMsg = value; }
            }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Inizializza la finestra principale e le sue variabili.
        /// </summary>
        public PTMainWin()
        {
            InitializeComponent();
            try
            {
                eStato ePrimoStatus = eStato.SUCCESS;
                // The app runs only while CPTSupport.IsPrimoWorking holds. If it does not, the
                // connection for the configured DB type is closed and the application shuts down
                // before any timer exists.
                if (!CPTSupport.IsPrimoWorking())
                {
                    // CsDBType "0" selects the Access-named methods. Here any other value closes
                    // through CloseMsSQLConnection.
                    if (App.g_cDoc.CsDBType == "0")
                        App.g_cDbMngr.CloseMsAccConnection();
                    else
                        App.g_cDbMngr.CloseMsSQLConnection();
                    System.Windows.Application.Current.Shutdown();
                    return;
                }

                // Shows the current company first. Its status survives only if CsDBType is neither
                // "0" nor "1", because the import below overwrites it.
                ePrimoStatus = LoadAziende();
                this.BIsWorkingOnCodaPrimo = false;
                this.BIsWorkingOnSendSms = false;
                // Signals that the app is running before the first read of the shared table.
                App.g_cDbMngr.SignalBralaVelWorking();

                // Fills m_cTblCom. SetStartTabFromComunica at the end of the constructor reads it,
                // so a failed read must stop startup.
                if(App.g_cDoc.CsDBType == "0")
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica(ref m_cTblCom);
                else if (App.g_cDoc.CsDBType == "1")
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica_SQL(ref m_cTblCom);

                // INVALID_PARAMETER ends the app without a message. Any other non-success status
                // shows a message first and then shuts down.
                if (ePrimoStatus == eStato.INVALID_PARAMETER)
                {
                    if (App.g_cDoc.CsDBType == "0")
                        App.g_cDbMngr.CloseMsAccConnection();
                    else
                        App.g_cDbMngr.CloseMsSQLConnection();
                    System.Windows.Application.Current.Shutdown();
                    return;
                }

                if (ePrimoStatus != eStato.SUCCESS)
                {
                    System.Windows.MessageBox.Show("Impossibile comunicare con tabella COM_UNICA. Definire azienda corrente.");
                    if (App.g_cDoc.CsDBType == "0")
                        App.g_cDbMngr.CloseMsAccConnection();
                    else if (App.g_cDoc.CsDBType == "1")
                        App.g_cDbMngr.CloseMsSQLConnection();
                    System.Windows.Application.Current.Shutdown();
                    return;
                }

                // The timers exist before the window hides. Only the queue timer is running, and
                // the poll cycle begins one second later.
                this.CreateTimer();
                this.CreateNotificationAreaIcon();
                // Publishes this window in App.g_cDoc.CMainWindow for code that reaches it there.
                App.g_cDoc.CMainWindow = this;
                // Startup leaves the window hidden and minimized. SetStartTabFromComunica(true)
                // below shows it again only if the table asks for panel 1 or 2.
                this.Hide();
                this.WindowState = WindowState.Minimized;
                this.SetStartTabFromComunica(true);
                // Stores the connection state at startup, so m_cTimerSend_Tick signals and warns
                // only when it changes.
                App.g_cDoc.BOldInternetState = CPTSupport.IsConnectedToInternet();
                if (CPTSupport.IsConnectedToInternet())
                    App.g_cDbMngr.SignalBralaVelInternetWorkingAndCredit();
                else
                    App.g_cDbMngr.SignalBralaVelInternetNotWorkingAndCredit();

                this.SetStatoLibero();
            }
            catch (Exception ex)
            {
                // A startup exception is logged and shown. Hide_Click then starts the queue timer
                // if CreateTimer already ran, and ActivateTimer's null checks cover the case where
                // it did not.
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
        }

        /// <summary>
        /// Ricava l'indice della tab di avvio da db.
        /// </summary>
        /// <param name="nIndex">Indice della tab.</param>
        public void GetStartTabByIndex(int nIndex)
        {
            // 1 selects Sms and 2 selects Email. Any other value leaves StartTab as it was.
            if (nIndex == 1)
                StartTab = eStartTab.Sms;
            if (nIndex == 2)
                StartTab = eStartTab.Email;
        }

        /// <summary>
        /// Carica le aziende.
        /// </summary>
        public eStato LoadAziende()
        {
            try
            {
                // Shows only the current company, as a one-item list. With no current company the
                // list is left as it is and SUCCESS is returned.
                if (App.g_cDoc.CAziendaCorrente != null)
                {
                    List<CPTAzienda> cListAzienda = new List<CPTAzienda>();
                    cListAzienda.Add(App.g_cDoc.CAziendaCorrente);
                    this.m_cListViewAziende.ItemsSource = null;
                    this.m_cListViewAziende.ItemsSource = cListAzienda;
                }
            }
            catch (Exception ex)
            {
                // An exception hides the window and returns EX_GET_AZIENDE. The timer finally
                // blocks call this without checking the status.
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EX_GET_AZIENDE;
            }
            return eStato.SUCCESS;
        }
        #endregion

        #region Timer and Clock Methods

        /// <summary>
        /// Crea i timer di lettura coda e di invio.
        /// </summary>
        private void CreateTimer()
        {
            // The queue timer starts here and keeps running. The send timer below is only created;
            // m_cTimerCoda_Tick starts it.
            CTimerCoda = new DispatcherTimer();
            CTimerCoda.Tick += new EventHandler(m_cTimerCoda_Tick);
            CTimerCoda.Interval = new TimeSpan(0, 0, 1); // Una volta ogni secondo
            CTimerCoda.Start();

            CTimerSend = new DispatcherTimer();
            CTimerSend.Tick += new EventHandler(m_cTimerSend_Tick);
            CTimerSend.Interval = new TimeSpan(0, 0, 1);
        }

        /// <summary>
        /// Callback Timer lettura coda primo.
        /// </summary>
        /// <param name="sender">Timer.</param>
        /// <param name="e">Parametri del messaggio.</param>
        private void m_cTimerCoda_Tick(object sender, EventArgs e)
        {
            try
            {
                // The label switches to Occupato even when the tick returns early. The finally
                // block sets it back to Libero every second.
                SetStatoOccupato();
                // If a send run, an import or a deletion is under way, for example during a modal
                // dialog's nested loop, the tick returns without stopping the timer. It then
                // simply tries again one second later.
                if (BIsWorkingOnCodaPrimo || BIsWorkingOnSendSms || App.g_cDoc.BIsDeleting)
                {
                    return;
                }

                // Stopped before any work, so no second tick enters while this one runs. The send
                // cycle or Hide_Click restarts it.
                CTimerCoda.Stop();
                // Checked on each tick, so the app shuts down within about a second of that
                // process stopping.
                if (!CPTSupport.IsPrimoWorking())
                {
                    if (App.g_cDoc.CsDBType == "0")
                        App.g_cDbMngr.CloseMsAccConnection();
                    else
                        App.g_cDbMngr.CloseMsSQLConnection();
                    System.Windows.Application.Current.Shutdown();
                    return;
                }

                BIsWorkingOnCodaPrimo = true;
                BIsWorkingOnSendSms = false;
                eStato ePrimoStatus = eStato.SUCCESS;

                // Re-read on each tick, so a panel request written into the shared table is seen
                // within about a second.
                if (App.g_cDoc.CsDBType == "0")
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica(ref m_cTblCom);
                else
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica_SQL(ref m_cTblCom);

                // A non-zero panel code in the table shows the window and may switch the panel
                // (see SetStartTabFromComunica). The status returned is not checked here.
                ePrimoStatus = SetStartTabFromComunica(false);

                List<string> cListaSmsNonCancellati = null;
                eStato eStatusSms;

                // Imports the SMS queue. Per the alert below, the out list holds the entries that
                // could not be removed from the source queue.
                if (App.g_cDoc.CsDBType == "0")
                    eStatusSms = App.g_cDbMngr.ImportCodaSmsPrimo(out cListaSmsNonCancellati);
                else
                    eStatusSms = App.g_cDbMngr.ImportCodaSmsPrimo_SQL(out cListaSmsNonCancellati);

                // A failed import is reported and the window hidden, but the tick still goes on to
                // the email queue.
                if (eStatusSms == eStato.IMPORT_FROM_COMUNICA_FAILED)
                {
                    System.Windows.MessageBox.Show("Comunicazione tra Primo e BralaVel Fallita: Controllare la tabella com_unica.");
                    Hide_Click(null, null);
                }

                // Each entry goes on its own line. For example, entries "a" and "b" add "a\nb\n"
                // after the intro text of the alert.
                if (cListaSmsNonCancellati.Count > 0)
                {
                    String csErroriSms = String.Empty;
                    for (int i = 0; i < cListaSmsNonCancellati.Count; i++)
                        csErroriSms += cListaSmsNonCancellati[i] + "\n";
                    MessageBoxCst.ShowAlert("BralaVel", "Errori nello svuotamento della coda di Primo", "I seguenti sms non sono stati cancellati dalla coda di Primo: \n" + csErroriSms);
                    Hide_Click(null, null);
                }

                List<string> cListaEmailNonCancellate = null;
                List<string> cListaEmailHtmlPathNonCancellate = null;

                // One method serves both DB types for the email queue. EMPTY_ROWS counts as
                // success on the next line.
                eStato eStatusEmail = App.g_cDbMngr.ImportEmail(out cListaEmailNonCancellate, out cListaEmailHtmlPathNonCancellate);
                if (eStatusEmail != eStato.SUCCESS && eStatusEmail != eStato.EMPTY_ROWS)
                {
                    String csErroriEmail = String.Empty;
                    for (int i = 0; i < cListaEmailNonCancellate.Count; i++)
                        csErroriEmail += cListaEmailNonCancellate[i] + "\n";
                    MessageBoxCst.ShowAlert("BralaVel", "Errori nello svuotamento della coda di Primo", "Le seguenti email non sono state cancellate dalla coda di Primo: \n" + csErroriEmail);
                    Hide_Click(null, null);
                }

                // Cleared before the send timer starts, because the send handlers return early
                // while it is set.
                BIsWorkingOnCodaPrimo = false;

                // The condition holds on the first pass, when the flag is still true, or whenever
                // a queue had rows. So after the first tick that reaches this point, the flag is
                // false.
                if (eStatusSms != eStato.EMPTY_ROWS ||
                    eStatusEmail != eStato.EMPTY_ROWS || m_bIsPrimaLetturaCoda)
                    m_bIsPrimaLetturaCoda = false;

                // invio pendenti
                CTimerSend.Start();
            }            
            catch (Exception ex)
            {
                // An exception skips starting the send timer. Hide_Click instead stops that timer
                // and restarts this one, so polling goes on.
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
            finally
            {                
                // Runs on every exit, including the early busy return, so the label, the import
                // flag and the company list are reset on each tick.
                SetStatoLibero();
                BIsWorkingOnCodaPrimo = false;
                LoadAziende();
            }
        }

        /// <summary>
        /// Effettua l'update dei messaggi come inviati.
        /// </summary>
        /// <returns></returns>
        private eStato SettaStatoMessaggiInviati()
        {
            try
            {
                // The status of SetListInviiRealmenteInviati is not passed on. The method returns
                // SUCCESS unless the call throws.
                eStato eStatus = CPTInviiMngr.SetListInviiRealmenteInviati();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EXCEPTION_ERROR;
            }
            return eStato.SUCCESS;
        }

        /// <summary>
        /// Callback Timer invio messaggi.
        /// </summary>
        /// <param name="sender">Timer.</param>
        /// <param name="e">Parametri del messaggio.</param>
        private void m_cTimerSend_Tick(object sender, EventArgs e)
        {
            // Stopped at once, so there is one send pass per queue pass. Only the next
            // m_cTimerCoda_Tick starts it again.
            CTimerSend.Stop();
            ObservableCollection<CPTInvii> cListInvii = null;
            List<CPTEmail> cListEmail = null;

            // These lists only decide whether the send cycle runs. OnTimerSms and OnTimerEmail
            // each reload their own list.
            eStato eRes = CPTInviiMngr.GetListInviiPendenti(CPTSuppDb.NMaxFallimenti, ref cListInvii);
            eStato eResMail = CPTEmailMngr.GetListEmailInAttesa(ref cListEmail);

            // With nothing pending in either queue, polling resumes at once and the connection
            // state is left alone.
            if (eRes == eStato.EMPTY_ROWS && eResMail == eStato.EMPTY_ROWS)
            {
                CTimerCoda.Start();
                return;
            }
            else
            {
                /********************* CHECK INTERNET PER CARICAMENTO CREDITI ****************/
                bool bNewInternet = CPTSupport.IsConnectedToInternet();
                // Acts only when connectivity differs from the stored state. Example: stored true
                // and now offline. The not-working signal is sent, the balloon warns once, and the
                // stored state becomes false, so later offline ticks stay silent.
                if (App.g_cDoc.BOldInternetState != bNewInternet)
                {
                    if (CPTSupport.IsConnectedToInternet())
                        App.g_cDbMngr.SignalBralaVelInternetWorkingAndCredit();
                    else
                    {
                        App.g_cDbMngr.SignalBralaVelInternetNotWorkingAndCredit();
                        if (App.g_cDoc.BOldInternetState != CPTSupport.IsConnectedToInternet())
                        {
                            Notifyicon.ShowBalloonTip(7000, "BralaVel - Invio Messaggi", "Connessione internet non disponibile. Non sarà possibile inviare messaggi.", ToolTipIcon.Warning);
                            App.g_cDoc.BOldInternetState = CPTSupport.IsConnectedToInternet();
                        }
                    }
                    App.g_cDoc.BOldInternetState = bNewInternet;
                }

                // Runs both send steps. The status it returns decides whether this pass ends
                // normally or through the exception path below.
                eStato eTimerSendStatus = OnTimerSend();
                try
                {
                    // IsPrimoWorking failed during a send step, and the app shuts down.
                    if (eTimerSendStatus == eStato.PRIMO_NOT_WORKING)
                    {
                        App.g_cDbMngr.CloseMsAccConnection();
                        System.Windows.Application.Current.Shutdown();
                        return;
                    }
                    // The stored state was refreshed just above. So this warns only if the
                    // connection dropped while OnTimerSend ran.
                    if (!CPTSupport.IsConnectedToInternet())
                    {
                        if (App.g_cDoc.BOldInternetState != CPTSupport.IsConnectedToInternet())
                        {
                            Notifyicon.ShowBalloonTip(7000, "BralaVel - Invio Messaggi", "Connessione internet non disponibile. Non sarà possibile inviare messaggi.", ToolTipIcon.Warning);
                            App.g_cDoc.BOldInternetState = CPTSupport.IsConnectedToInternet();
                        }
                    }

                    // These outcomes end the pass normally. Any other status, for example
                    // EX_SEND_EMAIL, IMPORT_FROM_COMUNICA_FAILED or CANT_RESET_TABINI, becomes an
                    // exception. That exception is logged and shown, and then Hide_Click restarts
                    // the queue timer.
                    if (eTimerSendStatus != eStato.SUCCESS
                        && eTimerSendStatus != eStato.NO_CREDIT
                        && eTimerSendStatus != eStato.EMPTY_ROWS
                        && eTimerSendStatus != eStato.NO_INTERNET_CONNECTION_FOUND
                        && eTimerSendStatus != eStato.EX_SMS_TREND_LOGIN)
                        throw new Exception("Custom error: " + eTimerSendStatus);

                    // Normal end: the flag is cleared, idle is signalled and polling resumes.
                    BIsWorkingOnSendSms = false;
                    App.g_cDbMngr.SignalBralaVelNotProcessing();
                    CTimerCoda.Start();
                }
                catch (Exception ex)
                {
                    PTLogSupp.WriteLogException(ex);
                    MessageBoxCst.ShowDlgException("BralaVel", ex);
                    Hide_Click(null, null);
                    return;
                }
                finally
                {
                    // Also runs after the return in the catch. So the busy flag is cleared even
                    // when OnTimerEmail caught an exception and returned without resetting it.
                    SetStatoLibero();
                    BIsWorkingOnSendSms = false;
                    LoadAziende();
                }
            }
        }        
        
        /// <summary>
        /// Verifica se la tab è stata cambiata.
        /// </summary>
        /// <param name="nComunicaTab">Tab richiesta dalla comunica.</param>
        /// <returns>True se la tab di avvio è stata cambiata.</returns>
        private bool IsChangedTab(int nComunicaTab)
        {
            try
            {
                // Sms counts codes 0 and 1 as no change, and Email counts code 2 as no change. Any
                // other pairing, and any code while StartTab is NotDefined, counts as a change.
                if (StartTab == eStartTab.Sms)
                {
                    if (nComunicaTab == 0 || nComunicaTab == 1)
                        return false;
                    return true;
                }

                if (StartTab == eStartTab.Email)
                {
                    if (nComunicaTab == 2)
                        return false;
                    return true;
                }
                return true;
            }
            catch (Exception)
            {
                // An exception hides the window and is rethrown to the handler in
                // SetStartTabFromComunica.
                Hide_Click(null, null);
                throw;
            }
        }

        /// <summary>
        /// Imposta la tab di avvio in base alla comunica.
        /// </summary>
        private eStato SetStartTabFromComunica(bool bStart)
        {
            try
            {
                // 0: primo, 1: sms, 2: email
                int nComunicaTab = m_cTblCom.NStartTab;

                // Only at startup does code 0 select the Sms panel by default and call
                // ResetTabIni.
                if (nComunicaTab == 0 && bStart)
                {
                    StartTab = eStartTab.Sms;
                    if (App.g_cDoc.CsDBType == "0")
                    {
                        if (!App.g_cDbMngr.ResetTabIni())
                            return eStato.CANT_RESET_TABINI;
                    }
                    else if (App.g_cDoc.CsDBType == "1")
                    {
                        if (!App.g_cDbMngr.ResetTabIni_SQL())
                            return eStato.CANT_RESET_TABINI;
                    }
                }

                // After startup, code 0 means no request: nothing changes and the window stays as
                // it is.
                if (nComunicaTab == 0)
                    return eStato.SUCCESS;

                // The request names the panel that is already selected. The window is shown and
                // the request reset, and the method returns without rebuilding the panel, so the
                // current control is kept.
                if (!IsChangedTab(nComunicaTab))
                {
                    // Show_Click also stops the send timer and starts the queue timer, even when
                    // it is reached in the middle of a send step.
                    Show_Click(null, null);
                    if (App.g_cDoc.CsDBType == "0")
                    {
                        if (!App.g_cDbMngr.ResetTabIni())
                            return eStato.CANT_RESET_TABINI;
                        return eStato.SUCCESS;
                    }
                    if (App.g_cDoc.CsDBType == "1")
                    {
                        if (!App.g_cDbMngr.ResetTabIni_SQL())
                            return eStato.CANT_RESET_TABINI;
                        return eStato.SUCCESS;
                    }
                }

                // A new panel is requested: set it, show the window, reset. Example: Sms is shown
                // and code 2 is read. IsChangedTab is true, StartTab becomes Email, and
                // SetCurrentTabState below puts a new PTEmailUC into the frame.
                if (nComunicaTab == 1)
                {
                    StartTab = eStartTab.Sms;
                    Show_Click(null, null);

                    // A failed reset returns CANT_RESET_TABINI before the panel is rebuilt.
                    // m_cTimerSend_Tick treats that status as an error.
                    if (App.g_cDoc.CsDBType == "0")
                    {
                        if (!App.g_cDbMngr.ResetTabIni())
                            return eStato.CANT_RESET_TABINI;
                    }
                    else if (App.g_cDoc.CsDBType == "1")
                    {
                        if (!App.g_cDbMngr.ResetTabIni_SQL())
                            return eStato.CANT_RESET_TABINI;
                    }
                }

                if (nComunicaTab == 2)
                {
                    StartTab = eStartTab.Email;
                    Show_Click(null, null);

                    if (App.g_cDoc.CsDBType == "0")
                    {
                        if (!App.g_cDbMngr.ResetTabIni())
                            return eStato.CANT_RESET_TABINI;
                    }
                    else if (App.g_cDoc.CsDBType == "1")
                    {
                        if (!App.g_cDbMngr.ResetTabIni_SQL())
                            return eStato.CANT_RESET_TABINI;
                    }
                }

                // Also reached for codes other than 0, 1 and 2 when they count as a change. The
                // panel is then rebuilt for the StartTab already set.
                SetCurrentTabState();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EXCEPTION_ERROR;
            }

            return eStato.SUCCESS;
        }

        /// <summary>
        /// Invia sms ed email in attesa e notifica via email gli eventuali invii falliti.
        /// </summary>
        private eStato OnTimerSend()
        {
            try
            {
                CTimerSend.Stop();
                eStato ePrimoStatus = eStato.SUCCESS;
                // Re-read first, as in each step of the send cycle, so a new panel request or an
                // unreadable table is caught before anything is sent.
                if (App.g_cDoc.CsDBType == "0")
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica(ref m_cTblCom);
                else
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica_SQL(ref m_cTblCom);

                if (ePrimoStatus == eStato.INVALID_PARAMETER)
                    return ePrimoStatus;

                // Any other failure becomes IMPORT_FROM_COMUNICA_FAILED, which m_cTimerSend_Tick
                // turns into the exception path.
                if (ePrimoStatus != eStato.SUCCESS)
                    return eStato.IMPORT_FROM_COMUNICA_FAILED;

                ePrimoStatus = SetStartTabFromComunica(false);
                if (ePrimoStatus != eStato.SUCCESS)
                    return ePrimoStatus;

                // When offline, neither send step starts. The caller treats this status as normal
                // and resumes polling.
                if (!CPTSupport.IsConnectedToInternet())
                    return eStato.NO_INTERNET_CONNECTION_FOUND;

                // Only the figures that this run's steps produce count for the notification below.
                CPTBalloonDetail cBallDetailPrec = m_cBallDetail;
                CPTBalloonEmailDetail cBallEmailDetailPrec = m_cBallEmailDetail;

                // Only PRIMO_NOT_WORKING from the SMS step ends the cycle here. Any other SMS
                // status, such as CANT_SEND_SMS or INVALID_LOGIN, still lets the email step run.
                eStato eSmsWorking = OnTimerSms();
                if (eSmsWorking == eStato.PRIMO_NOT_WORKING)
                    return eSmsWorking;

                eStato eEmailWorking = OnTimerEmail();
                if (eEmailWorking == eStato.PRIMO_NOT_WORKING)
                    return eEmailWorking;

                // An email status outside this set comes back as EX_SEND_EMAIL, and the failure
                // notice is skipped. INVALID_SMTP_CONFIG is let through.
                if (eEmailWorking != eStato.SUCCESS &&
                    eEmailWorking != eStato.PRIMO_NOT_WORKING &&
                    eEmailWorking != eStato.EMPTY_ROWS &&
                    eEmailWorking != eStato.INVALID_SMTP_CONFIG)
                    return eStato.EX_SEND_EMAIL;

                // Polling resumes before the failure notice is built and sent.
                CTimerCoda.Start();

                // The placeholders between "@" and "$" are replaced with counts below. The rest of
                // the body is fixed text.
                string csBody = "Stai ricevendo questa email perché BRALAVEL non è riuscito ad inviare tutti gli SMS/le email processate.<br/><br/>Riepilogo dettagliato:<br/><b>SMS</b><br/>Processati: <b>@csProcessati$</b><br/>Inviati: <b>@csInviati$</b><br/>Falliti: <b>@csFalliti$</b><br/><br/><b>EMAIL</b><br/>Processate: <b>@csEmailProcessate$</b><br/>Inviate: <b>@csEmailInviate$</b><br/>Fallite: <b>@csEmailFallite$</b><br/><br/>Per ulteriore supporto contattare l'assistenza tecnica.<br/><br/>EXAMPLE<i>SOFT S.r.l.</i><br/>Via Esempio, 1 – 00000 Città<br/>Tel 000 0000000 - Fax 000 0000000<br/><a href=\"http://www.softhouse.example\">www.softhouse.example</a> – <a href=\"mailto:assistenza@softhouse.example\">assistenza@softhouse.example</a><br/>";

                // m_cBallDetail and m_cBallEmailDetail hold the figures of the last run that
                // reached its summary. A step that returned early leaves the earlier figures in
                // place, and those were already reported.
                if ((m_cBallDetail != cBallDetailPrec && m_cBallDetail.NNumeroMessaggiFalliti > 0) ||
                    (m_cBallEmailDetail != cBallEmailDetailPrec && m_cBallEmailDetail.NNumeroEmailFalliti > 0))
                {
                    // The recipients are the company's two addresses joined with ";". If
                    // CanSendEmail is false, nothing is sent.
                    CPTAzienda cAzienda = App.g_cDoc.CAziendaCorrente;
                    string csDestinatari = cAzienda.CsEmail1 + ";" + cAzienda.CsEmail2;
                    if (cAzienda.CanSendEmail())
                    {
                        string csErrore = null;
                        int nEmailProcessate = 0;
                        int nEmailInviate = 0;
                        int nEmailFallite = 0;
                        int nSmsProcessati = 0;
                        int nSmsInviati = 0;
                        int nSmsFalliti = 0;

                        // A side whose detail object was not replaced in this pass reports zeros.
                        // Example: a new SMS run with 5 processed, 3 sent and 2 failed, and no new
                        // email run, gives SMS 5/3/2 and email 0/0/0.
                        if (m_cBallEmailDetail != cBallEmailDetailPrec)
                        {
                            nEmailProcessate = m_cBallEmailDetail.NNumeroEmailProcessati;
                            nEmailInviate = m_cBallEmailDetail.NNumeroEmailInviati;
                            nEmailFallite = m_cBallEmailDetail.NNumeroEmailFalliti;
                        }

                        if (m_cBallDetail != cBallDetailPrec)
                        {
                            nSmsProcessati = m_cBallDetail.NNumeroMessaggiProcessati;
                            nSmsInviati = m_cBallDetail.NNumeroMessaggiInviati;
                            nSmsFalliti = m_cBallDetail.NNumeroMessaggiFalliti;
                        }

                        csBody = csBody.Replace("@csEmailProcessate$", nEmailProcessate.ToString());
                        csBody = csBody.Replace("@csEmailInviate$", nEmailInviate.ToString());
                        csBody = csBody.Replace("@csEmailFallite$", nEmailFallite.ToString());
                        csBody = csBody.Replace("@csProcessati$", nSmsProcessati.ToString());
                        csBody = csBody.Replace("@csInviati$", nSmsInviati.ToString());
                        csBody = csBody.Replace("@csFalliti$", nSmsFalliti.ToString());

                        // Sent with the company's SMTP account and SSL setting. If sending fails,
                        // csErrore holds the text shown in the alert.
                        bool bInviata = CPTSendMail.SendFailedEmail(csBody, cAzienda.CsIndEmail, cAzienda.CsNameMitt, csDestinatari, "Segnalazione errori invio SMS/EMAIL BralaVel", cAzienda.CsEmailUser, cAzienda.CsEmailPwd, cAzienda.CsSmtp, cAzienda.CsPorta, cAzienda.BUseSSL, out csErrore);
                        if (!bInviata)
                        {
                            MessageBoxCst.ShowAlert("BralaVel", "Errore nell'invio dell'email di notifica", csErrore);
                            Hide_Click(null, null);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EXCEPTION_ERROR;
            }
            return eStato.SUCCESS;
        }

        /// <summary>
        /// Invia gli sms pendenti.
        /// </summary>
        private eStato OnTimerSms()
        {            
            try
            {
                // Adds up the nInviatiSms values returned by each SendSms call. The balloon shows
                // this as "Effettivi" next to the count of records sent.
                int nInviiEffettivi = 0;
                /**** CHECK CONDIZIONE DI USCITA ***/
                if (App.g_cDoc.BInvalidAccountSms || !App.g_cDoc.CAziendaCorrente.BAbilitSendSems)
                    return eStato.CANT_SEND_SMS;

                // If another run is busy, this step reports SUCCESS, so the caller neither reports
                // an error nor stops. The messages stay pending for a later pass.
                if (BIsWorkingOnCodaPrimo || BIsWorkingOnSendSms || App.g_cDoc.BIsDeleting)
                {
                    return eStato.SUCCESS;
                }

                eStato ePrimoStatus = eStato.SUCCESS;
                if (App.g_cDoc.CsDBType == "0")
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica(ref m_cTblCom);
                else
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica_SQL(ref m_cTblCom);

                if (ePrimoStatus == eStato.INVALID_PARAMETER)
                    return ePrimoStatus;

                if (ePrimoStatus != eStato.SUCCESS)
                    return eStato.IMPORT_FROM_COMUNICA_FAILED;

                ePrimoStatus = SetStartTabFromComunica(false);
                if (ePrimoStatus != eStato.SUCCESS)
                    return ePrimoStatus;

                if (!CPTSupport.IsConnectedToInternet())
                    return eStato.NO_INTERNET_CONNECTION_FOUND;

                // PRIMO_NOT_WORKING is the one SMS status that makes OnTimerSend return at once
                // and leads to the app shutting down.
                if (!CPTSupport.IsPrimoWorking())
                    return eStato.PRIMO_NOT_WORKING;

                // From here on the run is busy. The finally block clears the flag and signals idle
                // on every exit that follows.
                SetStatoOccupato();
                DateTime cDataInizio = DateTime.Now;
                DateTime cDataFine = DateTime.MinValue;
                App.g_cDbMngr.SignalBralaVelProcessing();
                BIsWorkingOnSendSms = true;
                BIsWorkingOnCodaPrimo = false;

                ObservableCollection<CPTInvii> cListInvii = null;
                // Reloaded here rather than taken from m_cTimerSend_Tick. Any status other than
                // SUCCESS, EMPTY_ROWS included, ends the run.
                ePrimoStatus = CPTInviiMngr.GetListInviiPendenti(CPTSuppDb.NMaxFallimenti, ref cListInvii);
                if (ePrimoStatus != eStato.SUCCESS)
                {
                    App.g_cDbMngr.SignalBralaVelNotProcessing();
                    return ePrimoStatus;
                }

                // A test login with the current company's account runs before any credit check. If
                // it fails, the step returns EX_SMS_TREND_LOGIN, which m_cTimerSend_Tick accepts
                // as a normal end.
                if (cListInvii.Count > 0)
                {
                    CPTSmsServiceMngr cCheckLoginMngr = new CPTSmsServiceMngr(App.g_cDoc.CAziendaCorrente.CsUser, App.g_cDoc.CAziendaCorrente.CsPwd, SMSType.GOLD_PLUS);
                    SMSCConnection cCheckConnection = null;
                    if (!cCheckLoginMngr.Login(ref cCheckConnection))
                    {
                        App.g_cDbMngr.SignalBralaVelNotProcessing();
                        return eStato.EX_SMS_TREND_LOGIN;
                    }
                }

                // Uses the cached credit of the current company. At 0, every unsent message is
                // marked failed for no credit at once. At -1 with messages pending, the step
                // returns a missing-connection status and leaves them pending.
                int nCredito = App.g_cDoc.CAziendaCorrente.NCredito;
                if (nCredito == 0)
                {
                    App.g_cDbMngr.SignalBralaVelNotProcessing();
                    SetListInviiAsFallitiNoCred(cListInvii);
                    return eStato.NO_CREDIT;
                }

                if (nCredito == -1 && cListInvii.Count > 0)
                {
                    App.g_cDbMngr.SignalBralaVelNotProcessing();
                    return eStato.NO_INTERNET_CONNECTION_FOUND;
                }

                // State for this run: csIdAziendaCorrente is the company whose account is logged
                // in, and bNoCredito records whether that company's credit has run out.
                CPTSmsServiceMngr cSmsMngr = null;
                string csIdAziendaCorrente = string.Empty;
                int nFalliti = 0;
                int nInviati = 0;
                int nProcessati = 0;
                int nDaProcessare = cListInvii.Count;
                List<CPTInvii> cListInviiFalliti = new List<CPTInvii>();
                List<InvioLog> cListLog = new List<InvioLog>();
                SMSCConnection cConnection = null;
                bool bNoCredito = false;

                foreach (CPTInvii cInvio in cListInvii)
                {
                    // Already-sent records are skipped and not counted, although nDaProcessare
                    // includes them.
                    if (cInvio.IsSent())
                        continue;

                    List<MessageStatus> cListStatus = new List<MessageStatus>();

                    // Once credit has run out for a company in this batch, its remaining messages
                    // are marked as failed for no credit without contacting the gateway.
                    if (bNoCredito && csIdAziendaCorrente == cInvio.CsIdAzienda)
                    {
                        CPTInviiMngr.UpdateStatoAsFallitoNoCred(cInvio);
                        nProcessati++;
                        nFalliti++;
                        cListInviiFalliti.Add(cInvio);
                        cListLog.Add(new InvioLog(cInvio, CPTLogMngr.GetCustomMsgByCustomStatus(CPTLogMngr.eStatoInterno.SMS_NO_CREDIT)));
                        continue;
                    }

                    // On a change of company id, the company is loaded and made current, its
                    // account logged in and its credit read. A list ordered by company therefore
                    // logs in once per company; an interleaved list logs in at every switch.
                    if (csIdAziendaCorrente != cInvio.CsIdAzienda)
                    {
                        CPTAzienda cAzienda = null;
                        ePrimoStatus = CPTAziendaMngr.GetAziendaByIdPrimo(cInvio.CsIdAzienda, out cAzienda);
                        // A company that can't be read counts as a failed attempt of the message.
                        if (ePrimoStatus != eStato.SUCCESS)
                        {
                            nProcessati++;
                            nFalliti++;
                            CPTInviiMngr.UpdateTentativiFalliti(cInvio);
                            cListInviiFalliti.Add(cInvio);
                            continue;
                        }
                        App.g_cDoc.CAziendaCorrente = cAzienda;
                        cSmsMngr = new CPTSmsServiceMngr(cAzienda.CsUser, cAzienda.CsPwd, SMSType.GOLD_PLUS);
                        // A failed login marks the SMS account as invalid globally, so later runs
                        // return CANT_SEND_SMS at the top. This exit writes no logs, leaves
                        // m_cBallDetail as it was, and keeps the new company as current.
                        if (!cSmsMngr.Login(ref cConnection))
                        {
                            App.g_cDoc.BInvalidAccountSms = true;
                            return eStato.INVALID_LOGIN;
                        }
                        csIdAziendaCorrente = cInvio.CsIdAzienda;
                        App.g_cDoc.CAziendaCorrente.UpdateCredito();
                        App.g_cDbMngr.RefreshCredit();
                        nCredito = App.g_cDoc.CAziendaCorrente.NCredito;
                        // The message that caused the switch is still sent below. Only the later
                        // messages of the same company go down the no-credit path above, and they
                        // skip the gateway.
                        bNoCredito = nCredito <= 0;
                    }

                    int nInviatiSms = 0;
                    // Taken fresh for each message. SendSms updates it by ref, and the check below
                    // reads the new value.
                    nCredito = App.g_cDoc.CAziendaCorrente.NCredito;

                    // Delete requests go to the gateway by SMS id and are not counted as
                    // processed, sent or failed. One the gateway refuses is tried again, up to
                    // the failed-attempt limit.
                    if (cInvio.IsDeleteMessage())
                    {
                        ePrimoStatus = CPTInviiMngr.DeleteInvioSmsTrendByIdSms(cInvio.CsIdSMS);
                        if (ePrimoStatus != eStato.SUCCESS)
                            CPTInviiMngr.UpdateTentativiFalliti(cInvio);
                        continue;
                    }

                    // Example: a message created 25 hours ago has TotalHours 25, which is over 24,
                    // so it is skipped, left untouched and not counted.
                    TimeSpan cRitardo = DateTime.Now.Subtract(cInvio.CData);
                    if (cRitardo.TotalHours > CN_DELAY_HOURS)
                        continue;

                    List<string> cListCellFalliti = null;
                    // The status, nInviatiSms, cListStatus, nCredito and cListCellFalliti all come
                    // back from this one gateway call.
                    ePrimoStatus = cSmsMngr.SendSms(cConnection, App.g_cDoc.CAziendaCorrente.CsCell, cInvio.GetCellInvioSms(), cInvio.CsTesto, cInvio.CsIdSMS, cInvio.CData, ref nInviatiSms, ref cListStatus, ref nCredito, ref cListCellFalliti);
                    nInviiEffettivi += nInviatiSms;

                    // Checked before the status. Credit at or below zero with unreached numbers
                    // means a multi-recipient send stopped part way, whatever status SendSms
                    // returned.
                    if (nCredito <= 0 && cListCellFalliti.Count > 0)
                    {
                        // Invio multiplo interrotto per credito esaurito
                        if (nInviatiSms == 0)
                            CPTInviiMngr.UpdateStatoAsFallitoNoCred(cInvio);

                        // Joins the numbers with ";" and drops the last separator: ["a", "b"]
                        // gives "a;b;" and then "a;b".
                        string csCellFalliti = string.Empty;
                        foreach (string csCell in cListCellFalliti)
                            csCellFalliti += csCell + ";";
                        csCellFalliti = csCellFalliti.Remove(csCellFalliti.Length - 1, 1);

                        // CloneDestFalliti builds a record for the unreached numbers, which
                        // InsertInvio stores as a new row. UpdateCellDest then writes this
                        // record's recipients.
                        CPTInvii cInvioFallito = cInvio.CloneDestFalliti(csCellFalliti);
                        Debug.Assert(cInvioFallito != null);

                        ePrimoStatus = CPTInviiMngr.UpdateCellDest(cInvio);
                        if (ePrimoStatus != eStato.SUCCESS)
                        {
                            MessageBoxCst.ShowAlert("BralaVel", "Attenzione", "Non è stato possibile aggiornare l'elenco dei destinatari a cui è stato spedito il messaggio nel database");
                            Hide_Click(null, null);
                        }

                        // A failed insert is retried once. A second failure only raises an alert,
                        // and the unreached numbers are not stored as a record of their own.
                        ePrimoStatus = CPTInviiMngr.InsertInvio(cInvioFallito.CsCellCompleti, cInvioFallito.CsIdSMS, cInvioFallito.CsCodCli, 0, cInvioFallito.CsIdAzienda, cInvioFallito.CsDataInvio, cInvioFallito.CsOraInvioPrimo, cInvioFallito.CsTypeSms, cInvioFallito.CsDescCli, cInvioFallito.EStatoInvio, cInvioFallito.CsTesto, cInvioFallito.CsCampagna);
                        if (ePrimoStatus != eStato.SUCCESS)
                        {
                            // Secondo tentativo di inserimento
                            ePrimoStatus = CPTInviiMngr.InsertInvio(cInvioFallito.CsCellCompleti, cInvioFallito.CsIdSMS, cInvioFallito.CsCodCli, 0, cInvioFallito.CsIdAzienda, cInvioFallito.CsDataInvio, cInvioFallito.CsOraInvioPrimo, cInvioFallito.CsTypeSms, cInvioFallito.CsDescCli, cInvioFallito.EStatoInvio, cInvioFallito.CsTesto, cInvioFallito.CsCampagna);
                            Debug.Assert(ePrimoStatus == eStato.SUCCESS);
                            if (ePrimoStatus != eStato.SUCCESS)
                            {
                                MessageBoxCst.ShowAlert("BralaVel", "Attenzione", "Non è stato possibile aggiungere nel database i destinatari a cui non è stato inviato il messaggio");
                                Hide_Click(null, null);
                            }
                        }

                        // The original is marked failed for no credit even if some recipients got
                        // it. bNoCredito then stops further sends for this company.
                        CPTInviiMngr.UpdateStatoAsFallitoNoCred(cInvio);
                        bNoCredito = true;
                        nProcessati++;
                        nFalliti++;
                        cListInviiFalliti.Add(cInvio);
                        cListLog.Add(new InvioLog(cInvio, CPTLogMngr.GetCustomMsgByCustomStatus(CPTLogMngr.eStatoInterno.SMS_MULTIPLE_NOT_COMPLETE, cInvio, csCellFalliti)));
                    }
                    else if (ePrimoStatus == eStato.EX_SEND_SMS_NO_CREDIT)
                    {
                        // The gateway refused the whole send for lack of credit. Bookkeeping is
                        // the same as above, without splitting recipients.
                        CPTInviiMngr.UpdateStatoAsFallitoNoCred(cInvio);
                        bNoCredito = true;
                        nProcessati++;
                        nFalliti++;
                        cListInviiFalliti.Add(cInvio);
                        cListLog.Add(new InvioLog(cInvio, CPTLogMngr.GetCustomMsgByCustomStatus(CPTLogMngr.eStatoInterno.SMS_NO_CREDIT)));
                    }
                    else
                    {
                        // Any other failure counts one failed attempt on the record. No log entry
                        // is added for it.
                        if (ePrimoStatus != eStato.SUCCESS)
                        {
                            nFalliti++;
                            CPTInviiMngr.UpdateTentativiFalliti(cInvio);
                            cListInviiFalliti.Add(cInvio);
                        }
                        else
                        {
                            nInviati++;
                            CPTInvii cInvioPrecedente = null;
                            // If a record with the same SMS id was already sent, it takes this
                            // record's recipients and this row is deleted, and the log goes to the
                            // earlier record. Otherwise this record is simply marked sent.
                            ePrimoStatus = CPTInviiMngr.GetSmsInviatoByIdSms(cInvio.CsIdSMS, ref cInvioPrecedente);
                            if (ePrimoStatus == eStato.SUCCESS)
                            {
                                cInvioPrecedente.MergeDestinatari(cInvio);
                                ePrimoStatus = CPTInviiMngr.UpdateCellDest(cInvioPrecedente);
                                if (ePrimoStatus != eStato.SUCCESS)
                                {
                                    MessageBoxCst.ShowAlert("BralaVel", "Attenzione", "Non è stato possibile aggiornare i destinatari dell'invio nel database");
                                    Hide_Click(null, null);
                                }

                                ePrimoStatus = CPTInviiMngr.DeleteInvioById(cInvio.NID);
                                if (ePrimoStatus != eStato.SUCCESS)
                                {
                                    MessageBoxCst.ShowAlert("BralaVel", "Attenzione", "Non è stato possibile eliminare i destinatari dell'invio nel database in seguito al merge.");
                                    Hide_Click(null, null);
                                }

                                cListLog.Add(new InvioLog(cInvioPrecedente, CPTLogMngr.GetCustomMsgByCustomStatus(CPTLogMngr.eStatoInterno.SMS_SENT_POST_OK)));
                            }
                            else
                            {
                                CPTInviiMngr.UpdateStatoAsInviato(cInvio);
                                cListLog.Add(new InvioLog(cInvio, CPTLogMngr.GetCustomMsgByCustomStatus(CPTLogMngr.eStatoInterno.SMS_SENT_POST_OK)));
                            }
                        }
                        // Counted for both plain failures and successes.
                        nProcessati++;
                    }
                }

                // Logs are written after the loop. A record that already has a log gets it updated
                // by id; any other record gets a new log of type "S".
                foreach (InvioLog cLog in cListLog)
                {
                    CPTInvii cInvioLog = cLog.CInvio;
                    if (cInvioLog.CLog != null)
                        CPTLogMngr.UpdateLogById(cInvioLog.CLog.NID, cLog.CsMsg, cInvioLog.NID, "S");
                    else
                        CPTLogMngr.InsertLog(cLog.CsMsg, cInvioLog.NID, "S");
                }

                App.g_cDbMngr.SignalBralaVelNotProcessing();
                cDataFine = DateTime.Now;
                // Replacing the object is what tells OnTimerSend that this run reached its
                // summary.
                m_cBallDetail = new CPTBalloonDetail(nDaProcessare, nProcessati, nInviati, nFalliti, cListInviiFalliti, cDataInizio, cDataFine);

                // On failures the window is maximized and the detail dialog shown modally. Queue
                // ticks fired inside the dialog's loop return early because BIsWorkingOnSendSms is
                // still set, and Hide_Click hides the window afterwards.
                if (nFalliti > 0)
                {
                    WindowState = WindowState.Maximized;
                    DeactivateTimer();
                    PTBalloonDetailDlg cBalloonDetailDlg = new PTBalloonDetailDlg(m_cBallDetail);
                    cBalloonDetailDlg.ShowDialog();
                    Hide_Click(null, null);
                }
                else if (nProcessati > 0)
                {
                    Notifyicon.ShowBalloonTip(100000, "BralaVel - Invio Sms Terminato",
                        "Messaggi Da Processare:" + cListInvii.Count +
                        "\nMessaggi Processati:" + nProcessati +
                        "\nMessaggi Inviati: " + nInviati + " ( Effettivi " + nInviiEffettivi + ")" +
                        "\nMessaggi Falliti: " + nFalliti + "\n", ToolTipIcon.Info);
                }

                // After a non-empty batch the credit is re-read, and the visible panel is
                // refreshed if the frame holds that panel's control.
                if (cListInvii.Count > 0)
                {
                    App.g_cDoc.CAziendaCorrente.UpdateCredito();
                    App.g_cDbMngr.RefreshCredit();

                    if (StartTab == eStartTab.Sms)
                    {
                        PTSmsUC cSmsUc = m_cMainFrame.Content as PTSmsUC;
                        if (cSmsUc != null)
                            cSmsUc.RefreshInterface();
                    }

                    if (StartTab == eStartTab.Email)
                    {
                        PTEmailUC cEmailUc = m_cMainFrame.Content as PTEmailUC;
                        if (cEmailUc != null)
                            cEmailUc.RefreshInterface();
                    }
                }

                SetStatoLibero();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EXCEPTION_ERROR;
            }
            finally
            {
                // Only here: the run stays busy through the detail dialog, whose nested loop runs
                // the timers.
                BIsWorkingOnSendSms = false;
                App.g_cDbMngr.SignalBralaVelNotProcessing();
            }
            return eStato.SUCCESS;
        }

        /// <summary>
        /// Invia le email in attesa.
        /// </summary>
        private eStato OnTimerEmail()
        {
            try
            {
                // Runs once OnTimerSms has cleared BIsWorkingOnSendSms in its finally block. If
                // something is still busy, the step returns SUCCESS and the emails stay pending.
                if (BIsWorkingOnCodaPrimo || BIsWorkingOnSendSms || App.g_cDoc.BIsDeleting)
                {
                    return eStato.SUCCESS;
                }

                // Unlike OnTimerSms, the connection and IsPrimoWorking checks come before the
                // table import.
                if (!CPTSupport.IsConnectedToInternet())
                    return eStato.NO_INTERNET_CONNECTION_FOUND;

                if (!CPTSupport.IsPrimoWorking())
                    return eStato.PRIMO_NOT_WORKING;

                eStato ePrimoStatus = eStato.SUCCESS;
                if (App.g_cDoc.CsDBType == "0")
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica(ref m_cTblCom);
                else
                    ePrimoStatus = App.g_cDbMngr.ImportComUnica_SQL(ref m_cTblCom);

                if (ePrimoStatus == eStato.INVALID_PARAMETER)
                    return ePrimoStatus;

                if (ePrimoStatus != eStato.SUCCESS)
                    return eStato.IMPORT_FROM_COMUNICA_FAILED;

                ePrimoStatus = SetStartTabFromComunica(false);
                if (ePrimoStatus != eStato.SUCCESS)
                    return ePrimoStatus;

                CTimerSend.Stop();
                SetStatoOccupato();
                DateTime cDataInizio = DateTime.Now;
                App.g_cDbMngr.SignalBralaVelProcessing();
                // Shares the SMS busy flag, so queue ticks during the failure dialog return early.
                BIsWorkingOnSendSms = true;
                BIsWorkingOnCodaPrimo = false;

                int nFallite = 0;
                int nInviate = 0;
                int nProcessate = 0;
                List<CPTEmail> cListEmailFallite = new List<CPTEmail>();
                List<CPTEmail> cListEmail = null;

                if (CPTEmailMngr.GetListEmailInAttesa(ref cListEmail) == eStato.SUCCESS)
                {
                    // Every email in the batch goes out through the current company's SMTP account
                    // and sender, whatever it is addressed to.
                    CPTAzienda cAzienda = App.g_cDoc.CAziendaCorrente;
                    string csErrore = string.Empty;
                    foreach (CPTEmail cEmail in cListEmail)
                    {
                        eStato eInvio = CPTSendMail.SendEmailMarketing(cEmail.CsBody, cAzienda.CsIndEmail, cAzienda.CsNome, cEmail.CsTo, cEmail.CsOggetto, cAzienda.CsEmailUser, cAzienda.CsEmailPwd, cAzienda.CsSmtp, cAzienda.CsPorta, cEmail.CsAllegato, cAzienda.BUseSSL, out csErrore);

                        List<CPTLog> cListLog = null;
                        // Looks up the email's existing log by id with type "E". The first log
                        // found is updated below; if there is none, a new one is inserted.
                        CPTLogMngr.GetListLogByIdInvio(ref cListLog, cEmail.NId, "E");

                        string csMsgLog = string.Empty;
                        if (eInvio == eStato.SUCCESS)
                        {
                            csMsgLog = "Email inviata";
                            CPTEmailMngr.UpdateEmailStatusById(cEmail.NId, CPTEmail.eStatus.kInviato);
                            nInviate++;
                        }
                        else
                        {
                            csMsgLog = "Email non inviata";
                            CPTEmailMngr.UpdateEmailStatusById(cEmail.NId, CPTEmail.eStatus.kFallito);
                            nFallite++;
                            cListEmailFallite.Add(cEmail);
                        }

                        if (cListLog != null && cListLog.Count > 0)
                            CPTLogMngr.UpdateLogById(cListLog[0].NID, csMsgLog, cEmail.NId, "E");
                        else
                            CPTLogMngr.InsertLog(csMsgLog, cEmail.NId, "E");

                        // Counts every email tried, whether sent or failed.
                        nProcessate++;
                    }
                }

                DateTime cDataFine = DateTime.Now;
                int nDaProcessare = cListEmail.Count;
                // Replaced on each run that reaches this point, so OnTimerSend sees a new object
                // after every completed email run.
                m_cBallEmailDetail = new CPTBalloonEmailDetail(nDaProcessare, nProcessate, nInviate, nFallite, cListEmailFallite, cDataInizio, cDataFine);

                // On failures the window is maximized and the detail dialog shown modally, and the
                // window is hidden afterwards, as in OnTimerSms.
                if (nFallite > 0)
                {
                    WindowState = WindowState.Maximized;
                    DeactivateTimer();
                    PTBalloonDetailEmailDlg cBalloonDetailEmailDlg = new PTBalloonDetailEmailDlg(m_cBallEmailDetail);
                    cBalloonDetailEmailDlg.ShowDialog();
                    Hide_Click(null, null);
                }
                else if (cListEmail.Count > 0)
                {
                    Notifyicon.ShowBalloonTip(100000, "BralaVel - Invio Email Terminato",
                        "Email Da Processare:" + cListEmail.Count +
                        "\nEmail Processate:" + nProcessate +
                        "\nEmail Inviate: " + nInviate +
                        "\nEmail Fallite: " + nFallite + "\n", ToolTipIcon.Info);
                }

                if (cListEmail.Count > 0)
                {
                    if (StartTab == eStartTab.Sms)
                    {
                        PTSmsUC cSmsUc = m_cMainFrame.Content as PTSmsUC;
                        if (cSmsUc != null)
                            cSmsUc.RefreshInterface();
                    }

                    if (StartTab == eStartTab.Email)
                    {
                        PTEmailUC cEmailUc = m_cMainFrame.Content as PTEmailUC;
                        if (cEmailUc != null)
                            cEmailUc.RefreshInterface();
                    }
                }

                // Cleanup runs inline here, not in a finally block. On an exception, the finally
                // block of m_cTimerSend_Tick clears the flag.
                BIsWorkingOnSendSms = false;
                App.g_cDbMngr.SignalBralaVelNotProcessing();
                SetStatoLibero();
                CTimerCoda.Start();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EXCEPTION_ERROR;
            }
            return eStato.SUCCESS;
        }

        #endregion

        /// <summary>
        /// Imposta gli sms come falliti per mancanza di credito.
        /// </summary>
        /// <param name="cListInvii">La lista degli sms.</param>
        private eStato SetListInviiAsFallitiNoCred(ObservableCollection<CPTInvii> cListInvii)
        {
            eStato ePrimoStatus = eStato.SUCCESS;
            try
            {
                // Marks each unsent record as failed for no credit. The first update that fails
                // stops the loop, returns its status and leaves the remaining records as they
                // were.
                foreach (CPTInvii cSms in cListInvii)
                {
                    if (cSms.IsSent())
                        continue;
                    else
                    {
                        ePrimoStatus = CPTInviiMngr.UpdateStatoAsFallitoNoCred(cSms);
                        if (ePrimoStatus != eStato.SUCCESS)
                            return ePrimoStatus;
                    }
                }
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
                return eStato.EXCEPTION_ERROR;
            }
            return eStato.SUCCESS;
        }

        #region CallBack Events

        /// <summary>
        /// Callback notifica windows
        /// </summary>
        /// <param name="sender">Finestra</param>
        /// <param name="e">Parametri evento</param>
        private void notifyIcon_BalloonTipClicked(object sender, EventArgs e)
        {
            try
            {
                // There is nothing to show until an SMS run has completed. The dialog shows the
                // SMS detail only.
                if (m_cBallDetail == null) return;
                WindowState = WindowState.Maximized;
                // Stops the send timer and starts the queue timer before the modal dialog opens.
                DeactivateTimer();
                PTBalloonDetailDlg cBalloonDetailDlg = new PTBalloonDetailDlg(m_cBallDetail);
                cBalloonDetailDlg.ShowDialog();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
        }

        #endregion

        #region Notification Area Icon Methods

        private void m_cBtnEmail_Click(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Crea il menu di notifica.
        /// </summary>
        private void CreateNotificationAreaIcon()
        {
            Notifyicon = new NotifyIcon();
            Notifyicon.Text = "BralaVel";
            Notifyicon.Visible = true;
            // The icon is drawn from the embedded resource at 24 by 24, a size taken from
            // CN_DELAY_HOURS.
            Notifyicon.Icon = new System.Drawing.Icon(Properties.Resources.BralaVel, CN_DELAY_HOURS, CN_DELAY_HOURS);

            m_menu = new System.Windows.Forms.ContextMenu();

            System.Windows.Forms.MenuItem menuItem = new System.Windows.Forms.MenuItem();
            menuItem.Text = "Visualizza";
            menuItem.Click += new EventHandler(Show_Click);
            m_menu.MenuItems.Add(menuItem);

            menuItem = new System.Windows.Forms.MenuItem();
            menuItem.Text = "Nascondi";
            menuItem.Click += new EventHandler(Hide_Click);
            m_menu.MenuItems.Add(menuItem);

            menuItem = new System.Windows.Forms.MenuItem();
            menuItem.Text = "Esci";
            menuItem.Click += new EventHandler(Exit_Click);
            m_menu.MenuItems.Add(menuItem);

            Notifyicon.ContextMenu = m_menu;

            // A click on the icon itself opens the window, just like the Visualizza menu item.
            Notifyicon.Click += new EventHandler(Show_Click);
        }

        /// <summary>
        /// Chiamata quando viene chiusa la finestra.
        /// </summary>
        /// <param name="e">Parametri dell'evento.</param>
        protected override void OnClosed(EventArgs e)
        {
            try
            {
                // While a queue run or send run is busy, a balloon warns and the method returns
                // before the steps below.
                if (m_bIsWorkingOnCodaPrimo || m_bIsWorkingOnSendSms)
                {
                    Notifyicon.ShowBalloonTip(100000, "BralaVel - Chiusura anticipata di BralaVel", "BralaVel è impegnato in operazioni di lettura/scrittura. Non sarà possibile chiudere anticipatamente. Attendere la fine delle operazioni e riprovare.", ToolTipIcon.Warning);
                    return;
                }

                CPTDBPrimoMngr cDbPrimoMngr = new CPTDBPrimoMngr();
                // A new CPTDBPrimoMngr signals that the app has stopped working.
                cDbPrimoMngr.SignalBralaVelNotWorking();

                if (m_notifyicon != null)
                    m_notifyicon.Dispose();
                base.OnClosed(e);
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
        }

        /// <summary>
        /// Chiude l'applicazione.
        /// </summary>
        /// <param name="sender">Callback NotifyIcon</param>
        /// <param name="e">Argomenti NotifyIcon</param>
        protected void Exit_Click(object sender, EventArgs e)
        {
            // The tray's Esci item ends the app. The window's own close button only minimizes it
            // (see OnClosing).
            App.g_cDbMngr.CloseMsAccConnection();
            System.Windows.Application.Current.Shutdown();
        }

        /// <summary>
        /// Ferma il timer di invio e avvia quello di lettura coda.
        /// </summary>
        private void ActivateTimer()
        {
            try
            {
                // The null checks cover calls made before CreateTimer has run, such as from the
                // constructor's exception handler.
                if (CTimerSend != null)
                    CTimerSend.Stop();

                if (CTimerCoda != null)
                    CTimerCoda.Start();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
        }

        /// <summary>
        /// Ferma il timer di invio e avvia quello di lettura coda.
        /// </summary>
        private void DeactivateTimer()
        {
            try
            {
                // Same steps as ActivateTimer: the send timer stops and the queue timer starts.
                if (CTimerSend != null)
                    CTimerSend.Stop();

                if (CTimerCoda != null)
                    CTimerCoda.Start();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
        }

        /// <summary>
        /// Nasconde la finestra.
        /// </summary>
        /// <param name="sender">Callback NotifyIcon</param>
        /// <param name="e">Argomenti NotifyIcon</param>
        protected void Hide_Click(object sender, EventArgs e)
        {
            // Most error handlers call this, so an error also stops the send timer and restarts
            // polling.
            ActivateTimer();
            this.Hide();
            this.WindowState = WindowState.Minimized;
        }

        /// <summary>
        /// Mostra la finestra.
        /// </summary>
        /// <param name="sender">Callback NotifyIcon</param>
        /// <param name="e">Argomenti NotifyIcon</param>
        protected void Show_Click(object sender, EventArgs e)
        {
            DeactivateTimer();
            this.Show();
            // Topmost is set and cleared around Activate to bring the window to the front without
            // leaving it always on top.
            Topmost = true;
            Activate();
            Topmost = false;
            this.WindowState = WindowState.Maximized;
        }

        /// <summary>
        /// Porta la finestra nello stato normale.
        /// </summary>
        /// <param name="sender">Callback NotifyIcon</param>
        /// <param name="e">Argomenti NotifyIcon</param>
        protected void ShowNormal_Click(object sender, EventArgs e)
        {
            DeactivateTimer();
            this.Show();            
            this.WindowState = WindowState.Normal;
        }

        #endregion

        #region CallBack Windows Events

        /// <summary>
        /// Callback di cambio stato della finestra.
        /// </summary>
        /// <param name="sender">Callback Window</param>
        /// <param name="e">Argomenti Window</param>
        private void Window_StateChanged(object sender, EventArgs e)
        {
            switch (WindowState)
            {
                // Maximizing rebuilds the panel for StartTab before showing the window. Minimizing
                // hides it to the tray.
                case WindowState.Maximized:
                    SetCurrentTabState();
                    Show_Click(sender, e);
                    break;
                case WindowState.Minimized:
                    Hide_Click(sender, e);
                    break;
                case WindowState.Normal:
                    ShowNormal_Click(sender, e);
                    break;
            }
        }

        #endregion
                       
        /// <summary>
        /// Callback pulsante Aggiorna Crediti
        /// </summary>
        /// <param name="sender">Pulsante</param>
        /// <param name="e">Parametri evento</param>
        private void m_cBtnAggiornaCrediti_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // LoadAziende catches its own exceptions and its status is not checked here, so
                // the success alert follows whenever the call returns.
                LoadAziende();                
                MessageBoxCst.ShowAlert("BralaVel", "Aggiornamento crediti", "I crediti delle aziende sono stati aggiornati correttamente");
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowAlert("BralaVel", "Problema nell'aggiornamento dei crediti", ex.Message);
                Hide_Click(null, null);
            }
        }

        private void SetStatoOccupato()
        {
            // Red "Occupato" while a run works. SetStatoLibero switches the label to green
            // "Libero".
            m_cLblStatus.Content = "Occupato";
            m_cLblStatus.Foreground = new SolidColorBrush(Colors.Red);
        }

        private void SetStatoLibero()
        {
            m_cLblStatus.Content = "Libero";
            m_cLblStatus.Foreground = new SolidColorBrush(Colors.Green);
        }

        /// <summary>
        /// Pulsante Email.
        /// </summary>
        /// <param name="sender">Pulsante</param>
        /// <param name="e">Parametri evento</param>
        private void m_cBtnEmail_Click(object sender, MouseButtonEventArgs e)
        {
            // Switches the panel at once. The frame gets a new PTEmailUC.
            StartTab = eStartTab.Email;
            SetCurrentTabState();
        }

        /// <summary>
        /// Pulsante Appuntamenti.
        /// </summary>
        /// <param name="sender">Pulsante</param>
        /// <param name="e">Parametri evento</param>
        private void m_cBtnAppuntamenti_Click(object sender, MouseButtonEventArgs e)
        {
        }

        /// <summary>
        /// Pulsante Sms.
        /// </summary>
        /// <param name="sender">Pulsante</param>
        /// <param name="e">Parametri evento</param>
        private void m_cBtnSms_Click(object sender, MouseButtonEventArgs e)
        {
            StartTab = eStartTab.Sms;
            SetCurrentTabState();
        }

        /// <summary>
        /// Pulsante Configura Parametri
        /// </summary>
        /// <param name="sender">Pulsante</param>
        /// <param name="e">Parametri evento</param>
        private void m_cBtnConfigurazioni_Click(object sender, MouseButtonEventArgs e)
        {
        }

        /// <summary>
        /// Imposta i controlli dello stato attivo.
        /// </summary>
        private void SetCurrentTabState()
        {
            try
            {
                // Greys both buttons, then gives the selected one its coloured image. The frame
                // always receives a new control, so anything held by the old one is lost. With
                // StartTab NotDefined, nothing changes.
                if (StartTab == eStartTab.Email)
                {
                    BitmapImage cBtnDef = new BitmapImage();
                    // BeginInit and EndInit bracket setting UriSource, so the image loads its pack
                    // resource when EndInit is called.
                    cBtnDef.BeginInit();
                    cBtnDef.UriSource = new Uri(@"pack://application:,,,/BralaVel;component/images/imBtnEmailGray.png", UriKind.Absolute);
                    cBtnDef.EndInit();
                    m_cImgEmail.Source = cBtnDef;

                    BitmapImage cBtnDefSms = new BitmapImage();
                    cBtnDefSms.BeginInit();
                    cBtnDefSms.UriSource = new Uri(@"pack://application:,,,/BralaVel;component/images/imBtnSmsGray.png", UriKind.Absolute);
                    cBtnDefSms.EndInit();
                    m_cImgSms.Source = cBtnDefSms;

                    BitmapImage cBtnEmail = new BitmapImage();
                    cBtnEmail.BeginInit();
                    cBtnEmail.UriSource = new Uri(@"pack://application:,,,/BralaVel;component/images/imBtnEmail.png", UriKind.Absolute);
                    cBtnEmail.EndInit();
                    m_cImgEmail.Source = cBtnEmail;

                    PTEmailUC cEmailUc = new UserCtrl.PTEmailUC();
                    m_cMainFrame.Content = cEmailUc;
                    return;
                }

                if (StartTab == eStartTab.Sms)
                {
                    BitmapImage cBtnDef = new BitmapImage();
                    cBtnDef.BeginInit();
                    cBtnDef.UriSource = new Uri(@"pack://application:,,,/BralaVel;component/images/imBtnEmailGray.png", UriKind.Absolute);
                    cBtnDef.EndInit();
                    m_cImgEmail.Source = cBtnDef;

                    BitmapImage cBtnDefSms = new BitmapImage();
                    cBtnDefSms.BeginInit();
                    cBtnDefSms.UriSource = new Uri(@"pack://application:,,,/BralaVel;component/images/imBtnSmsGray.png", UriKind.Absolute);
                    cBtnDefSms.EndInit();
                    m_cImgSms.Source = cBtnDefSms;

                    BitmapImage cBtnSms = new BitmapImage();
                    cBtnSms.BeginInit();
                    cBtnSms.UriSource = new Uri(@"pack://application:,,,/BralaVel;component/images/imBtnSms.png", UriKind.Absolute);
                    cBtnSms.EndInit();
                    m_cImgSms.Source = cBtnSms;

                    PTSmsUC cEmailUc = new UserCtrl.PTSmsUC();
                    m_cMainFrame.Content = cEmailUc;
                    return;
                }
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
                Hide_Click(null, null);
            }
        }

        /// <summary>
        /// Pulsante minimizza.
        /// </summary>
        /// <param name="sender">Pulsante</param>
        /// <param name="e">Parametri evento</param>
        private void m_cBtnMinimize_Click(object sender, RoutedEventArgs e)
        {
            // Minimizes to the tray and resumes polling.
            WindowState = WindowState.Minimized;
            ActivateTimer();
        }

        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            // Closing is always cancelled: the window minimizes and polling resumes. The app ends
            // through Exit_Click or one of the shutdown paths.
            e.Cancel = true;
            WindowState = WindowState.Minimized;
            ActivateTimer();
        }

        private void m_cBtnAggiornaCrediti_Click(object sender, MouseButtonEventArgs e)
        {
            OnAggiornaCrediti();
        }        

        public void OnAggiornaCrediti()
        {
            try
            {
                // Re-reads the current company's credit and then calls RefreshCredit, the same
                // order OnTimerSms uses. An exception is shown, but the window is not hidden.
                App.g_cDoc.CAziendaCorrente.UpdateCredito();
                App.g_cDbMngr.RefreshCredit();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("BralaVel", ex);
            }
        }
    }
}
