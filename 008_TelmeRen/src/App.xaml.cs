/*
 * Keeps a single running instance: the constructor tries to take a named system mutex, shuts down
 * at once if another process already created it, and otherwise hooks Exit so the mutex is closed
 * when the application ends.
 */
using System;
using System.Windows;
using System.Threading;
using System.Diagnostics;

using System.Security.Principal;

namespace TelmeRen
{
    /// <summary>
    /// Application Class
    /// </summary>
    public partial class App : Application
    {
        private Mutex _mutex;

        /// <summary>
        /// Constructor
        /// </summary>
        public App()
        {
            Boolean _isNew;

            // The mutex is created already owned; _isNew comes back false when the named mutex
            // existed before, which means another instance holds it.
            _mutex = new Mutex(true, "TelmeRen", out _isNew);

            if (!_isNew)
            {
                Process currentProcess = Process.GetCurrentProcess();

                Process[] runningProcesses = Process.GetProcessesByName(currentProcess.ProcessName);

                foreach (Process process in runningProcesses)
                {
                    if (process.Id != currentProcess.Id)
                    {
                        break;
                    }
                }

                Current.Shutdown();
            }
            else
            {
                // Only the first instance subscribes, so only it closes the mutex on exit.
                Exit += CloseMutexHandler;
            }
        }

        /// <summary>
        /// App Exit
        /// </summary>
        protected virtual void CloseMutexHandler(object sender, EventArgs e)
        {
            _mutex?.Close();
        }
    }
}
