using System;
using BralaVel.Class;

namespace BralaVel
{
    /// <summary>
    /// Classe che mantiene le ultime impostazioni del documento corrente
    /// </summary>
    public class CPTDocument
    {
        /// <summary>
        /// Vedi proprieta CEmIntStatus
        /// </summary>
        private CPTInterfaceStatus m_cEmIntStatus;
        /// <summary>
        /// Vedi proprieta CSMSIntStatus
        /// </summary>
        private CPTInterfaceStatus m_cSMSIntStatus;
        /// <summary>
        /// Vedi proprieta CAziendaCorrente
        /// </summary>
        private CPTAzienda m_cAziendaCorrente;
        /// <summary>
        /// Vedi proprieta NCredito
        /// </summary>
        private int m_nCredito;
        /// <summary>
        /// Vedi proprieta CsConnString
        /// </summary>
        private string m_csConnString;
        /// <summary>
        /// Vedi proprieta CsDBType
        /// </summary>
        private string m_csDBType;
        /// <summary>
        /// Vedi proprieta BOldInternetState
        /// </summary>
        private bool m_bOldInternetState;

        /// <summary>
        /// Both flags start false, and nothing in this class sets or reads them.
        /// </summary>
        private bool m_bIsDeleting = false;
        private bool m_bInvalidAccountSms = false;
        /// <summary>
        /// Vedi proprieta CMainWindow
        /// </summary>
        private PTMainWin m_cMainWindow;

        public CPTInterfaceStatus CEmIntStatus
        {
            get { return m_cEmIntStatus; }
            set { m_cEmIntStatus = value; }
        }

        public CPTInterfaceStatus CSMSIntStatus
        {
            get { return m_cSMSIntStatus; }
            set { m_cSMSIntStatus = value; }
        }
        /// <summary>
        /// Azienda corrente per l'utente corrente
        /// </summary>
        public CPTAzienda CAziendaCorrente
        {
            // The constructor does not assign it, so it is null until set.
            // CPTInvii.IsMessaggioAzienda dereferences it.
            get { return m_cAziendaCorrente; }
            set { m_cAziendaCorrente = value; }
        }
        /// <summary>
        /// Valore del credito corrente per l'utente corrente
        /// </summary>
        public int NCredito
        {
            get { return m_nCredito; }
            set { m_nCredito = value; }
        }
        /// <summary>
        /// Mnatiene la stringa di connessione al database
        /// </summary>
        public string CsConnString
        {
            get { return m_csConnString; }
            set { m_csConnString = value; }
        }
        /// <summary>
        /// Mantiene la tiplogia del database
        /// </summary>
        public string CsDBType
        {
            get { return m_csDBType; }
            set { m_csDBType = value; }
        }
        /// <summary>
        /// Repristina lo stato della connessione, utilizzato nel contesto del disable temporaneo di internet
        /// </summary>
        public bool BOldInternetState
        {
            get { return m_bOldInternetState; }
            set { m_bOldInternetState = value; }
        }
        /// <summary>
        /// Costruttore di default
        /// </summary>
        public CPTDocument()
        {
            m_bOldInternetState = false;

            CSMSIntStatus = new CPTInterfaceStatus();
            CEmIntStatus = new CPTInterfaceStatus();

            // Only the e-mail filter is moved to the range from two months ago to now. The SMS
            // filter keeps the CPTInterfaceStatus send range, which runs from now to two months
            // ahead.
            CEmIntStatus.CDataDaInvio = DateTime.Now.AddMonths(-2);
            CEmIntStatus.CDataAInvio = DateTime.Now;
            

            // Credit starts at 0 until it is assigned.
            NCredito = 0;
        }
        /// <summary>
        /// Mantiene la finestra principale dell'applicazione
        /// </summary>
        public PTMainWin CMainWindow
        {
            get { return m_cMainWindow; }
            set { m_cMainWindow = value; }
        }

        public bool BIsDeleting
        {
            get { return m_bIsDeleting; }
            set { m_bIsDeleting = value; }
        }

        public bool BInvalidAccountSms
        {
            get { return m_bInvalidAccountSms; }
            set { m_bInvalidAccountSms = value; }
        }


    }
}
