namespace ConnectorFE.Setting
{
    /// <summary>
    /// Classe di configurazione parametri prferenze WinForm.
    /// </summary>
    public static class ConnectFE
    {
        /// <summary>
        /// Percorso file di configurazione dell'applicazione
        /// </summary>
        public static string FileName { get { return "ConnectorFE.config"; } }
    }
}
