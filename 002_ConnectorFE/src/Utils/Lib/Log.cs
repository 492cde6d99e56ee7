/*
 * Appends one timestamped line per call to a daily text file in a Log folder under the working
 * directory, creating the folder and file when needed. File paths are fixed when the class is
 * first used, so a process that runs past midnight keeps writing to the first day's file. Write
 * does not throw: failures are printed to the console.
 */
#region Namespaces

using System;
using System.Diagnostics;
using System.IO;

#endregion

namespace ConnectorFE.Utils.Lib
{
    public class Log
    {
        public class LogType
        {
            public string Messaggio { get; set; }
            public string Ora { get; set; }
        }

        private static string _pathName = Environment.CurrentDirectory + @"\Log";
        /// <summary>
        /// The MMdd format zero-pads the month and day, while the year is added as it is.
        /// </summary>
        private static string _logDir = _pathName + @"\log_" + Convert.ToString(DateTime.Today.Year) + Convert.ToString(DateTime.Now.ToString("MMdd")) + ".txt";
        private static string _logFE = _pathName + @"\logFE_" + Convert.ToString(DateTime.Today.Year) + Convert.ToString(DateTime.Now.ToString("MMdd")) + ".txt";
        public static void Write(Exception pMessage, bool pExtendedLog, bool pIsException, string pInfoMessage, string pLabelString)
        {
            try
            {
                string vLineInfoLog = "";

                if (pIsException)
                {
                    // pMessage must not be null on this path; it is never read when pIsException
                    // is false.
                    vLineInfoLog = string.Format("[ERRORE: {0} ] - [INNER EXCEPTION: {1} ] - [ORA: {2} ] - [INFO: {3} ]", pMessage.Message, pMessage.InnerException, DateTime.Now, pInfoMessage);
                }
                else
                {
                    vLineInfoLog = string.Format("[" + pLabelString + ":  " + pInfoMessage + " ] - [ORA: " + DateTime.Now.ToString() + "]");
                }
               

                //Check if directory doesn't exist
                if (!Directory.Exists(_pathName))
                {
                    // Relative to the current directory, so it matches _pathName only while the
                    // working directory is unchanged since start-up.
                    Directory.CreateDirectory("Log");
                }

                // Write to the file:   
                if (!File.Exists(_logDir))
                {
                    StreamWriter sw = new StreamWriter(File.Create(_logDir));
                    sw.WriteLine(vLineInfoLog);
                    sw.Dispose();
                }
                else if (File.Exists(_logDir))
                {
                    StreamWriter sw = new StreamWriter(_logDir, true);
                    sw.WriteLine(vLineInfoLog);
                    sw.Dispose();
                }

            }

            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
        }



        /// <summary>
        /// if you want to write in log something. You can use this method
        /// </summary>
        /// <param name="message">value of message</param>
        /// <param name="extLOG">enable extended log</param>
        public static void Write(string message, bool extLOG)
        {
            // The Exception only fits the main overload. With pIsException false, the line holds
            // the message and an empty label, such as "[:  text ] - [ORA: ...]".
            Write(new Exception(message), extLOG, false, message, "");
        }

        /// <summary>
        /// This method show log file 
        /// </summary>
        public static bool ShowLog()
        {
            // Opens today's log in Notepad only when it already exists; otherwise it returns false
            // without creating the file.
            if (Directory.Exists(_pathName) && File.Exists(_logDir))
            {
                Process.Start("notepad.exe", _logDir);
                return true;
            }

            return false;
        }
    }
}
