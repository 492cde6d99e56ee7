/*
 * Carries the outcome of one SMS sending run for display: how many messages were queued,
 * processed, sent and failed, the failed items themselves, and when the run started and ended. All
 * values arrive through the single constructor and can be changed afterwards through the
 * properties; the class computes nothing from them.
 */
using System;
using System.Collections.Generic;

namespace BralaVel.Class
{
    /// <summary>
    /// There is no parameterless constructor, so every count, the failure list and both times must
    /// be supplied when an instance is created.
    /// </summary>
    public class CPTBalloonDetail
    {
        #region Attributi
        /// <summary>
        /// The counts are independent values; nothing here checks that sent plus failed equals
        /// processed or that processed does not exceed the number to process.
        /// </summary>
        int m_nNumeroMessaggiDaProcessare;
        int m_nNumeroMessaggiProcessati;
        int m_nNumeroMessaggiInviati;
        int m_nNumeroMessaggiFalliti;
        /// <summary>
        /// The list reference is stored as passed, so a null list stays null and the caller's list
        /// is the one exposed by CInviiFalliti.
        /// </summary>
        List<CPTInvii> m_cInviiFalliti;
        /// <summary>
        /// Start and end times are stored as given; their order is not checked.
        /// </summary>
        DateTime m_cDataInizio;
        DateTime m_cDataFine;
        #endregion
        #region Costruttori



        #endregion
        #region Get Set

        public int NNumeroMessaggiDaProcessare
        {
            get { return m_nNumeroMessaggiDaProcessare; }
            set { m_nNumeroMessaggiDaProcessare = value; }
        }

        public int NNumeroMessaggiProcessati
        {
            get { return m_nNumeroMessaggiProcessati; }
            set { m_nNumeroMessaggiProcessati = value; }
        }
        
        public int NNumeroMessaggiInviati
        {
            get { return m_nNumeroMessaggiInviati; }
            set { m_nNumeroMessaggiInviati = value; }
        }

        public int NNumeroMessaggiFalliti
        {
            get { return m_nNumeroMessaggiFalliti; }
            set { m_nNumeroMessaggiFalliti = value; }
        }

        public List<CPTInvii> CInviiFalliti
        {
            get { return m_cInviiFalliti; }
            set { m_cInviiFalliti = value; }
        }

        public DateTime CDataInizio
        {
            get { return m_cDataInizio; }
            set { m_cDataInizio = value; }
        }

        public DateTime CDataFine
        {
            get { return m_cDataFine; }
            set { m_cDataFine = value; }
        }

        public CPTBalloonDetail(int nNumMessDaProc, int nNumMessProc, int nNumMessInv, int nNumMessFall, List<CPTInvii> cInviiFall, DateTime cDataInizio, DateTime cDataFine)
        {
            m_nNumeroMessaggiDaProcessare = nNumMessDaProc;
            m_nNumeroMessaggiProcessati = nNumMessProc;
            // Assignments run in a different order from the parameters, but each still maps to its
            // own field: the third argument is the sent count, the fourth the failed count.
            m_nNumeroMessaggiFalliti = nNumMessFall;
            m_nNumeroMessaggiInviati = nNumMessInv;
            m_cInviiFalliti = cInviiFall;
            m_cDataInizio = cDataInizio;
            m_cDataFine = cDataFine;
        }

        #endregion

    }
}
