/*
 * Holds the settings of one company account: the login for the SMS service, a phone number, two
 * email addresses and the SMTP setup for outgoing mail. The constructor sets every string to an
 * empty string, so later checks can test for emptiness rather than null, and turns SSL on by
 * default. UpdateCredito asks the SMS service for the remaining credit and copies the result into
 * App.g_cDoc, which is where the NCredito getter reads it from. CanSendEmail decides from the SMTP
 * fields alone whether mail can be sent, without contacting any server.
 */
using System;
using log4net;
using System.Windows;
using BralaVel.Support;

namespace BralaVel.Class
{
    /// <summary>
    /// A plain settings holder whose only behaviour is the credit query and the SMTP completeness
    /// check; every other member just stores and returns a value.
    /// </summary>
    public class CPTAzienda
    {
        #region "Attributes"
        private int m_nID;
        
		private string          m_csCell;
        /// <summary>
        /// User name and password are passed unchanged to CPTSmsServiceMngr in UpdateCredito, so
        /// they must be filled before credit is queried.
        /// </summary>
        private string          m_csUser;
        private string          m_csPwd;
        private string          m_csIdPrimo;
        private bool            m_bcreditoEstero;
        private bool            m_bAbilitSendSems;
        private string          m_csEmail1;
        private string          m_csEmail2;
        private string          m_csNome;
        
        /// <summary>
        /// The mail user and password only matter when m_bServerAut is true; CanSendEmail ignores
        /// them otherwise.
        /// </summary>
        private string          m_csEmailPwd;
        private string          m_csEmailUser;
        private string          m_csSmtp;
        /// <summary>
        /// The port is kept as text; CanSendEmail only checks that it is not empty, so a
        /// non-numeric value still passes.
        /// </summary>
        private string          m_csPorta;
        private string          m_csNameMitt;
        private string          m_csIndEmail;
        private bool            m_bServerAut;
        private bool            m_bUseSSL;

        /// <summary>
        /// Written by UpdateCredito and by the NCredito setter, but the NCredito getter does not
        /// read it.
        /// </summary>
        private int             m_nCredito;
        #endregion
        #region "Get_Set"
        //-----------------------------------------------------------
        public int NID
        {
            get { return m_nID; }
            set { m_nID = value; }
        }
        //-----------------------------------------------------------
        public string CsCell
        {
            get { return m_csCell; }
            set { m_csCell = value; }
        }
        //-----------------------------------------------------------
        public string CsUser
        {
            get { return m_csUser; }
            set { m_csUser = value; }
        }
        //-----------------------------------------------------------
        public string CsPwd
        {
            get { return m_csPwd; }
            set { m_csPwd = value; }
        }
        //-----------------------------------------------------------
        public string CsIdPrimo
        {
            get { return m_csIdPrimo; }
            set { m_csIdPrimo = value; }
        }
        //-----------------------------------------------------------
        public bool BcreditoEstero
        {
            get { return m_bcreditoEstero; }
            set { m_bcreditoEstero = value; }
        }
        //-----------------------------------------------------------
        public bool BAbilitSendSems
        {
            get { return m_bAbilitSendSems; }
            set { m_bAbilitSendSems = value; }
        }
        //-----------------------------------------------------------
        public string CsEmail2
        {
            get { return m_csEmail2; }
            set { m_csEmail2 = value; }
        }
        //-----------------------------------------------------------
        public string CsEmail1
        {
            get { return m_csEmail1; }
            set { m_csEmail1 = value; }
        }
        //-----------------------------------------------------------
        public string CsNome
        {
            get { return m_csNome; }
            set { m_csNome = value; }
        }
        //-----------------------------------------------------------
        public string CsNomeSmall
        {
            // Recomputed on every read from CsNome through CPTSupport.ResizeString with 12;
            // nothing is cached.
            get { return CPTSupport.ResizeString(CsNome, 12);  }
        }
        //-----------------------------------------------------------
        public string    CsEmailPwd
        {
            get { return m_csEmailPwd; }
            set { m_csEmailPwd = value; }
        }
        //-----------------------------------------------------------
        public string CsEmailUser
        {
            get { return m_csEmailUser; }
            set { m_csEmailUser = value; }
        }
        //-----------------------------------------------------------
        public string CsSmtp
        {
            get { return m_csSmtp; }
            set { m_csSmtp = value; }
        }
        //-----------------------------------------------------------
        public string CsPorta
        {
            get { return m_csPorta; }
            set { m_csPorta = value; }
        }
        //-----------------------------------------------------------
        public string CsNameMitt
        {
            get { return m_csNameMitt; }
            set { m_csNameMitt = value; }
        }
        //-----------------------------------------------------------
        public string CsIndEmail
        {
            get { return m_csIndEmail; }
            set { m_csIndEmail = value; }
        }
        //-----------------------------------------------------------
        public bool    BServerAut
        {
            get { return m_bServerAut; }
            set { m_bServerAut = value; }
        }
        //-----------------------------------------------------------
        public bool BUseSSL
        {
            get { return m_bUseSSL; }
            set { m_bUseSSL = value; }
        }
        //-----------------------------------------------------------
        #endregion
        //-----------------------------------------------------------
        #region "Constructor"
        public CPTAzienda()
        {
            // Every string starts empty and every flag false except BUseSSL, which starts true.
            NID = 0;
            CsCell = String.Empty;
            CsUser = String.Empty;
            CsPwd = String.Empty;
            CsNome = String.Empty;
            CsIdPrimo = String.Empty;
            BcreditoEstero = false;
            BAbilitSendSems = false;
            CsEmail1 = String.Empty;
            CsEmail2 = String.Empty;
            // The chained assignment writes the fields directly; since those setters only store
            // the value, the result is the same as going through the properties.
            m_csEmailPwd = m_csEmailUser = m_csSmtp = m_csPorta = m_csNameMitt = m_csIndEmail = String.Empty;
            m_bServerAut = false;
            BUseSSL = true;
            m_nCredito = 0;
        }

        #endregion

        #region "Azioni"
        //-----------------------------------------------------------
        #region "Credito"
        //-----------------------------------------------------------
        public int NCredito
        {
            // The getter returns the shared App.g_cDoc.NCredito, while the setter writes only
            // m_nCredito; to change what this returns, App.g_cDoc.NCredito must be updated, as
            // UpdateCredito does.
            get { return App.g_cDoc.NCredito; }
            set { m_nCredito = value; }
        }
        //-----------------------------------------------------------
        //ritorna UpdateCredito
        public int UpdateCredito()
        {
            // Every early exit and every exception yields 0, so a return of 0 can mean no credit,
            // no connection, an invalid account or an error.
            try
            {
                // Starts at 0 and is filled through the ref argument by GetCreditiAzienda.
                int nCanale = 0;

                // Without an internet connection the service is not contacted and neither the
                // field nor App.g_cDoc is changed.
                if (!CPTSupport.IsConnectedToInternet())
                    return nCanale;

                // When the shared document already marks the SMS account as invalid, the service
                // call is skipped.
                if (App.g_cDoc.BInvalidAccountSms)
                    return 0;

                // Built from CsUser and CsPwd on each call; no manager is kept between calls.
                CPTSmsServiceMngr cSvcMngr = new CPTSmsServiceMngr(CsUser, CsPwd, SMStrend.SMSType.OTHER);
                
                // The whole account object is handed over along with nCanale, which receives the
                // credit.
                cSvcMngr.GetCreditiAzienda(this, ref nCanale);

                m_nCredito = nCanale;

                // Publishing to App.g_cDoc is what makes the new value visible through NCredito.
                App.g_cDoc.NCredito = m_nCredito;
                return nCanale;
            }
            catch (Exception)
            {
                // An exception from the service call is swallowed; the previous
                // App.g_cDoc.NCredito is kept.
                return 0;
            }
        }

        //-----------------------------------------------------------
        #endregion
        //-----------------------------------------------------------
        #region "Email"
        //------------------------------------------------------------
        //ritorna Vero se possiamo sendere un email in base ai campi valorizzati in this
        public bool CanSendEmail()
        {
            // Port and SMTP host are both required; a string made only of spaces still counts as
            // filled, since only null and empty are rejected.
            if (String.IsNullOrEmpty(CsPorta) || String.IsNullOrEmpty(CsSmtp))
                return false;

            // User and password are required only when the server needs authentication.
            if (BServerAut)
            {
                // IF server richiede autentica AND (user <> vuoto AND pwd<> vuoto)
                if (String.IsNullOrEmpty(CsEmailUser) || String.IsNullOrEmpty(CsEmailPwd))
                    return false;
            }

            // The sender address, display name and SSL flag are not checked here.
            return true;
        }
        #endregion
        #endregion
    }
}
