using System;

namespace MailSender
{
    /// <summary>
    /// Gestisce il model della tabella Filtri
    /// </summary>
    public class CMSFilter
    {
        #region Declaration
        /// <summary>
        /// Codice filtro
        /// </summary>
        private string m_csId;
        /// <summary>
        /// Nome filtro
        /// </summary>
        private string m_csFilterName;
        /// <summary>
        /// Qry di ricerca 
        /// </summary>
        private string m_csQuery;
        /// <summary>
        /// Data minima per cui visualizzare il messaggio
        /// </summary>
        private string m_csDataDa;
        /// <summary>
        /// Data massima per cui visualizzare il messaggio
        /// </summary>
        private string m_csDataA;
        #endregion
        #region Constructor
        public CMSFilter()
        {
            // Empty defaults make DataA and DataDa throw if read before a date is assigned.
            m_csId = m_csFilterName = m_csQuery = string.Empty;
            m_csDataDa = m_csDataA = string.Empty;
        }
        #endregion
        #region GET & SET
        public string DataA
        {
            // Returns the first 10 characters. A stored value shorter than that, including the
            // empty default, throws ArgumentOutOfRangeException.
            get { string csRet = m_csDataA.Substring(0,10); return csRet; }
            set { m_csDataA = value; }
        }
        
        public string DataDa
        {
            get { string csRet = m_csDataDa.Substring(0, 10); return csRet; }
            set { m_csDataDa = value; }
        }

        public string CsQuery
        {
            get { return m_csQuery; }
            set { m_csQuery = value; }
        }

        public string CsFilterName
        {
            get { return m_csFilterName; }
            set { m_csFilterName = value; }
        }

        public string CsId
        {
            get { return m_csId; }
            set { m_csId = value; }
        }
        #endregion

        /// <summary>
        /// Restituisce il DataTime equivalente della stringa
        /// </summary>
        /// <returns></returns>
        public DateTime GetDataDa()
        {
            try
            {
                // Reads a fixed dd?MM?yyyy layout by position: day at 0–1, month at 3–4, year at
                // 6–9. The separators are never checked. Non-numeric parts or an invalid date
                // throw, after logging.
                short nAnno = Convert.ToInt16(m_csDataDa.Substring(6, 4));
                short nMese = Convert.ToInt16(m_csDataDa.Substring(3, 2));
                short nGiorno = Convert.ToInt16(m_csDataDa.Substring(0, 2));
                // The range starts one second after midnight.
                DateTime cRet = new DateTime(nAnno, nMese, nGiorno, 00, 00, 01);
                return cRet;
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                throw e;
            }
        }

        /// <summary>
        /// Restituisce il DataTime equivalente della stringa
        /// </summary>
        /// <returns></returns>
        public DateTime GetDataA()
        {
            try
            {
                short nAnno = Convert.ToInt16(m_csDataA.Substring(6, 4));
                short nMese = Convert.ToInt16(m_csDataA.Substring(3, 2));
                short nGiorno = Convert.ToInt16(m_csDataA.Substring(0, 2));
                // The range ends at 23:59:00, so the last minute of the day falls outside it.
                DateTime cRet = new DateTime(nAnno, nMese, nGiorno, 23, 59, 00);
                return cRet;
            }
            catch (Exception e)
            {
                Utility.PTLogSupp.WriteLogException(e);
                throw e;
            }
        }

        /// <summary>
        /// Restituisce true se l'intervallo di data contiene la data odierna
        /// </summary>
        public bool IsValid
        {
            get
            {
                // Controllo la data odierna
                DateTime now = DateTime.Now;
                DateTime cDataDa = GetDataDa();
                DateTime cDataA = GetDataA();

                // Both comparisons are strict, so the exact bounds count as outside. An unparsable
                // bound throws instead of returning false.
                if (now > cDataDa && now < cDataA)
                    return true;
                return false;
            }
        }
    }
}
