/*
 * Groups application-wide state: the currently selected CMSAzienda, a connection string and a
 * database-type code.
 */
namespace MailSender
{
    public class CMSDocument
    {
        private CMSAzienda m_cAziendaCorrente;

        public CMSAzienda CAziendaCorrente
        {
            get { return m_cAziendaCorrente; }
            set { m_cAziendaCorrente = value; }
        }
        private string m_csConnString;

        public string CsConnString
        {
            get { return m_csConnString; }
            set { m_csConnString = value; }
        }
        /// <summary>
        /// CMSSelezionaTemplateDlg compares this with "0" to choose between the two
        /// CMSDbTemplateMngr method families.
        /// </summary>
        private string m_csDBType; 

        public string CsDBType
        {
            get { return m_csDBType; }
            set { m_csDBType = value; }
        }
        
    
    }
}
