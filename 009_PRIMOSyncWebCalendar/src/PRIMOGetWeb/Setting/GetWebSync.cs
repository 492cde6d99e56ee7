namespace PRIMOGetWeb.Setting
{
    /// <summary>
    /// Percorso del file di parametrizzazione ini
    /// </summary>
    public static class ParSyncroConfig
    {
        /// <summary>
        /// Relative name, resolved against the working directory; IniSettingsManager._iniPath must
        /// name the same file.
        /// </summary>
        public static string ParPath
        {
            get { return "ParSync.cnf"; }
        }
    }

    /// <summary>
    /// Nome del file di configurazione XML
    /// </summary>
    public static class GetWebSync
    {
        public static string FileName
        {
            // Also resolved against the working directory, not the executable's folder.
            get { return "PrimoGetWeb.config"; }
        }
    }

    /// <summary>
    /// Esito di un'operazione
    /// </summary>
    public class ResultValidation
    {
        public bool Status { get; set; }

        public string Info { get; set; }
    }
}
