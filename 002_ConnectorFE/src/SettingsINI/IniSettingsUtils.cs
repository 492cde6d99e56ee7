/*
 * Holds the values read from ParConnect.cnf. Each nullable member stays null when its key was
 * missing or unparsable, and callers check for that to choose defaults. CheckIntegrity tests
 * whether the file on disk is empty, not the values in this object.
 */
#region NameSpaces

using System;
using System.IO;

#endregion

namespace ConnectorFE.SettingsINI
{
    public class IniSettingsUtils
    {
        public class ParConnect
        {
            public bool? close { get; set; }
            public bool? pause { get; set; }
            public bool? force { get; set; } = null;
            public TimeSpan? stop_from { get; set; } = null;
            public TimeSpan? stop_to { get; set; } = null;
            public bool? EnableLog { get; set; } = null;
            public int? AddDayList { get; set; } = null;
            public int? AllTimer { get; set; } = null;
            public int? BillsTimer { get; set; } = null;
            public string TempFilePath { get; set; }
            public string TempAliqIva { get; set; }

            public bool CheckIntegrity
            {
                get
                {
                    FileInfo fileInfo = new FileInfo(IniSettingsManager._iniPath);

                    // FileInfo.Length throws FileNotFoundException for a missing file, so
                    // IniReader checks File.Exists first.
                    if (fileInfo.Length == 0) return true;
                    return false;
                }
            }
        }

    }


    
    
}
