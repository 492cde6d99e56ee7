/*
 * Holds one company's settings as string and flag properties, along with the mail-server fields
 * that CanSendEmail inspects before any sending is attempted. The constructor sets every string
 * field to string.Empty and every flag to false, so no property starts out null and a freshly
 * built instance reports that it cannot send. CsNomeSmall is the only computed property; it is
 * derived from CsNome on each read and has no backing field. CanSendEmail reads the port, host and
 * credential backing fields, which only the matching properties set.
 */
using System;

using MailSender.Utility;


namespace MailSender
{
    public class CMSAzienda
    {
        private string m_csId;

        public string CsId
        {
            get { return m_csId; }
            set { m_csId = value; }
        }

        private string m_csCell;

        public string CsCell
        {
            get { return m_csCell; }
            set { m_csCell = value; }
        }

        private string m_csUser;

        public string CsUser
        {
            get { return m_csUser; }
            set { m_csUser = value; }
        }

        private string m_csPwd;

        public string CsPwd
        {
            get { return m_csPwd; }
            set { m_csPwd = value; }
        }

        private string m_csIdPrimo;

        public string CsIdPrimo
        {
            get { return m_csIdPrimo; }
            set { m_csIdPrimo = value; }
        }

        private bool m_bcreditoEstero;

        public bool BcreditoEstero
        {
            get { return m_bcreditoEstero; }
            set { m_bcreditoEstero = value; }
        }

        /// <summary>
        /// Only stored here; CanSendEmail does not consult this flag.
        /// </summary>
        private bool m_bUseSSL;

        public bool BUseSSL
        {
            get { return m_bUseSSL; }
            set { m_bUseSSL = value; }
        }

        private bool m_bAbilitSendSems;

        public bool BAbilitSendSems
        {
            get { return m_bAbilitSendSems; }
            set { m_bAbilitSendSems = value; }
        }

        private string m_csEmail2;

        public string CsEmail2
        {
            get { return m_csEmail2; }
            set { m_csEmail2 = value; }
        }

        private string m_csEmail1;

        public string CsEmail1
        {
            get { return m_csEmail1; }
            set { m_csEmail1 = value; }
        }

        private string m_csNome;

        public string CsNome
        {
            get { return m_csNome; }
            set { m_csNome = value; }
        }

        /// <summary>
        /// Recomputed on every read by passing the current CsNome and the length 12 to
        /// CMSUtils.ResizeString. It changes whenever CsNome changes, and it has no setter.
        /// </summary>
        public string CsNomeSmall
        {
            get
            {
                return CMSUtils.ResizeString(CsNome, 12); 
            }
        }

        private string m_csEmailPwd;

        public string CsEmailPwd
        {
            get { return m_csEmailPwd; }
            set { m_csEmailPwd = value; }
        }

        private string m_csEmailUser;

        public string CsEmailUser
        {
            get { return m_csEmailUser; }
            set { m_csEmailUser = value; }
        }

        private string m_csSmtp;

        public string CsSmtp
        {
            get { return m_csSmtp; }
            set { m_csSmtp = value; }
        }

        /// <summary>
        /// Kept as text; CanSendEmail only checks that it is non-empty, not that it is numeric.
        /// </summary>
        private string m_csPorta;

        public string CsPorta
        {
            get { return m_csPorta; }
            set { m_csPorta = value; }
        }
        

        private string m_csNameMitt;

        public string CsNameMitt
        {
            get { return m_csNameMitt; }
            set { m_csNameMitt = value; }
        }

        private string m_csIndEmail;

        public string CsIndEmail
        {
            get { return m_csIndEmail; }
            set { m_csIndEmail = value; }
        }

        /// <summary>
        /// When true, CanSendEmail also requires CsEmailUser and CsEmailPwd to be non-empty.
        /// </summary>
        private bool m_bServerAut; 

        public bool BServerAut
        {
            get { return m_bServerAut; }
            set { m_bServerAut = value; }
        }

        /// <summary>
        /// Every string starts as string.Empty and every flag as false. Because CsPorta and CsSmtp
        /// are empty, CanSendEmail returns false until both are set.
        /// </summary>
        public CMSAzienda()
        {
            this.CsId = string.Empty;
            this.CsCell = string.Empty;
            this.CsUser = string.Empty;
            this.CsPwd = string.Empty;
            this.CsNome = string.Empty ;
            this.CsIdPrimo = string.Empty;
            BcreditoEstero = false;
            BAbilitSendSems = false;
            this.CsEmail1 = this.CsEmail2 = String.Empty;
            m_csIndEmail = m_csNameMitt = m_csPorta =
                m_csSmtp = m_csEmailUser = m_csEmailPwd = string.Empty;
            BServerAut = false;
            BUseSSL = false; 
        }

        /// <summary>
        /// True only when a port and an SMTP host are set and, if BServerAut is on, CsEmailUser
        /// and CsEmailPwd are also non-empty.
        /// </summary>
        public bool CanSendEmail()
        {
            try
            {
                // An empty or null port or host fails at once, whatever BServerAut says. For
                // example, CsPorta "25" with CsSmtp empty gives false.
                if(String.IsNullOrEmpty(m_csPorta) || 
                    String.IsNullOrEmpty(m_csSmtp)) return false; 

                // With authentication on, both credentials must be present. CsPorta "25", CsSmtp
                // set, BServerAut true and CsEmailPwd empty gives false, while the same values
                // with BServerAut false give true.
                if(BServerAut)
                    if(String.IsNullOrEmpty(m_csEmailUser) || 
                        String.IsNullOrEmpty(m_csEmailPwd)) return false; 

                return true; 
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e); 
                throw e; 
            }
        }


    }
}
