/*
 * Loads sync settings from the INI file ParSyncro.cnf into a ParSyncro object, and writes a
 * default file when that file is missing or empty. IniReader parses only an existing, non-empty
 * file; otherwise it calls CreateIni, which writes the AZIONE and PARAMETRI sections with defaults
 * and then reads them back once, while the original caller still receives null. Every flag goes
 * through CheckActivity, so each ends up true, false or null.
 */
using IniParser;
using IniParser.Model;
using System;
using System.IO;

namespace ExportGoogleCalendar.SettingsIni
{
    public class IniSettingsManager
    {
        /// <summary>
        /// The path is relative, so it resolves against the process working directory.
        /// </summary>
        private string _iniPath = "ParSyncro.cnf";

        public ParSyncro IniReader()
        {
            if (File.Exists(_iniPath))
            {
                // CheckIntegrity is true when the file has zero bytes, so this branch parses only
                // a file that has content.
                if (!CheckIntegrity)
                {
                    // Oggetto per la lettura del file INI
                    FileIniDataParser parser = new FileIniDataParser();


                    // Legge il file INI
                    IniData dati = parser.ReadFile(_iniPath);
                    ParSyncro ps = new ParSyncro();

                    // Legge i parametri inseriti nel file INI
                    KeyDataCollection sezioneAzione = dati["AZIONE"];
                    // Only the exact uppercase letters T and F count; "t", "SI" or a blank value
                    // leave the flag null.
                    ps.close = CheckActivity(sezioneAzione["CLOSE"]);
                    ps.pause = CheckActivity(sezioneAzione["PAUSE"]);
                    ps.force = CheckActivity(sezioneAzione["FORCE"]);
                    // non mi serve più
                    sezioneAzione.RemoveAllKeys();

                    KeyDataCollection sezioneParametri = dati["PARAMETRI"];
                    ps.deleteCloseEv = CheckActivity(sezioneParametri["DELCLEV"]);
                    ps.EnableLog = CheckActivity(sezioneParametri["ENABLE_LOG"]);
                    // ADDDAY_LIST must hold an integer: blank or non-numeric text makes
                    // Int32.Parse throw, and the exception leaves IniReader.
                    ps.AddDayList = Int32.Parse(sezioneParametri["ADDDAY_LIST"]);

                    TimeSpan ts;
                    bool isDateValid;
                    // A value such as "22:30" becomes 22 hours 30 minutes; text that fails to
                    // parse leaves stop_from null instead of throwing.
                    isDateValid = TimeSpan.TryParse(sezioneParametri["STOP_FROM"], out ts);
                    if (isDateValid)
                    {
                        ps.stop_from = ts;
                    }
                    isDateValid = TimeSpan.TryParse(sezioneParametri["STOP_TO"], out ts);
                    if (isDateValid)
                    {
                        ps.stop_to = ts;
                    }

                    return ps;
                }
                else
                {
                    // Crea il file INI ed i suoi parametri
                    CreateIni();
                }
            }
            else
            {
                // Crea il file INI ed i suoi parametri
                CreateIni();
            }

            return null;
        }

        private void CreateIni()
        {
            IniData dati = new IniData();

            FileIniDataParser parser = new FileIniDataParser();

            // The empty data is written first, so the file exists before it is read back and
            // extended.
            parser.WriteFile(_iniPath, dati);

            dati = new FileIniDataParser().ReadFile(_iniPath);

            dati.Sections.AddSection("AZIONE");

            dati["AZIONE"].AddKey("CLOSE", "F");
            dati["AZIONE"].AddKey("PAUSE", "F");
            dati["AZIONE"].AddKey("FORCE", "F");

            dati.Sections.AddSection("PARAMETRI");

            // Keys added without a value are written empty, so on the next read stop_from, stop_to
            // and deleteCloseEv stay null.
            dati["PARAMETRI"].AddKey("STOP_FROM");
            dati["PARAMETRI"].AddKey("STOP_TO");
            dati["PARAMETRI"].AddKey("ENABLE_LOG", "F");
            dati["PARAMETRI"].AddKey("DELCLEV");
            dati["PARAMETRI"].AddKey("ADDDAY_LIST", "7");

            parser.WriteFile(_iniPath, dati);

            // This nested read parses the file just written, but its result is discarded, so the
            // call that created the file still returns null.
            IniReader();
        }

        /// <summary>
        /// Maps "F" to false and "T" to true; anything else, including null, empty or lowercase
        /// text, gives null.
        /// </summary>
        private Boolean? CheckActivity(string param)
        {
            if (!string.IsNullOrEmpty(param))
            {
                if (param.Equals("F"))
                {
                    return false;
                }
                else
                {
                    if (param.Equals("T"))
                    {
                        return true;
                    }
                }
            }
            return null;
        }

        public bool CheckIntegrity
        {
            get
            {
                if (new FileInfo(_iniPath).Length == 0)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Nullable properties let an absent or unparseable setting stay null, distinct from an
        /// explicit false or zero.
        /// </summary>
        public class ParSyncro
        {
            public Boolean? close { get; set; }
            public Boolean? pause { get; set; }
            public Boolean? force { get; set; }
            public Nullable<TimeSpan> stop_from { get; set; }
            public Nullable<TimeSpan> stop_to { get; set; }
            public Boolean? deleteCloseEv { get; set; }
            public Boolean? EnableLog { get; set; }
            public int? AddDayList { get; set; }
        }
    }
}
