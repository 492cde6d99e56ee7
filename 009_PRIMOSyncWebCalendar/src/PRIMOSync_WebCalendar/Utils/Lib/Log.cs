/*
 * Appends timestamped lines to a daily general log and a contact log under a Log folder in the
 * current directory, and saves JSON snapshots under LogEvents. Paths are static fields set when
 * the class is first used. Only Write recomputes the general log name, so that log rolls to a new
 * file when the day changes, while the contact log keeps its startup name. Write and
 * WriteNewContact print their own errors to the console and swallow them, while SaveJsonFile
 * prints and rethrows.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace PRIMOSync_WebCalendar.Utils.Lib
{
    //legge il path dove si trova l eseguibile +\Log
    //restituisce la directory con le subDir e e poi il nome del file creato se non esiste
    //poi scriverò tutti i dati nel file di log tramite un try catch
    public static class Log
    {
        public class LogType
        {
            public String Messaggio { get; set; }
            public String Ora { get; set; }
        }

        private static string _pathName = Environment.CurrentDirectory + "\\Log";
        /// <summary>
        /// Each file name is log_ or contact_ followed by the four-digit year and MMdd from the
        /// moment the type is initialised.
        /// </summary>
        private static string _logDir = _pathName + "\\log_" + Convert.ToString(DateTime.Today.Year) + Convert.ToString(DateTime.Now.ToString("MMdd")) + ".txt";
        private static string _logContact = _pathName + "\\contact_" + Convert.ToString(DateTime.Today.Year) + Convert.ToString(DateTime.Now.ToString("MMdd")) + ".txt";

        //log events
        private static string _pathNameEvents = Environment.CurrentDirectory + "\\LogEvents";
        private static string _JsonFileName = _pathNameEvents + '\\';

        public static void Write(Exception pMessage, bool pExtendedLog, bool pIsException, string pInfoMessage, string pLabelString)
        {
            // Rebuilding the name on every call moves logging to the new day's file after
            // midnight; ShowLog uses whatever value this last left in _logDir.
            string lTemporarlogdir = _pathName + "\\log_" + Convert.ToString(DateTime.Today.Year) + Convert.ToString(DateTime.Now.ToString("MMdd")) + ".txt";
            if (lTemporarlogdir != _logDir)
            {
                _logDir = lTemporarlogdir;
            }

            try
            {
                string txtLine = "";
                if (pIsException)
                {
                    // When pIsException is true, pMessage must be non-null. A null one throws
                    // inside the try, so the line is not written and only the error text reaches
                    // the console.
                    txtLine = String.Format("[ERRORE: {0} ] - [INNER EXCEPTION: {1} ] - [ORA: {2} ] - [INFO: {3} ]", pMessage.Message, pMessage.InnerException, System.DateTime.Now, pInfoMessage);
                }
                else
                {
                    // Non-exception lines use pLabelString as a prefix and pInfoMessage as the
                    // text; pMessage is not read here and may be null.
                    txtLine = String.Format("[" + pLabelString + ":  " + pInfoMessage + " ] - [ORA: " + System.DateTime.Now.ToString() + "]");
                }

                //se la cartella "Log" non esiste nel path che si trova nel server viene creata
                //Creo il file di log se non esiste
                //Mentre se esiste scrivo il log nella prima linea vuota in fondo al file

                if (!Directory.Exists(_pathName))
                {
                    Directory.CreateDirectory("Log");
                }

                // Creates the file with this first line or appends to the existing one. Either way
                // exactly one line is written, and disposing the writer flushes it.
                if (!File.Exists(_logDir))
                {
                    StreamWriter logWrter = new StreamWriter(File.Create(_logDir));
                    logWrter.WriteLine(txtLine);
                    logWrter.Dispose();
                }
                else if (File.Exists(_logDir))
                {
                    StreamWriter logWrter = new StreamWriter(_logDir, true);
                    logWrter.WriteLine(txtLine);
                    logWrter.Dispose();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }


        //pLabelString puo essere
        //MOTIVAZIONI : CANCELLAZIONE NEL DATABASE WEB : pInsertedPrimo false , pIsDeleteOnWeb = true
        //NUOVA CLIENTE IMPORTATA DAL WEB : pInsertedPrimo true , pIsDeleteOnWeb = false
        //NUOVA CLIENTE GIà ESISTENTE NEL DB WEB E NEL DB PRIMO : pInsertedPrimo false , pIsDeleteOnWeb = false
        public static void WriteNewContact(string pLabelString, string pMainCode, string pRegID, bool pWriteCloseText,
            bool pIsDeleteOnWeb, bool pIsInsertedPrimo)
        {
            // Used in two calls per contact. With pWriteCloseText false it writes the opening line
            // with code, REG.ID, time and optional data; pLabelString must not be null then, since
            // its Length is read. With true it writes only the INSERTED-PRIMO and DELETED-WEB
            // flags, because txtLine starts empty.
            try
            {
                string txtLine = "";

                if (!pWriteCloseText)
                {
                    txtLine = String.Format("---- [ CODE: " + pMainCode + " - REG.ID " + pRegID + " ] - [ORA: " + System.DateTime.Now.ToString() + "]");
                    if (pLabelString.Length > 0)
                    {
                        txtLine += String.Format("[ DATI: " + pLabelString + " ] ");
                    }
                }

                if (pWriteCloseText)
                {
                    txtLine += String.Format("[ INSERTED-PRIMO: " + (pIsInsertedPrimo ? "yes" : "no") + " ] ** [ DELETED-WEB: " + (pIsDeleteOnWeb ? "yes" : "no") + " ] ----");
                }

                if (!Directory.Exists(_pathName))
                {
                    Directory.CreateDirectory("Log");
                }

                if (!File.Exists(_logContact))
                {
                    StreamWriter logWrter = new StreamWriter(File.Create(_logContact));
                    logWrter.WriteLine(txtLine);
                    logWrter.Dispose();
                }
                else if (File.Exists(_logContact))
                {
                    StreamWriter logWrter = new StreamWriter(_logContact, true);
                    logWrter.WriteLine(txtLine);
                    logWrter.Dispose();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }


        public static void SaveJsonFile(string pStrJson, string pSuffixFileName, bool pIsImport)
        {
            // Timestamp parts are not zero-padded (hour 9, minute 5, second 7 gives h_9.5.7.json),
            // and the name has one-second resolution.
            string pFileName = Convert.ToString(DateTime.Today.Year) + '.' +
                                    Convert.ToString(DateTime.Today.Month) + '.' +
                                    Convert.ToString(DateTime.Today.Day) + "h_" +
                                    Convert.ToString(DateTime.Now.Hour) + '.' +
                                    Convert.ToString(DateTime.Now.Minute) + '.' +
                                    Convert.ToString(DateTime.Now.Second) + ".json";
            string lFullPathJsonName = _JsonFileName + pSuffixFileName + pFileName;

            try
            {
                if (!Directory.Exists(_pathNameEvents))
                {
                    Directory.CreateDirectory("LogEvents");
                }

                // A file with the same suffix saved within the same second is deleted first, so
                // the later call replaces the earlier content.
                if (File.Exists(lFullPathJsonName))
                {
                    File.Delete(lFullPathJsonName);
                }

                if (!File.Exists(lFullPathJsonName))
                {
                    StreamWriter logWrter = new StreamWriter(File.Create(lFullPathJsonName));
                    logWrter.WriteLine(pStrJson);
                    logWrter.Dispose();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                throw;
            }

        }


        /// <summary>
        /// Writes message as a non-exception line with an empty label, so the line begins with "[:
        /// " followed by the message.
        /// </summary>
        public static void Write(string message, bool extLOG)
        {
            LogType messaggio = new LogType();
            messaggio.Ora = DateTime.Now.ToString();
            messaggio.Messaggio = message;

            Write(new Exception(message), extLOG, false, message, "");
        }

        /// <summary>
        /// Opens _logDir in Notepad only when both the folder and the file exist, and returns false
        /// otherwise. _logDir changes only inside Write, so before the first Write of a new day it
        /// still names the previous day's file.
        /// </summary>
        public static bool ShowLog()
        {
            if (Directory.Exists(_pathName) && File.Exists(_logDir))
            {
                Process.Start("notepad.exe", _logDir);
                return true;
            }

            return false;
        }

    }
}
