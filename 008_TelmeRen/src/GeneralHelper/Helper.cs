using TelmeRen.Resources.UI.Controls.VM;
using TelmeRen.Settings;
using TelmeRen.Utils.Lib;
using System;
using System.IO;
using System.Text.RegularExpressions;

namespace TelmeRen.GeneralHelper
{
    /// <summary>
    /// Static helpers for email validation, the database check and the pause window that gates
    /// synchronization.
    /// </summary>
    public static class Helper
    {
        public static bool ValidateEmail(string email)
        {
            const string patternStrict =
     @"^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$";

            Regex reStrict = new Regex(patternStrict);
            // Null or empty input returns false before the regex runs.
            if (!string.IsNullOrEmpty(email) && reStrict.IsMatch(email))
                return true;
            else
                return false;
        }

        /// <summary>
        /// Verifica esistenza database
        /// </summary>
        /// <returns></returns>
        public static bool CheckDbExistence()
        {
            // Only the file's presence is checked; an unreadable or empty file still returns true.
            var ExistsFile = File.Exists(DbConfig.DbPath);
            if (!ExistsFile)
            {
                // The caller stops synchronization on false, so this log line is the only trace of
                // why nothing was synced.
                Log.Write("Database non esistente. Impossibile avviare la sincronizzazione.", false);
                return false;
            }

            else
            {
                return true;
            }

        }

        
        /// <summary>
        /// Ritorna se l'orario è compreso o meno.
        /// </summary>
        /// <remarks>Metodo per l'avvio della sincronizzazione.
        /// Verifica se l'orario è compreso nell'intervallo tra StopFrom e StopTo, ovvero se l'utente ha selezionato di non effetturare la sincronizzazioni per determinate orari (es.: dalle 12.45 alle 15.30)
        /// </remarks>
        /// <returns>true se l'orario rientra nell'intervallo (quindi da NON effetturare la sincronizzazione).
        /// false se l'orario non rientra nell'intervallo (quindi da effetturare la sincronizzazione).
        /// </returns>
        public static bool IsInRange
        {
            get
            {
                var start = ViewModelClass.Instance.StopFrom;
                var end = ViewModelClass.Instance.StopTo;
                var now = DateTime.Now.TimeOfDay;

                // When start is after end the window wraps past midnight, e.g. 22:00 to 06:00
                // covers 23:30 and 05:00 but not 12:00.
                if (start <= end)
                {
                    // start and stop times are in the same day
                    if (now >= start && now <= end)
                    {
                        // current time is between start and stop
                        return true;
                    }
                    return false;
                }
                else
                {
                    // start and stop times are in different days
                    if (now >= start || now <= end)
                    {
                        // current time is between start and stop
                        return true;
                    }
                    return false;
                }
            }
        }

    }
}
