namespace BralaVel.Class
{
    /// <summary>
    /// Questa classe serve per mantenere determinate proprieta' di comunicazioni unica
    /// erano da passare diverse proprieta' tra diversi form, ho preferito creare questa classe di passaggio
    /// </summary>
    public class CPTTblComUnica
    {
        /// <summary>
        /// Indica se e' da finestra di refertaggio o no
        /// </summary>
        private bool m_bRefPar = false;
        /// <summary>
        /// Indica se si e' arrivati tramite lo scadenziario Comunicazioni per abilitazione premanualistico
        /// </summary>
        private bool m_bAbilit = false;
        /// <summary>
        /// Indica se si e' arrivati da anagrafica cliente premanuale per esecuzione manuale
        /// </summary>
        private bool m_bExecuz = false;
        /// <summary>
        /// Local property for BCucredit
        /// </summary>
        private bool m_bCucredit = false;
        /// <summary>
        /// Local property for BCuintern
        /// </summary>
        private bool m_bCuintern = false;
        /// <summary>
        /// Local property for BCuClose
        /// </summary>
        private bool m_bCuClose = false;
        /// <summary>
        /// Local property for NIdUtente
        /// </summary>
        private int m_nIdUtente = 0;
        /// <summary>
        /// Local property for CsIdAzienda
        /// </summary>
        private string m_csIdAzienda = string.Empty;

        /// <summary>
        /// La Scheda tabella del cliente tramite il quale si deve aprire la comunicazione unica
        /// Questa variabile deve anda di pari passo col valore di BCucredit + CsIdAzienda + NIdUtente
        /// </summary>
        public bool BCuClose
        {
            // Nothing in this class checks the combinations described in these comments. Callers
            // setting BCucredit, BCuintern, CsIdAzienda and NIdUtente must keep them consistent
            // themselves.
            get { return m_bCuClose; }
            set { m_bCuClose = value; }
        }

        /// <summary>
        /// If true, the application will open a "Interna" or "Esterna" com unica,
        /// The interna or external will be defined by NIdUtente property
        /// </summary>
        public bool BCuintern
        {
            get { return m_bCuintern; }
            set { m_bCuintern = value; }
        }

        /// <summary>
        /// If true, the application will send email for the credit side
        /// </summary>
        public bool BCucredit
        {
            get { return m_bCucredit; }
            set { m_bCucredit = value; }
        }
        /// <summary>
        /// Mantiene il Bool del come le tab vengono aperte, se da finestra CU, o da premanualistica
        /// </summary>
        public bool BExecuz
        {
            get { return m_bExecuz; }
            set { m_bExecuz = value; }
        }
        /// <summary>
        /// Indica se si e' arrivati tramite lo scadenziario Comunicazioni per abilitazione premanualistico
        /// </summary>
        public bool BAbilit
        {
            get { return m_bAbilit; }
            set { m_bAbilit = value; }
        }
        /// <summary>
        /// Indica se e' da finestra di refertaggio o no
        /// </summary>
        public bool BRefPar
        {
            get { return m_bRefPar; }
            set { m_bRefPar = value; }
        }
        /// <summary>
        /// If BCuintern is set to true, we open a internal unica for the given CsIdAzienda.
        /// With this property, every app opened by this particular user will load only his local resource
        /// </summary>
        public string CsIdAzienda
        {
            get { return m_csIdAzienda; }
            set { m_csIdAzienda = value; }
        }

        /// <summary>
        /// If BCucredit is set to false, and BCuintern is set to true, this is the value of the particular user for
        /// which we SHOULD open the local CU for the given NIdUtente
        /// </summary>
        public int NIdUtente
        {
            get { return m_nIdUtente; }
            set { m_nIdUtente = value; }
        }
        /// <summary>
        /// Questa e' la Scheda tabella iniziale del cliente tramite il quale si deve aprire la comunicazione unica
        /// Vedi per valori CEQueryCustomerDetail
        /// </summary>
        public int NStartTab
        {
            get { return m_nStartTab; }
            set { m_nStartTab = value; }
        }

        /// <summary>
        /// Declared after its property, but all field initialisers run before the constructor body,
        /// so NStartTab still starts at 0.
        /// </summary>
        private int m_nStartTab = 0;
        /// <summary>
        /// Constructor
        /// </summary>
        public CPTTblComUnica()
        {
            // This repeats the declaration defaults. BCucredit, BCuintern and NStartTab are not
            // reset here and keep their initialisers: false, false and 0.
            m_bExecuz = m_bAbilit = m_bRefPar = false;
            m_nIdUtente = 0;
            CsIdAzienda = string.Empty;
            BCuClose = false;
        }



    }
}
