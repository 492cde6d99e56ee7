namespace MailSender
{
    /// <summary>
    /// Gestisce i metodi relativi alla tabella dei dati utilizzati per la
    /// validazione delle email
    /// </summary>
    public class CMSEmailData
    {
        #region Declaration

        /// <summary>
        /// Subject
        /// </summary>
        private string m_csSubject;
        /// <summary>
        /// Codice azienda
        /// </summary>
        private string m_csCodAzienda;
        /// <summary>
        /// Tipo email
        /// </summary>
        private string m_csTipoEmail;
        /// <summary>
        /// Codice cliente
        /// </summary>
        private string m_csCodCliente;
        /// <summary>
        /// Ragione sociale o nome cognome cliente
        /// </summary>
        private string m_csDescrCliente;
        /// <summary>
        /// Indirizzo email del cliente
        /// </summary>
        private string m_csIndEmail;
        /// <summary>
        /// Testo della email
        /// </summary>
        private string m_csTesto;
        /// <summary>
        /// Allegati email
        /// </summary>
        private string m_csAllegato;

        #endregion

        #region GET & SET
        public string CsSubject
        {
            get { return m_csSubject; }
            set { m_csSubject = value; }
        }

        public string CsAllegato
        {
            get { return m_csAllegato; }
            set { m_csAllegato = value; }
        }
        

        public string CsTesto
        {
            get { return m_csTesto; }
            set { m_csTesto = value; }
        }
        

        public string CsIndEmail
        {
            get { return m_csIndEmail; }
            set { m_csIndEmail = value; }
        }
        

        public string CsDescrCliente
        {
            get { return m_csDescrCliente; }
            set { m_csDescrCliente = value; }
        }
        

        public string CsCodCliente
        {
            get { return m_csCodCliente; }
            set { m_csCodCliente = value; }
        }
        

        public string CsTipoEmail
        {
            get { return m_csTipoEmail; }
            set { m_csTipoEmail = value; }
        }
        

        public string CsCodAzienda
        {
            get { return m_csCodAzienda; }
            set { m_csCodAzienda = value; }
        }

        #endregion
        #region Constructor
        public CMSEmailData()
        {
            // Every field starts as an empty string, so readers and bindings never get null unless
            // a caller assigns it. The attachment is a single string, and this class imposes no
            // format on it.
            m_csCodAzienda = m_csTipoEmail = m_csCodCliente = m_csDescrCliente = m_csIndEmail = m_csTesto = m_csAllegato = string.Empty;
            CsSubject = string.Empty;
        }
        #endregion



    }
}
