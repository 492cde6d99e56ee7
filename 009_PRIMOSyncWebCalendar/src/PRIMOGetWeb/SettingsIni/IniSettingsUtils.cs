using System;

namespace PRIMOGetWeb.SettingsIni
{
    /// <summary>
    /// IniSettingsUtils foundation
    /// </summary>
    public class IniSettingsUtils
    {
        /// <summary>
        /// Entity file ini
        /// </summary>
        public class ParSyncro
        {
            /// <summary>
            /// Closed forever
            /// </summary>
            public bool? close { get; set; }

            /// <summary>
            /// Closed and open every days or every hours
            /// </summary>
            public bool? pause { get; set; }

            /// <summary>
            /// automatic syncro
            /// </summary>
            public bool? force { get; set; }

            /// <summary>
            /// Null unless the INI value parses as a TimeSpan, e.g. "23:00:00".
            /// </summary>
            public TimeSpan? stop_from { get; set; }

            public TimeSpan? stop_to { get; set; }

            /// <summary>
            /// Active and disactive the log
            /// </summary>
            public bool? EnableLog { get; set; }

            /// <summary>
            /// Number day show the log bakup
            /// </summary>
            public int? AddDayList { get; set; }

            /// <summary>
            /// After IniReader succeeds, never 0: 0 or an unparsable value becomes 5.
            /// </summary>
            public int? AllTimer { get; set; }

            public int? EvsTimer { get; set; }

            public string TempFilePath { get; set; }

            /// <summary>
            /// True when the ini file is empty
            /// </summary>
            public bool CheckIntegrity
            {
                // FileInfo.Length throws FileNotFoundException if the file is missing; IniReader
                // checks existence first.
                get
                {
                    System.IO.FileInfo fileInfo = new System.IO.FileInfo(IniSettingsManager._iniPath);
                    // Only a zero-byte file counts as empty; a file holding only whitespace does
                    // not.
                    return fileInfo.Length == 0 ? true : false;
                }
            }
        }
    }
}
