/*
 * Loads the INI parameter file into a ParSyncro: flags come from AZIONE, intervals from TIMER, the
 * log switch and stop window from PARAMETRI, and a path from TEMP. When the file is missing or
 * lacks the text AZIONE, CreateIni rewrites it with defaults and then calls IniReader again,
 * discarding that call's result. The nested call finds AZIONE, so it does not recurse further.
 * IniReader returns null when the file was missing or a parse fails, and an empty ParSyncro on an
 * IO error.
 */
using System;
using System.Linq;
using IniParser;
using IniParser.Model;
using IniParser.Exceptions;
using static PRIMOGetWeb.SettingsIni.IniSettingsUtils;

namespace PRIMOGetWeb.SettingsIni
{
    /// <summary>
    /// IniReader founction
    /// </summary>
    public class IniSettingsManager
    {
        public IniSettingsUtils.ParSyncro objSyncro = new IniSettingsUtils.ParSyncro();

        /// <summary>
        /// This is a relative path, so it resolves against the working directory.
        /// ParSyncro.CheckIntegrity reads this same field.
        /// </summary>
        public static string _iniPath = @"ParSync.cnf";

        /// <summary>
        /// Legge il file di parametrizzazione ini
        /// </summary>
        /// <returns></returns>
        public IniSettingsUtils.ParSyncro IniReader()
        {
            IniSettingsUtils.ParSyncro objSyncro = new IniSettingsUtils.ParSyncro();
            try
            {
                if (System.IO.File.Exists(_iniPath))
                {
                    // This is a plain substring test, so AZIONE anywhere in the text, even inside
                    // a value, counts as the new format. An existing file without it is
                    // overwritten with defaults and then parsed in this same call.
                    if (System.IO.File.ReadAllText(_iniPath).IndexOf("AZIONE") == -1) //DIFFERENZA TRA IL VECCHIO FILE DI PARAMETRIZZAZIONE E QUELLO NUOVO
                    {
                        this.CreateIni();
                    }

                    if (!objSyncro.CheckIntegrity)
                    {
                        try
                        {
                            FileIniDataParser parser = new FileIniDataParser();
                            IniData data = parser.ReadFile(_iniPath);

                            //A Z I O N E
                            KeyDataCollection keyParSyncro = data["AZIONE"];
                            // Only an exact T or F is recognized. A missing, lowercase or other
                            // value gives null, which becomes false here.
                            objSyncro.close = CheckActivity(keyParSyncro["CLOSE"]) == null ? false : CheckActivity(keyParSyncro["CLOSE"]);
                            objSyncro.pause = CheckActivity(keyParSyncro["PAUSE"]) == null ? false : CheckActivity(keyParSyncro["PAUSE"]);
                            objSyncro.force = CheckActivity(keyParSyncro["FORCE"]) == null ? false : CheckActivity(keyParSyncro["FORCE"]);
                            // Clears only the in-memory section; the file is not written back.
                            keyParSyncro.RemoveAllKeys();

                            //T I M E R
                            keyParSyncro = data["TIMER"];
                            int timerValue;
                            // Zero or unparsable text falls back to 5. For example, ALL=60 gives
                            // 60, ALL=0 or ALL=abc gives 5, and a negative number passes through
                            // unchanged.
                            if (Int32.TryParse(keyParSyncro["ALL"], out timerValue))
                                objSyncro.AllTimer = (timerValue == 0 ? 5 : timerValue);
                            else
                                objSyncro.AllTimer = Convert.ToInt32(5);

                            if (Int32.TryParse(keyParSyncro["EVS"], out timerValue))
                                objSyncro.EvsTimer = (timerValue == 0 ? 5 : timerValue);
                            else
                                objSyncro.EvsTimer = Convert.ToInt32(5);

                            keyParSyncro.RemoveAllKeys();

                            //P A R A M E T R I
                              keyParSyncro = data["PARAMETRI"];

                            // Unlike the AZIONE flags, a missing or invalid ENABLE_LOG stays null.
                            // CreateIni writes no ENABLE_LOG key.
                            objSyncro.EnableLog = CheckActivity(keyParSyncro["ENABLE_LOG"]);
                            TimeSpan tsFrom;
                            // A value that TimeSpan.TryParse rejects, including an empty string,
                            // leaves the stop time null.
                            if (TimeSpan.TryParse(keyParSyncro["STOP_FROM"], out tsFrom))
                                objSyncro.stop_from = tsFrom;
                            TimeSpan tsTo;
                            if (TimeSpan.TryParse(keyParSyncro["STOP_TO"], out tsTo))
                                objSyncro.stop_to = tsTo;
                            keyParSyncro.RemoveAllKeys();

                            //T E M P
                              keyParSyncro = data["TEMP"];
                            string FilePath = "";
                            // A missing or empty PATH becomes an empty string, never null.
                            if (!string.IsNullOrEmpty(keyParSyncro["PATH"]))
                            {
                                FilePath = keyParSyncro["PATH"].ToString();
                            }
                            
                            if (FilePath.Length > 0)
                            {
                                objSyncro.TempFilePath = FilePath;
                            }
                                else
                            {
                                objSyncro.TempFilePath = "";
                            }
                            return objSyncro;
                        }
                        catch (ParsingException)
                        {
                            // Only parse errors become null here; other exception types, apart
                            // from IOException, propagate to the caller.
                            return null;
                        }
                    }
                    else
                        CreateIni();
                }
                else
                    CreateIni();

                // This is reached after CreateIni handles a missing file, so the caller gets null
                // even though defaults were just written.
                return null;
            }
            catch (System.IO.IOException ioEx)
            {
                // An IOException anywhere above, including one while CreateIni writes, returns the
                // fresh ParSyncro with every field still null.
                return objSyncro;
            }
        }

        /// <summary>
        /// Method for create a new record in ini file
        /// </summary>
        /// <returns></returns>
        private void CreateIni()
        {
            IniData data = new IniData();

            //Se il file non esiste, lo riscrivo

            FileIniDataParser parser = new FileIniDataParser();
            // Writing empty data first creates the file or truncates an existing one, so any
            // earlier content is lost.
            parser.WriteFile(_iniPath, data);

            data = new FileIniDataParser().ReadFile(_iniPath);
            data.Sections.AddSection("TIMER");
            // Defaults: timers ALL 60 and EVS 5, all AZIONE flags F, a stop window from 23:00:00
            // to 23:10:00, and an empty TEMP path.
            data["TIMER"].AddKey("ALL", "60");
            data["TIMER"].AddKey("EVS", "5");

            data.Sections.AddSection("AZIONE");
            data["AZIONE"].AddKey("CLOSE", "F");
            data["AZIONE"].AddKey("PAUSE", "F");
            data["AZIONE"].AddKey("FORCE", "F");//forzo l'esecuzione del metodo syncro

            data.Sections.AddSection("PARAMETRI");
            data["PARAMETRI"].AddKey("STOP_FROM", "23:00:00");
            data["PARAMETRI"].AddKey("STOP_TO", "23:10:00");

            data.Sections.AddSection("TEMP");
            data["TEMP"].AddKey("PATH", "");

            parser.WriteFile(_iniPath, data);
            this.IniReader();//riavvio la lettura del file
        }

        /// <summary>
        /// Mehod for Check data setting in ini file
        /// </summary>
        /// <param name="param">Property read from Ini</param>
        /// <returns></returns>
        private bool? CheckActivity(string param)
        {
            // The comparison is exact and case-sensitive, so lowercase t or a padded value returns
            // null.
            if ((!string.IsNullOrEmpty(param)))
            {
                if (param.Equals("F"))
                    return false;

                if (param.Equals("T"))
                    return true;
            }

            return null;
        }

        
    }
}
