/*
 * Loads ParConnect.cnf into a ParConnect object, and creates the file with defaults when it is
 * missing or empty. IniReader reads the AZIONE flags, the TIMER integers, the PARAMETRI log flag
 * and stop window, and the TEMP path and VAT values. Anything absent or unparsable stays null.
 * Keys are cleared from each section after reading, but the parsed data is never written back.
 * Configuration makes a new manager for every read, so nothing is cached between reads.
 */
#region NameSpaces

using ConnectorFE.SettingsINI;
using IniParser;
using IniParser.Model;
using System;
using System.IO;

#endregion

namespace ConnectorFE.SettingsINI
{
    public class IniSettingsManager
    {

        #region PUBLIC PROPERTIES  
        
        /// <summary>
        /// The path is relative, so the file lives in the current working directory;
        /// ParConnect.CheckIntegrity reads this same static field.
        /// </summary>
        public static string _iniPath = "ParConnect.cnf";

        #endregion PUBLIC PROPERTIES

        #region PUBLIC MEMBERS
        /// <summary>
        /// Used only for CheckIntegrity, which checks the file on disk, not this instance's values.
        /// </summary>
        public IniSettingsUtils.ParConnect objSyncro = new IniSettingsUtils.ParConnect();
        #endregion PUBLIC MEMBERS

        #region CONTRUCTOR
        public IniSettingsManager()
        {
        }
        #endregion CONTRUCTOR

        #region PUBLIC METODS  
        public IniSettingsUtils.ParConnect IniReader()
        {
            if (File.Exists(_iniPath))
            {
                // A zero-byte file counts as broken and is rebuilt by CreateIni below.
                if (!objSyncro.CheckIntegrity)
                {
                    
                    FileIniDataParser reader = new FileIniDataParser();
                    IniData ini_data = reader.ReadFile(_iniPath);
                    var OutPutData = new IniSettingsUtils.ParConnect();

                    KeyDataCollection keyDataCollection;
                    keyDataCollection = ini_data["AZIONE"];
                    // CheckActivity maps T and F to true and false; any other text leaves the flag
                    // null.
                    OutPutData.close = CheckActivity(keyDataCollection["CLOSE"]);
                    OutPutData.pause = CheckActivity(keyDataCollection["PAUSE"]);
                    OutPutData.force = CheckActivity(keyDataCollection["FORCE"]);
                    // Clears keys only in the parsed copy; the file is not written here.
                    keyDataCollection.RemoveAllKeys();


                    keyDataCollection = ini_data["TIMER"];
                    // TryParse leaves AllTimer null for a missing or non-numeric ALL such as 60s,
                    // and Configuration.ReadSettings then copies the timers from the XML.
                    if (int.TryParse(keyDataCollection["ALL"], out int allTimer))
                    {
                        OutPutData.AllTimer = allTimer;
                    }
                    if (int.TryParse(keyDataCollection["BILLS"], out int billsTimer))
                    {
                        OutPutData.BillsTimer = billsTimer;
                    }
                    keyDataCollection.RemoveAllKeys();

                    keyDataCollection = ini_data["PARAMETRI"];
                    OutPutData.EnableLog = CheckActivity(keyDataCollection["ENABLE_LOG"]);
                    // Accepts TimeSpan text such as 23:00:00; anything else leaves the stop time
                    // null.
                    if (TimeSpan.TryParse(keyDataCollection["STOP_FROM"], out TimeSpan stop_from))
                    {
                        OutPutData.stop_from = stop_from;
                    }
                    if (TimeSpan.TryParse(keyDataCollection["STOP_TO"], out TimeSpan stop_to))
                    {
                        OutPutData.stop_to = stop_to;
                    }
                    keyDataCollection.RemoveAllKeys();

                    keyDataCollection = ini_data["TEMP"];

                    string strPath = "";
                    // A missing or empty PATH gives an empty string, never null.
                    if (!string.IsNullOrEmpty(keyDataCollection["PATH"])) { strPath = keyDataCollection["PATH"].ToString(); }
                    if (strPath.Length > 0)
                    {
                        OutPutData.TempFilePath = strPath;

                    }else { OutPutData.TempFilePath = ""; }

                    // TEMP keys are cleared only after both PATH and DEF_VAT are read; clearing
                    // them earlier would lose DEF_VAT.
                    keyDataCollection = ini_data["TEMP"];

                    string strSetValor = "";
                    // A missing or empty DEF_VAT falls back to 22.
                    if (!string.IsNullOrEmpty(keyDataCollection["DEF_VAT"])) { strSetValor = keyDataCollection["DEF_VAT"].ToString(); }
                    if (strSetValor.Length > 0)
                    {
                        OutPutData.TempAliqIva = strSetValor;

                    }
                    else { OutPutData.TempAliqIva = "22"; }
                    keyDataCollection.RemoveAllKeys();

                    return OutPutData;
                }
                else
                {
                    // The file is rebuilt, but this call still returns null; the defaults take
                    // effect on the next IniReader call.
                    CreateIni();
                }
            }
            else
            {
                CreateIni();
            }

            return null;
        }

        /// <summary>
        /// An empty file is written first, because ReadFile needs the file to exist. Defaults are
        /// then added: ALL 60, BILLS 2, all flags F, a pause from 23:00:00 to 23:10:00, and an empty
        /// PATH.
        /// </summary>
        private void CreateIni()
        {
            IniData data = new IniData();

            FileIniDataParser iniParser = new FileIniDataParser();
            // Overwrites any existing content, so a zero-byte file is replaced rather than merged.
            iniParser.WriteFile(_iniPath, data);


            var parser = new FileIniDataParser();
            IniData ini_data = parser.ReadFile(_iniPath);
            ini_data.Sections.AddSection("TIMER");
            ini_data["TIMER"].AddKey("ALL", "60");
            ini_data["TIMER"].AddKey("BILLS", "2");
            ini_data.Sections.AddSection("AZIONE");
            ini_data["AZIONE"].AddKey("CLOSE", "F");
            ini_data["AZIONE"].AddKey("PAUSE", "F");
            ini_data["AZIONE"].AddKey("FORCE", "F");
            ini_data.Sections.AddSection("PARAMETRI");
            ini_data["PARAMETRI"].AddKey("STOP_FROM", "23:00:00");
            ini_data["PARAMETRI"].AddKey("STOP_TO", "23:10:00");
            ini_data.Sections.AddSection("TEMP");
            ini_data["TEMP"].AddKey("PATH", "");
            ini_data["TEMP"].AddKey("DEF_VAT ", "22");

            parser.WriteFile(_iniPath, ini_data);
            // Reads the newly written, non-empty file again and discards the result.
            IniReader();

        }
        #endregion PUBLIC METHODS

        #region PRIVATE METHODS
        /// <summary>
        /// Case-sensitive: only exact T and F are recognised, and t, true, empty and null all give
        /// null.
        /// </summary>
        private bool? CheckActivity(string param)
        {
            if (!string.IsNullOrEmpty(param))
            {
                if (param.Equals("F"))
                {
                    return false;
                }
                else if (param.Equals("T"))
                {
                    return true;
                }
            }
            return null;
        }
        #endregion PRIVATE METHODS
    }
}
