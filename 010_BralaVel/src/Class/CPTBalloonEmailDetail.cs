/*
 * Carries the outcome of one email sending run for display: how many emails were queued,
 * processed, sent and failed, the failed CPTEmail items, and the start and end times. All values
 * arrive through the single constructor and stay editable through the properties; nothing is
 * derived from them inside the class.
 */
using System;
using System.Collections.Generic;

namespace BralaVel.Class
{
    /// <summary>
    /// Mirrors CPTBalloonDetail with emails in place of SMS sends; no parameterless constructor
    /// exists, so every value must be supplied.
    /// </summary>
    public class CPTBalloonEmailDetail
    {
        #region Attributi
        /// <summary>
        /// The four counts are stored independently; no relation between them is enforced.
        /// </summary>
        int m_nNumeroEmailDaProcessare;
        int m_nNumeroEmailProcessati;
        int m_nNumeroEmailInviati;
        int m_nNumeroEmailFalliti;
        /// <summary>
        /// The list reference is kept as passed, so later changes to the caller's list show up
        /// through CEmailFallite.
        /// </summary>
        List<CPTEmail> m_cEmailFallite;
        DateTime m_cDataInizio;
        DateTime m_cDataFine;
        #endregion
        #region Costruttori
        #endregion

        #region Get Set

        public int NNumeroEmailDaProcessare
        {
            get { return m_nNumeroEmailDaProcessare; }
            set { m_nNumeroEmailDaProcessare = value; }
        }

        public int NNumeroEmailProcessati
        {
            get { return m_nNumeroEmailProcessati; }
            set { m_nNumeroEmailProcessati = value; }
        }

        public int NNumeroEmailInviati
        {
            get { return m_nNumeroEmailInviati; }
            set { m_nNumeroEmailInviati = value; }
        }

        public int NNumeroEmailFalliti
        {
            get { return m_nNumeroEmailFalliti; }
            set { m_nNumeroEmailFalliti = value; }
        }

        public List<CPTEmail> CEmailFallite
        {
            get { return m_cEmailFallite; }
            set { m_cEmailFallite = value; }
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

        public CPTBalloonEmailDetail(int nNumEmailDaProc, int nNumEmailProc, int nNumEmailInv, int nNumEmailFall, List<CPTEmail> cEmailFall, DateTime cDataInizio, DateTime cDataFine)
        {
            m_nNumeroEmailDaProcessare = nNumEmailDaProc;
            m_nNumeroEmailProcessati = nNumEmailProc;
            // The third argument is the sent count and the fourth the failed count, even though
            // the failed field is assigned first.
            m_nNumeroEmailFalliti = nNumEmailFall;
            m_nNumeroEmailInviati = nNumEmailInv;
            m_cEmailFallite = cEmailFall;
            m_cDataInizio = cDataInizio;
            m_cDataFine = cDataFine;
        }
    }
        #endregion
}
