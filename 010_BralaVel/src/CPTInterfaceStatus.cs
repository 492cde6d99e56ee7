using System;
using BralaVel.Class;

namespace BralaVel
{
    /// <summary>
    /// Classe che mantiene le ultime impostazioni utilizzate dall'utente per le stampe dalla finestra CUScadenzario
    /// Vedi CEmlInt e  CSmsInt in CPTDocument
    /// </summary>
    public class CPTInterfaceStatus
    {
        /// <summary>
        /// Vedi proprieta CDataDaCrea
        /// </summary>
        private DateTime m_cDataDaCrea;
        /// <summary>
        /// Vedi proprieta CDataACrea
        /// </summary>
        private DateTime m_cDataACrea;
        /// <summary>
        /// Vedi propriet CDataDaInvio
        /// </summary>
        private DateTime m_cDataDaInvio;
        /// <summary>
        /// Vedi proprieta CDataAInvio
        /// </summary>
        private DateTime m_cDataAInvio;
        /// <summary>
        /// Vedi proprieta CsCliente
        /// </summary>
        private string m_csCliente;
        /// <summary>
        /// Vedi proprieta CsTesto
        /// </summary>
        private string m_csTesto;
        /// <summary>
        /// Vedi proprieta KStato
        /// </summary>
        private CPTInvii.eStato m_kStato;
        /// <summary>
        /// Vedi proprieta KTipo
        /// </summary>
        private CPTInvii.eTipo m_kTipo;
        /// <summary>
        /// Vedi proprieta KTipoEmail
        /// </summary>
        private CPTEmail.eTipoEmail m_kTipoEmail;
        /// <summary>
        /// Vedi proprieta BInviata
        /// </summary>
        private bool m_bInviata;
        /// <summary>
        /// Mantiene la data A INVIO
        /// </summary>
        public DateTime CDataAInvio
        {
            get { return m_cDataAInvio; }
            set { m_cDataAInvio = value; }
        }
        /// <summary>
        /// Mantiene la data DA INVIO
        /// </summary>
        public DateTime CDataDaInvio
        {
            get { return m_cDataDaInvio; }
            set { m_cDataDaInvio = value; }
        }
        /// <summary>
        /// Mantiene la data A CREAZIONE
        /// </summary>
        public DateTime CDataACrea
        {
            get { return m_cDataACrea; }
            set { m_cDataACrea = value; }
        }
        /// <summary>
        /// Mantiene la data DA CREAZIONE
        /// </summary>
        public DateTime CDataDaCrea
        {
            get { return m_cDataDaCrea; }
            set { m_cDataDaCrea = value; }
        }
        /// <summary>
        /// Mantiene il cliente scelto dalle combobox
        /// </summary>
        public string CsCliente
        {
            get { return m_csCliente; }
            set { m_csCliente = value; }
        }
        /// <summary>
        /// Mantiene il box di testo
        /// </summary>
        public string CsTesto
        {
            get { return m_csTesto; }
            set { m_csTesto = value; }
        }
        /// <summary>
        /// Vedi espressione CPTInvii.eStato
        /// </summary>
        public CPTInvii.eStato KStato
        {
            get { return m_kStato; }
            set { m_kStato = value; }
        }
        /// <summary>
        /// Vedi espressione CPTInvii.eTipo
        /// </summary>
        public CPTInvii.eTipo KTipo
        {
            get { return m_kTipo; }
            set { m_kTipo = value; }
        }
        /// <summary>
        /// Vedi espressione CPTEmail.eTipoEmail
        /// </summary>
        public CPTEmail.eTipoEmail KTipoEmail
        {
            get { return m_kTipoEmail; }
            set { m_kTipoEmail = value; }
        }
        /// <summary>
        /// Questa proprieta e' solo per l'interfaccia delle email e non e' obbligatoria.
        /// true = cerca le email inviate, false = cerca le email in attesa di invio
        /// </summary>
        public bool BInviata
        {
            get { return m_bInviata; }
            set { m_bInviata = value; }
        }
        /// <summary>
        /// Constructor().
        /// Imposta TUTTO a tutto e la stringa a vuoto
        /// </summary>
        public CPTInterfaceStatus()
        {
            // Tutti for state, type and e-mail type means no filter on that field. Client and text
            // start empty rather than null.
            m_kStato = CPTInvii.eStato.Tutti;
            m_kTipo = CPTInvii.eTipo.Tutti;
            m_csCliente = string.Empty;
            m_csTesto = string.Empty;
            // Each bound comes from its own DateTime.Now call, so the bounds carry the time of day
            // and differ by a few ticks. The creation range runs from two months back to now, and
            // the send range from now to two months ahead, so scheduled messages fall inside it by
            // default.
            m_cDataDaCrea = DateTime.Now.AddMonths(-2);
            m_cDataACrea = DateTime.Now;
            m_cDataDaInvio = DateTime.Now;
            m_cDataAInvio = DateTime.Now.AddMonths(2);
            m_kTipoEmail = CPTEmail.eTipoEmail.Tutti;
            // The e-mail view starts on sent messages.
            BInviata = true;
        }
    }
}
