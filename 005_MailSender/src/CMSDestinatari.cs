/*
 * Holds one mail recipient: its id, address, display name, description, a sex field and a
 * selection flag. It also builds a label that joins the description with the id.
 */
namespace MailSender
{
    /// <summary>
    /// Gestisce tutti i parametri relativi ai destinatari della email
    /// </summary>
    public class CMSDestinatari
    {
        private string m_csDescr;
        private string m_csDisplayName;
        private string m_csId;
        private string m_csAddress;
        private string m_csSesso;
        private bool m_bIsSelezionato;


        public string CsSesso
        {
            get { return m_csSesso; }
            set { m_csSesso = value; }
        }

        public string CsAddress
        {
            get { return m_csAddress; }
            set { m_csAddress = value; }
        }

        public string CsId
        {
            get { return m_csId; }
            set { m_csId = value; }
        }

        public string CsDisplayName
        {
            get { return m_csDisplayName; }
            set { m_csDisplayName = value; }
        }

        public string CsDescr
        {
            get { return m_csDescr; }
            set { m_csDescr = value; }
        }

        public string CsDescrAlias
        {
            // Builds a label from the description and the id; for example, description "Rossi" and
            // id "42" give "Rossi (42)".
            get { return m_csDescr + " (" + CsId + ")"; }
        }

        public CMSDestinatari()
        {
            // Every string starts empty rather than null, so CsDescrAlias on a new object gives "
            // ()". BIsSelezionato starts false.
            m_csSesso = m_csAddress = m_csId = m_csDisplayName = m_csDescr = string.Empty;
        }

        public bool BIsSelezionato
        {
            get { return m_bIsSelezionato; }
            set { m_bIsSelezionato = value; }
        }
    }
}
