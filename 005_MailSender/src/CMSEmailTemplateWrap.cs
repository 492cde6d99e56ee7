/*
 * Splits a template's stored CsTemplData into displayable HTML and optional colours when the
 * wrapper is constructed. The three properties are filled once and are not recomputed if the
 * source template changes later.
 */
using System;
using System.Linq;

namespace MailSender
{
    public class CMSEmailTemplateWrap
    {
        
        private CMSEmailTemplate m_cSourceTemplate;

        public CMSEmailTemplateWrap(CMSEmailTemplate cTemplate)
        {
            m_csBackGroundColor = string.Empty;
            m_csForeGroundColor = string.Empty; 
            m_cSourceTemplate = cTemplate;

            string[] csSplitArr = new string[2];

            // CsTemplData must be non-null, since Split is called on it without a check.
            string csData = m_cSourceTemplate.CsTemplData;

            // Parse del nome del template
            csSplitArr = csData.Split('|'); 
            
            // Only the text before the first '|' becomes content, and anything after a second '|'
            // is ignored.
            m_csContent = csSplitArr[0];

            // sostituisco i caratteri specialidi html &quot; in caratteri standard "

            m_csContent = m_csContent.Replace("&quot;", "\"");

            // eventuali colori separati da ; 
            if (csSplitArr.Count() > 1)
            {
                string csColori = csSplitArr[1];
                // The color part holds ';'-separated fields; a color whose field is missing
                // stays empty.
                string[] csSplitColori = csColori.Split(';');

                // For example, a colour part of "a;RED;b;BLUE" gives background "RED" (index 1)
                // and foreground "BLUE" (index 3). With "a;RED", only the background is set.
                if (csSplitColori.Length > 1)
                    m_csBackGroundColor = csSplitColori[1];
                if (csSplitColori.Length > 3)
                    m_csForeGroundColor = csSplitColori[3];
            }



        }


        private string m_csContent;

        public string CsContent
        {
            get { return m_csContent; }
            set { m_csContent = value; }
        }

        private string m_csBackGroundColor;

        public string CsBackGroundColor
        {
            get { return m_csBackGroundColor; }
            set { m_csBackGroundColor = value; }
        }

        private string m_csForeGroundColor;

        public string CsForeGroundColor
        {
            get { return m_csForeGroundColor; }
            set { m_csForeGroundColor = value; }
        }
    }
}
