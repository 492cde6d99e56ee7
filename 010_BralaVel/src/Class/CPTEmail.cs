/*
 * Represents one email with its addresses, subject, body, attachment, date and time as text,
 * sending status and type. The date and time are stored as digit strings and turned into a
 * DateTime only when GetData is called, which the two grid properties rely on. BodyGrid turns the
 * HTML body into plain text for display through UnHTML, which chains removeTAG, a tag regex,
 * removeHtmlEntity and removeUnWantedChars in that order.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Threading;
using BralaVel.Support;
using SMStrend;
using log4net;

namespace BralaVel.Class
{
    /// <summary>
    /// A new email starts with status kInAttesa and empty strings for most text fields.
    /// </summary>
    public class CPTEmail
    {
        //-----------------------------------------------------
        public enum eStatus
        {
            /// <summary>
            /// Status values are numbered explicitly, so the numbers stay fixed if members are
            /// reordered.
            /// </summary>
            kInAttesa = 0,
            kInviato = 1,
            kFallito = 2
        }
        //-----------------------------------------------------
        public enum eTipoEmail
        {
            Tutti = 0, //TUTTI
            M = 1,   //OUT
            C = 2,  //INBOX
            P = 3   // PROPOSTE ENTRATE ED USCITE
        }
        #region "Attributi"
        private int         m_nId;
        private String      m_csOggetto;
        /// <summary>
        /// GetData reads this as ddMMyyyy: day from characters 0-1, month from 2-3, year from 4-7.
        /// </summary>
        private String      m_csData;
        /// <summary>
        /// GetData accepts a time of length 2 (HH), 4 (HHmm), 5 (HH:mm) or 6 (HHmmss); the first
        /// two characters are always the hour.
        /// </summary>
        private String      m_csOra;
        private String      m_csBody;
        private String      m_csTo;
        private String      m_csCCN;
        private eStatus     m_eInviato;
        private String      m_csAllegato;
        private String      m_csDisplayName;
        /// <summary>
        /// The constructor leaves this, m_csCodAz and m_csTypeEmail as null, unlike the other text
        /// fields.
        /// </summary>
        private String      m_csCodCli;
        private String      m_csCodAz;
        private String      m_csTypeEmail;
        private String      m_csCampagna;
        /// <summary>
        /// Not set in the constructor, so it starts as the enum default 0, which is Tutti.
        /// </summary>
        private eTipoEmail  m_eTipologiaEmail;
        #endregion
        #region "Get_Set"
        //------------------------------------------
        public int      NId
        {
            get { return m_nId; }
            set { m_nId = value; }
        }
        //------------------------------------------
        public eStatus  Inviato
        {
            get { return m_eInviato; }
            set { m_eInviato = value; }
        }
        //------------------------------------------
        public String   CsCampagna
        {
            get { return m_csCampagna; }
            set { m_csCampagna = value; }
        }
        //------------------------------------------
        public String CsTypeEmail
        {
            get { return m_csTypeEmail; }
            set { m_csTypeEmail = value; }
        }
        //------------------------------------------
        public String CsCodAz
        {
            get { return m_csCodAz; }
            set { m_csCodAz = value; }
        }
        //------------------------------------------
        public String CsCodCli
        {
            get { return m_csCodCli; }
            set { m_csCodCli = value; }
        }
        //------------------------------------------
        public String CsDisplayName
        {
            get { return m_csDisplayName; }
            set { m_csDisplayName = value; }
        }
        //------------------------------------------
        public String CsAllegato
        {
            get { return m_csAllegato; }
            set { m_csAllegato = value; }
        }
        //------------------------------------------
        public String CsBodySmall
        {
            // Works on the raw body, HTML included, through CPTSupport.ResizeString with 30; use
            // BodyGrid for stripped text.
            get {return CPTSupport.ResizeString(m_csBody,30);}
        }
        //------------------------------------------
        public String CsTo
        {
            get { return m_csTo; }
            set { m_csTo = value; }
        }
        //------------------------------------------
        public String CsBody
        {
            get { return m_csBody; }
            set { m_csBody = value; }
        }
        //------------------------------------------
        public String CsOra
        {
            get { return m_csOra; }
            set { m_csOra = value; }
        }
        //------------------------------------------
        public String CsData
        {
            get { return m_csData; }
            set { m_csData = value; }
        }
        //------------------------------------------
        public String CsOggetto
        {
            get { return m_csOggetto; }
            set { m_csOggetto = value; }
        }
        //------------------------------------------
        public String CsCCN
        {
            get { return m_csCCN; }
            set { m_csCCN = value; }
        }
        //------------------------------------------
        #endregion
        #region "Metodi"
        public CPTEmail()
        {
            m_nId = 0;
            // Chained assignment gives all these properties the same empty string.
            CsCCN = CsTo = CsBody = CsOra = CsData = CsOggetto = CsAllegato = CsDisplayName = String.Empty;
            Inviato = eStatus.kInAttesa;
            CsCampagna = String.Empty;
        }
        //------------------------------------------
        public String CsDataForDataGrid
        {
            get
            {
                // Depends on GetData, so this throws while CsData and CsOra are still the empty
                // strings set by the constructor.
                return GetData().ToShortDateString();
            }
        }
        //------------------------------------------
        public String CsOraForDataGrid
        {
            get
            {
                return GetData().ToShortTimeString();
            }
        }
        //------------------------------------------
        public DateTime GetData()
        {
            // Any non-digit in these positions makes Convert.ToInt16 throw FormatException; a
            // string shorter than 8 characters makes Substring throw.
            Int16 nAnno = Convert.ToInt16(m_csData.Substring(4, 4));
            Int16 nMese = Convert.ToInt16(m_csData.Substring(2, 2));
            Int16 nGiorno = Convert.ToInt16(m_csData.Substring(0, 2));

            // The length is kept so the seconds can be taken from the last two characters.
            int nDimOra = m_csOra.Length;
            Int16 nOra = Convert.ToInt16(m_csOra.Substring(0, 2));
            Int16 nMinuti = 0;
            Int16 nSecondi = 0;
            // Length 5 means a separator at index 2, so minutes start at 3: "09:30" gives 30; for
            // "0930" minutes come from index 2, also 30.
            if (m_csOra.Length > 2)
                if (m_csOra.Length == 5)
                    nMinuti = Convert.ToInt16(m_csOra.Substring(3, 2));
                else
                    nMinuti = Convert.ToInt16(m_csOra.Substring(2, 2));
            // Only lengths above 5 carry seconds: "093015" has length 6, so seconds come from
            // index 4 and give 15, minutes from index 2 give 30.
            if (m_csOra.Length > 5)
                nSecondi = Convert.ToInt16(m_csOra.Substring(nDimOra - 2, 2));

            // The DateTime constructor throws ArgumentOutOfRangeException for impossible parts
            // such as month 13 or hour 25.
            DateTime dtData = new DateTime(nAnno, nMese, nGiorno, nOra, nMinuti, nSecondi);
            return dtData;
        }
        //------------------------------------------
        public eTipoEmail ETipologiaEmail
        {
            get { return m_eTipologiaEmail; }
            set { m_eTipologiaEmail = value; }
        }

        //------------------------------------------
        public String BodyGrid
        {
            // Recomputed on every read: comments, script and style blocks are removed, each
            // remaining tag becomes a space, then entities and unwanted characters become spaces,
            // runs of whitespace collapse to one space and the ends are trimmed. For
            // "<p>Hi&nbsp;<b>there</b></p>" the tags give " Hi&nbsp; there  ", the entity gives "
            // Hi  there  ", and collapsing and trimming give "Hi there".
            get { return UnHTML(m_csBody); }
        }
        //########################################################################
        /*metodo per ripulire l'html*/
        //########################################################################
        public String removeTAG(String HTML, String startTAG, String endTAG)
        {
                // HTML = body dell'email di partenza
                // startTAG = TAG da cercare (ad esempio script)
                // endTag = TAG di fine sezione da cercare (ad es. /script)
        
            int iStartPos;
            // Each pass finds the first start tag ignoring case, then the first end tag after it,
            // and removes everything from the start tag through the end of the end tag. For
            // "a<!--x-->b" with "<!--" and "-->", the start is 1 and the end 6, so 6 - 1 + 3 = 8
            // characters go and "ab" remains.
            int iEndPos;

            // The loop repeats only after a successful removal; a start tag with no matching end
            // tag stops the loop, and any later pairs in the string are then left in place.
            Boolean bAncoraTrovato;

            //INIZIO CICLO WHILE PER RIMUOVERE I TAG FINO A QUANDO NE SONO PRESENTI
            do
            {
                //RESET INDICATORE

                bAncoraTrovato = false;

                //TROVA IL TAG DI INIZIO SELEZIONATO

                iStartPos = HTML.IndexOf(startTAG, 0, StringComparison.CurrentCultureIgnoreCase);
                //SE ESISTONO ANCORA TAG SCRIPT
                if (iStartPos >= 0)
                {
                //TROVA TAG DI FINE SCRIPT

                    iEndPos = HTML.IndexOf(endTAG, iStartPos + 1, StringComparison.CurrentCultureIgnoreCase);

                //SE ESISTONO
                if (iEndPos > iStartPos)
                {
                //ELIMINA ELEMENTO

                    HTML = HTML.Remove(iStartPos, iEndPos - iStartPos + endTAG.Length);

                //SETTA ESISTO ANCORA SCRIPT

                    bAncoraTrovato = true;
                }
                }
                //AGGIUNTA JUST TO TEST

                Thread.Sleep(0);
            }
            //ESISTONO ANCORA SCRIPT DA RIMUOVERE

            while (bAncoraTrovato);

            //RESTITURISCI HTML

            return HTML;
        }
        //########################################################################
        /*metodo per ripulire l'html*/
        //########################################################################
        public String UnHTML(String HTML)
        {
            //RIMUOVI SEZIONE COMMENT

            HTML = removeTAG(HTML, "<!--", "-->");

            //RIMUOVI SEZIONE SCRIPT

            HTML = removeTAG(HTML, "<script", "</script>");
 
            //RIMUOVI SEZIONE STYLE

            HTML = removeTAG(HTML, "<style", "</style>");

            //RIMUOVI QUALSIASI TAG DA HTML

            HTML = Regex.Replace(HTML, "<[^>]+?>", " ", RegexOptions.Multiline);

            //REMOVE HTML ENTITYS

            HTML = removeHtmlEntity(HTML);
            //REMOVE ALL UNWANTED CHARACTERS

            HTML = removeUnWantedChars(HTML);
            //RIMUOVI BLANK AGLI ESTREMI DELLA STRINGA

            HTML = HTML.Trim();
            //RESTITUISCI LA STRINGA DI OUTPUT

            return HTML;
        }
        //########################################################################
        /*metodo per ripulire l'html*/
        //########################################################################
        public String removeUnWantedChars(String HTML)
        {
            //RIMUOVI CARATTERI NON VOLUTI

            HTML = Regex.Replace(HTML, @"[^\w;&#@\.:/\?]", " ");
            //RIMUOVI SPAZI ECCEDENTI

            return Regex.Replace(HTML, @"\s+", " ");
        }
        //########################################################################
        /*metodo per ripulire l'html*/
        //########################################################################
        private String removeHtmlEntity(String s)
        {
            // Entities become a space, not their character: "&amp;" turns into " ". The lazy match
            // stops at the first ";" within 10 characters, so plain text such as "A & B; C" also
            // loses "& B;".
            return (Regex.Replace(s,@"&[^;]{0,10}?;", " "));
        }
        #endregion
    }
}
