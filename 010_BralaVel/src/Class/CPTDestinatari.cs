/*
 * Describes one recipient by code, name and mobile number; the constructor sets all three to empty
 * strings so none starts as null.
 */
using System;

namespace BralaVel.Class
{
    public class CPTDestinatari
    {
        #region Attributi
        private String m_csCodice;
        private String m_csNome;
        private String m_csCell;
        #endregion
        #region Costruttori
        public String Cell
        {
            get {return m_csCell ;}
            set { m_csCell = value; }
        }

        public String Nome
        {
            get { return m_csNome; }
            set { m_csNome = value; }
        }

        /// <summary>
        /// Setting all three to empty strings means a new recipient can be read without null checks
        /// until real values are assigned.
        /// </summary>
        public CPTDestinatari()
        {
            Nome = String.Empty;
            Codice = String.Empty;
            Cell = String.Empty;
        }

        public String Codice
        {
            get { return m_csCodice; }
            set { m_csCodice = value; }
        }
        #endregion
    }
}
