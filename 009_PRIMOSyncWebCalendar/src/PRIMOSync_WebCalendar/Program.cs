/*
 * Starts the sync window after seeding shared sync timestamps, and ends or flags this program when
 * no process named Primo is running. The public static fields are shared state for other code;
 * Main sets each current and next time to the same moment before the form runs.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using PRIMOSync_WebCalendar.Utils.Lib;

namespace PRIMOSync_WebCalendar
{
    static class Program
    {
        public static DateTime CurrentSyncDateTime;
        public static DateTime CurrentSyncDateTimeEvents;
        public static DateTime NextSyncDateTime;
        public static DateTime NextSyncDateTimeEvents;
        public static byte CountExecuteBillHistory = 0;
        
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            //DATETIME SYNC INIT
            CurrentSyncDateTime = DateTime.Now;
            CurrentSyncDateTimeEvents = DateTime.Now;
            NextSyncDateTime = CurrentSyncDateTime;
            NextSyncDateTimeEvents = CurrentSyncDateTimeEvents;

            Application.Run(new FrmSyncWebCalendar());
        }

        /// <summary>
        /// When GetProcessesByName finds no Primo process, it locates this process in the full list
        /// and asks its main window to close. It then releases the Process object and calls
        /// Environment.Exit(0), ending the program at once; isFirstTime true skips the log line.
        /// With Primo running it returns without doing anything.
        /// </summary>
        public static void ControlMainProcess(bool isFirstTime)
        {
            try
            {
                Process[] chk = Process.GetProcessesByName("Primo");
                if (chk.Length == 0)
                {
                    foreach (Process prcss in Process.GetProcesses())
                    {
                        if (Process.GetCurrentProcess().Id == prcss.Id)
                        {
                            prcss.CloseMainWindow();
                            prcss.Close();
                            if (!isFirstTime)
                                Log.Write(null, false, false, "**** **** **** CHIUSURA TASK **** **** **** ", "INFO GETWEB");
                            Environment.Exit(0);
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Same check without exiting: returns true when Primo is absent, false when it is present,
        /// and false as well when the process scan throws.
        /// </summary>
        public static bool ControlMainProcessExecuteProcedure(bool isFirstTime)
        {
            bool isClosed = false;
            try
            {
                Process[] chk = Process.GetProcessesByName("Primo");
                if (chk.Length == 0)
                {
                    foreach (Process prcss in Process.GetProcesses())
                    {
                        if (Process.GetCurrentProcess().Id == prcss.Id)
                        {
                            prcss.CloseMainWindow();
                            prcss.Close();
                            if (!isFirstTime)
                                Log.Write(null, false, false, "**** **** **** CHIUSURA TASK **** **** **** ", "INFO GETWEB");
                            isClosed = true;
                        }
                    }
                }
                return isClosed;
            }
            catch (Exception)
            {
                return false;
            }
        }

    }
}
