namespace BralaVel.Class
{
    /// <summary>
    /// Oggetto che rappresenta un messaggio prescelto PRIMO
    /// </summary>
    public class CPTSms
    {
        #region Private values
        /// <summary>
        /// Vedi proprieta NID
        /// </summary>
        private int m_nID;
        /// <summary>
        /// Vedi proprieta CsMsg
        /// </summary>
        private string m_csMsg;
        /// <summary>
        /// Vedi proprieta CsTypeSms
        /// </summary>
        private string m_csTypeSms;
        #endregion
        #region Lato public
        /// <summary>
        /// Identifica il messaggio prescelto all'interno del database
        /// </summary>
        public int NID
        {
            get { return m_nID; }
            set { m_nID = value; }
        }
        /// <summary>
        /// Mantiene il testo del messaggio
        /// </summary>
        public string CsMsg
        {
            get { return m_csMsg; }
            set { m_csMsg = value; }
        }
        /// <summary>
        /// Mantiene il tipo di messaggio
        /// </summary>
        public string CsTypeSms
        {
            get { return m_csTypeSms; }
            set { m_csTypeSms = value; }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// Costruttore di default
        /// </summary>
        public CPTSms()
        {
            // A new object starts with NID 0 and with empty strings rather than null, the same
            // defaults CPTInvii gives its text and CsTypeSms.
            NID = 0;
            CsMsg = string.Empty;
            CsTypeSms = string.Empty;
        }
        #endregion
    }
}
