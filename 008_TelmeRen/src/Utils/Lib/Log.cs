using TelmeRen.Resources.UI.Controls.Models;
using TelmeRen.Resources.UI.Controls.VM;
using System;
using System.Diagnostics;
using System.IO;
using System.Windows;
using System.Windows.Threading;

namespace TelmeRen.Utils.Lib
{
    /// <summary>
    /// Classe delegata a registrare i log: data e ora, e messaggio.
    /// </summary>
    public static class Log
    {
        /// <summary>
        /// Relative to the current directory, so the log location depends on where the process was
        /// started.
        /// </summary>
        static string _pathName = Environment.CurrentDirectory + @"\Log";
        /// <summary>
        /// Month and day are not zero-padded, e.g. 3 January 2024 gives log_202413.txt, which can
        /// collide with 13 January 2024.
        /// </summary>
        static string _logDir = _pathName + @"\log_" + Convert.ToString(DateTime.Today.Year) + Convert.ToString(DateTime.Today.Month) + Convert.ToString(DateTime.Today.Day) + ".txt";

        /// <summary>
        /// Effettua la scrittura del messaggio nel file di Log, o crea un nuovo file qualora non fosse già esistente.
        /// </summary>
        /// <param name="message">
        /// Messaggio da scrivere nel file di Log.
        /// </param>
        public static void Write(Exception message, bool extendedLog)
        {
            try
            {
                string MyMess = string.Format("[MESSAGGIO: {0} ] - [INNER EXCEPTION: {1} ] - [ORA: {2} ]", message.Message, message.InnerException, DateTime.Now);
                // Extended mode replaces the whole line with the message alone, dropping the inner
                // exception and timestamp.
                if (extendedLog)
                {
                    MyMess = string.Format("[LISTA: {0} ] ", message.Message);
                }

                if (!Directory.Exists(_pathName))
                {
                    // Creates "Log" relative to the current directory, matching _pathName only
                    // while that directory is unchanged.
                    Directory.CreateDirectory("Log");
                }

                if (!(File.Exists(_logDir)))
                {
                    var myFile = File.Create(_logDir);
                    TextWriter tw = new StreamWriter(myFile);
                    tw.WriteLine(MyMess);
                    tw.Dispose();
                }

                else if (File.Exists(_logDir))
                {
                    TextWriter tw = new StreamWriter(_logDir, true);
                    tw.WriteLine(MyMess);
                    tw.Dispose();
                }

            }
            catch (Exception ex)
            {
                // Logging failures are swallowed so that writing the log never interrupts
                // synchronization.
                Console.WriteLine(ex.Message);
            }


        }


        public static void Write(string message, bool extLOG)
        {
            // Viene aggiunta alla timeline la stringa corrente.
            Action updateBool = () =>
            {
                ViewModelClass.Instance.LogCollection.Insert(0, new TelmeRen.Resources.UI.Controls.Models.Log { Ora = DateTime.Now.ToString(),  Messaggio = message });
            };
            // The collection is bound to the UI, so the insert is marshalled to the dispatcher;
            // index 0 keeps the newest entry on top.
            Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Background, new Action(updateBool));

            // Plain messages are wrapped in an exception so both overloads share one file format.
            Write(new Exception(message), extLOG);
        }





        /// <summary>
        /// Effettua l'apertura del file di Log.
        /// </summary>
        public static bool ShowLog()
        {
            if (Directory.Exists(_pathName) && File.Exists(_logDir))
            {
                // Opens only today's file; returns false if nothing has been logged today.
                Process.Start("notepad.exe", _logDir);
                return true;

            }
            else
            {
                return false;
            }
        }


    }
}
