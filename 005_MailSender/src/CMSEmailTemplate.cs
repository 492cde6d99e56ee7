namespace MailSender
{
    /// <summary>
    /// Gestisce il model della tabella EMAIL_TEMPLATE
    /// </summary>
    public class CMSEmailTemplate
    {
        #region Declaration
        /// <summary>
        /// Nome del template
        /// </summary>
        private string m_csName;
        /// <summary>
        /// Tempate caricato
        /// </summary>
        private string m_csTemplData;
        /// <summary>
        /// Codice id sul Database
        /// </summary>
        private int m_nId;
        #endregion

        #region GET & SET
        public int NId
        {
            get { return m_nId; }
            set { m_nId = value; }
        }
        
        public string CsTemplData
        {
            get { return m_csTemplData; }
            set { m_csTemplData = value; }
        }
        
        public string CsName
        {
            get { return m_csName; }
            set { m_csName = value; }
        }
        #endregion

        #region Constructor
        public CMSEmailTemplate()
        {
            // NId 0 marks a template not loaded from the database, because the by-id lookups
            // reject ids of 0 or less. Name and body stay null until set.
            NId = 0; 
        }
        #endregion
    }
}
