namespace ConnectorFE.Setting
{
    /// <summary>
    /// A relative path resolved against the current directory. It names the same file as
    /// IniSettingsManager._iniPath.
    /// </summary>
    public static class ParConnectConfig
    {
        #region Declarations

        /// <summary>
        /// Conserva il path del file di configurazione parametri connessione
        /// </summary>
        public static string ParPath { get { return "ParConnect.cnf"; } }
        #endregion
    }
}
