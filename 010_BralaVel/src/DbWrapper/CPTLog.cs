using BralaVel.Support;

namespace BralaVel.DbWrapper
{
    /// <summary>
    /// Classe che rapprsenta un messaggio di Log, verra' inserito nella tabella Log del DB
    /// </summary>
    public class CPTLog
    {
        #region Private values
        /// <summary>
        /// Proprieta ID del log
        /// </summary>
        private int m_nID;
        /// <summary>
        /// Vedi proprieta CsMsg
        /// </summary>
        private string m_csMsg;
        /// <summary>
        /// Vedi proprieta CsType
        /// </summary>
        private string m_csType;
        /// <summary>
        /// Id of the sent message this log belongs to; CPTInvii.CLog looks logs up by the message
        /// NID.
        /// </summary>
        private int m_nIDInvio;
        #endregion
        #region Lato Public
        /// <summary>
        /// Proprieta' ID del log
        /// </summary>
        public int NID
        {
            get { return m_nID; }
            set { m_nID = value; }
        }
        /// <summary>
        /// Messaggio di log
        /// </summary>
        public string CsMsg
        {
            get { return m_csMsg; }
            set { m_csMsg = value; }
        }
        /// <summary>
        /// Tipologia del log: Lista_Inviti, Programmazione_Inviti, Annullamento_Inviti, SMS_Predefiniti
        /// </summary>
        public string CsType
        {
            get { return m_csType; }
            set { m_csType = value; }
        }
        /// <summary>
        /// Mantiene il titolo ridotto
        /// </summary>
        public string CsMsgSmall
        {
            get
            {
                // Shortened message for lists, passed to CPTSupport.ResizeString with a limit of
                // 40.
                return CPTSupport.ResizeString(m_csMsg, 40);
            }
        }
        #endregion

        public int NIDInvio
        {
            get { return m_nIDInvio; }
            set { m_nIDInvio = value; }
        }

        #region Constructor
        /// <summary>
        /// Costruttore di default della classe
        /// </summary>
        public CPTLog()
        {
            NID             = 0;
            NIDInvio        = 0;

            // Strings start empty, not null, so a new log can be shown or shortened without null
            // checks.
            CsMsg = CsType = string.Empty;
        }
        #endregion
    }

}
