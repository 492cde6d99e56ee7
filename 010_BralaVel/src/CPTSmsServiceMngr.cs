using System;
using System.Collections.Generic;
using System.Linq;
using SMStrend;
using System.Windows;
using System.Diagnostics;

using BralaVel.Utility;
using BralaVel.Status;
using BralaVel.Class;
using BralaVel.CustomControl;

namespace BralaVel
{
    public class CPTSmsServiceMngr
    {
        public string m_csUser;
        public string m_csPwd;
        SMSType m_kSmsType;

        public string CsUser
        {
            get
            {
                return m_csUser;
            }
            set
            {
                m_csUser = value;
            }
        }
        public string CsPwd
        {
            get
            {
                return m_csPwd;
            }
            set
            {
                m_csPwd = value;
            }
        }

        #region INVIO SMS
        //..........................................................
        public SMSType KSmsType
        {
            get
            {
                return m_kSmsType;
            }
            set
            {
                m_kSmsType = value;
            }
        }

        /// <summary>
        /// Stores the credentials and message type as given; nothing is checked until
        /// IsDefinedAccount or Login runs, so an empty username or password is accepted here.
        /// </summary>
        public CPTSmsServiceMngr(string csUsername, string csPassword, SMSType kType)
        {
            CsUser = csUsername;
            CsPwd = csPassword;
            KSmsType = kType;
        }

        /// <summary>
        /// Controlla se sono definite la login e password per l'accesso al servizio SMS
        /// </summary>
        /// <param name="csStringMessage">conterra le sttinghe di errore</param>
        /// <returns> true se tutti i parametri sono definiti false in caso contrario</returns>
        public bool IsDefinedAccount(out string csStringMessage)
        {
            //locals
            csStringMessage = string.Empty;

            // Username is checked before password, so when both are missing only the username
            // message is returned.
            if (string.IsNullOrEmpty(CsUser))
            {
                csStringMessage = "Username non definita";
                return false;
            }

            if (string.IsNullOrEmpty(CsPwd))
            {
                csStringMessage = " non definita";
                return false;
            }

            return true;
        }

        /// <summary>
        /// il login al servizio SMS
        /// </summary>
        /// <param name="cConn">oggetto (ref param) che conterà l'oggetto aperto con il servizio SMS </param>
        /// <returns>true se connessione effettuata false in caso contrario</returns>
        public bool Login( ref SMSCConnection cConn)
        {
            //locals
            string csStringMessage = string.Empty;

            // Missing credentials return false without any message box, and the reason text from
            // IsDefinedAccount is dropped.
            if (!IsDefinedAccount( out csStringMessage)) return false;                       

            try
            {

                // cConn is assigned before isConnected is checked, so the caller gets a connection
                // object even when false comes back.
                cConn = new SMSCHTTPConnection(CsUser, CsPwd);
                return cConn.isConnected();
            }
            catch (SMSCException ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Impossibile autenticarsi al servizio SMS");
            }

            return false;
        }

        /// <summary>
        /// Legge una lista di errori di spedizione catturati da Sessantino
        /// </summary>
        /// <paraa name="cConn">la connessione aperta con sessantino</param> 
        /// <paraa name="csIdSend">id spedizione impostata nella generazione dell'sms da spedire</param> 
        /// <paraa name="cListStatus">lista di MessageStatus che verranno impostata nella generazione</param> 
        /// <returns>True in caso di corretta apertura</returns> 
        public bool GetErrorStatus(string csIdSend, SMSCConnection cConn, ref List<SMStrend.MessageStatus> cListStatus)
        {
            try
            {
                //controllo server Sms mettere in una chiamata provacontrollo
                if (cConn == null || !cConn.isConnected()) return false;
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSend));
                // On every false return cListStatus keeps the value the caller passed in.
                if (string.IsNullOrEmpty(csIdSend)) return false;

                //chiamo il server per acquisire lo stato della spedizione                
                cListStatus = cConn.getMessageStatus(csIdSend);
                return true;
            }
            catch (SMSCRemoteException ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Eccezione servizio SMS");
                return false;
            }
            catch (SMSCException ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Errore in fase di acquisizione dello stato di invio della spedizione");

                return false;
            }           

        }

        /// <summary>
        /// Invia SMS ad una lista di utenti
        /// </summary>
        /// <returns>True in caso di effettuata spedizione</returns> 
        public eStato SendSms(SMSCConnection cConn, string csMittente, string csDest, string csMessage, string csIdSend, DateTime cDataInvio, ref int nSmsSent, ref List<SMStrend.MessageStatus> cListStatus, ref int nCredDisp, ref List<string> cListCellNonInviati)
        {
            // csDest holds one or more numbers separated by ';'. Each number added costs one
            // credit from nCredDisp, and numbers beyond the available credit go into
            // cListCellNonInviati while the rest are still sent, so one send can be partial.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSend));
                if (string.IsNullOrEmpty(csIdSend)) return eStato.INVALID_PARAMETER;
                System.Diagnostics.Debug.Assert(cConn != null);
                if (cConn == null) return eStato.INVALID_CONNECTION;
                if (!cConn.isConnected()) return eStato.INVALID_CONNECTION;

                //creo il sms
                SMS mesg = new SMS();
                mesg.TypeOfSMS = this.KSmsType;

                //crediti per spedizione
                const int nUsedCreditPerSend = 1;

                // The list is always replaced, so numbers left from an earlier call never carry
                // over.
                cListCellNonInviati = new List<string>();

                //continuo a spedire, non devo fermare la spedizione se la lista dei crediti si esaurisce
                if (csDest.Contains(";"))
                {
                    // Empty entries, such as the one after a trailing ';' in "a;b;", are skipped
                    // and neither use credit nor count as unsent.
                    string[] vcArray = csDest.Split(';');
                    foreach (string csNum in vcArray)
                    {
                        if (!string.IsNullOrEmpty(csNum))
                        {                            
                            // With nCredDisp at 2 and csDest "a;b;c", a and b are added, nCredDisp
                            // ends at 0 and c goes to the unsent list.
                            if(nCredDisp > 0)
                            {
                            mesg.addSMSRecipient(csNum);

                            nCredDisp -= nUsedCreditPerSend;
                            }
                            else
                            {
                                cListCellNonInviati.Add(csNum);
                            }
                        }
                    }
                }                        
                    
                else
                {
                    // A string without ';' is taken as one whole number and added whatever
                    // nCredDisp holds; starting from 0 it becomes -1.
                    mesg.addSMSRecipient(csDest);
                    
                    nCredDisp -= nUsedCreditPerSend;
                }

                mesg.Message = csMessage;
                mesg.SMSSender = csMittente;
                mesg.ScheduledDelivery = cDataInvio;
                // OrderId is the key that GetErrorStatus uses for the status query below and that
                // DelInvioPosticipato uses to remove a scheduled message.
                mesg.OrderId = csIdSend;
                             
                SendResult cRes = cConn.sendSMS(mesg);

                //Count of SMS sent
                nSmsSent = cRes.CountSentSMS;

                    // The status list is read with the same order id that was just set on the
                    // message.
                    bool bRet = GetErrorStatus(csIdSend, cConn, ref cListStatus);

                    System.Diagnostics.Debug.Assert(bRet);
                    if (!bRet)
                    {
                        return eStato.SUCCESS;
                    }
                           
                
                return eStato.SUCCESS;
            }
            catch (SMSCRemoteException ex)
            {
                PTLogSupp.WriteLogException(ex);
                MessageBox.Show("Eccezione in fase di invio");
                // A remote exception from the service during sending is reported as the no-credit
                // state, not the generic send error.
                return eStato.EX_SEND_SMS_NO_CREDIT;
            }
            catch (SMSCException ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Errore in fase di creazione del messaggio");

                return eStato.EX_SEND_SMS;
            }
            
        }

        /// <summary>
        /// Cancella un sms che doveva essere inviato in maniera posticipata
        /// </summary>
        /// <paraa name="csIdSend">id spedizione</param> 
        /// <returns>False in caso di errore</returns> 
        public bool DelInvioPosticipato(string csIdSend)
        {
            // Opens its own connection with the current company's credentials instead of this
            // instance's credentials, and logs out after the removal. An empty id or a failed
            // connection returns false.
            try
            {
                System.Diagnostics.Debug.Assert(!string.IsNullOrEmpty(csIdSend));
                if (string.IsNullOrEmpty(csIdSend)) return false;

                bool bRet = false;

                SMSCHTTPConnection cConn = null;
                cConn = new SMSCHTTPConnection(App.g_cDoc.CAziendaCorrente.CsUser, App.g_cDoc.CAziendaCorrente.CsPwd);

                if (!cConn.isConnected()) return false;

                bRet = cConn.RemoveScheduledMsg(csIdSend);

                cConn.logout();

                return bRet;
            }
            catch (SMSCRemoteException ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Eccezione in rimozione");
                return false;
            }
            catch (SMSCException ex)
            {
                PTLogSupp.WriteLogException(ex);

                MessageBox.Show("Errore in fase di cancellazione del messaggio");

                return false;
            }

        }
        #endregion INVIO SMS

        #region GENERAZIONE MESSAGGIO PER SMS
        /// <summary>
        /// calcola il numero di crediti necessari per l'invio di sms
        /// </summary>
        /// <paraa name="nDest">numero di destinatari</param> 
        /// <paraa name="csMesg">messaggio da inviare</param> 
        /// <paraa name="nCrediti">numero di crediti necessari per l'invio (OUT)</param> 
        public bool CalcCreditiNecessari(int nDest, string csMesg, ref int nCrediti)
        {
            //calcolo credit needed

            if (!(nDest > 0)) return false;
            // Zero or negative recipients and an empty message both return false and leave
            // nCrediti as the caller passed it.
            if (string.IsNullOrEmpty(csMesg)) return false;

            int nCharLen = csMesg.Length;

            //casi eccezionali in cui è un carattere non standard 7 bit              
            if (csMesg.Contains("^")) nCharLen++;
            if (csMesg.Contains("€")) nCharLen++;
            if (csMesg.Contains("{")) nCharLen++;
            if (csMesg.Contains("}")) nCharLen++;
            if (csMesg.Contains("[")) nCharLen++;
            if (csMesg.Contains("~")) nCharLen++;
            if (csMesg.Contains("]")) nCharLen++;
            if (csMesg.Contains("\\")) nCharLen++; //  ASCII code 92 (Windows '\')

            //160 caratteri con codifica standard 7 bit 
            int nDevisione = 160;

            // Example: 161 characters give 161 / 160 = 1 with remainder 1, so 2 credits per SMS;
            // with 3 recipients nCrediti is 6. Exactly 160 characters need 1 credit.
            int nCredSendPerSMS = nCharLen / nDevisione;

            int nRemainder = nCharLen % 160;

            if (nRemainder > 0)
                nCredSendPerSMS++;

            int nCreditiNecessari = nCredSendPerSMS * nDest;

            nCrediti = nCreditiNecessari;

            return true;
        }
        #endregion GENERAZIONE MESSAGGIO SMS

        #region GESITONE CREDITI
        /// <summary>
        /// Restituisce il credito disponibile sul servizio SMS
        /// </summary>
        /// <paraa name="cAzienda">parametri che definiscono i crediti esteri nazionali e numero sms spedibili</param> 
        /// <paraa name="nCrediti">numero di crediti spedibili(in base a modalità indicata in cAzienda)</param>
        /// !se nCrediti torna zero il bool di ritorno è ugualmente true,
        /// <returns>False in caso di errore</returns> 
        public bool GetCreditiAzienda(CPTAzienda cAzienda, ref int nCrediti)
        {
            //locals
            bool bRet = false;
            // Only credits of one type are summed: FOREIGN when BcreditoEstero is true, GOLD_PLUS
            // otherwise. All other types are ignored, and a zero total still returns true.
            try
            {
                //invio non abilitato o credenziali non definite
                if (!cAzienda.BAbilitSendSems || string.IsNullOrEmpty(CsPwd) && string.IsNullOrEmpty(CsUser))
                {
                    // Disabled sending is not treated as an account error, so the invalid-account
                    // flag is cleared before returning false with zero credits.
                    App.g_cDoc.BInvalidAccountSms = false;
                    nCrediti = 0;
                    return false;
                }

                //login            
                SMSCConnection cConn = null;
                bRet = Login(ref cConn);
                if (!bRet) return false;

                nCrediti = 0;
                // nCrediti is reset before summing so the caller's value is never added to.
                List<Credit> vcListCredit = cConn.getCredits();
                foreach (Credit cCrediti in vcListCredit)
                {
                    if (!cAzienda.BcreditoEstero)
                    {
                        if (cCrediti.CreditType == CreditType.GOLD_PLUS)
                        {
                            nCrediti += cCrediti.Count;
                        }
                    } else
                        if (cAzienda.BcreditoEstero)
                        {
                            if (cCrediti.CreditType == CreditType.FOREIGN)
                            {
                                nCrediti += cCrediti.Count;
                            }
                        }

                }
            
            
                App.g_cDoc.BInvalidAccountSms = false;
                return true;

            }
            catch (SMSCRemoteException ex)
            {                                  
                // Only remote exceptions are caught here. They show the login alert and set the
                // global invalid-account flag.
                PTLogSupp.WriteLogException(ex);

                MessageBoxCst.ShowAlert("BralaVel", "Impossibile accedere al servizio di invio SMS", "Controllare la login e la password di accesso.");

                nCrediti = 0;
                App.g_cDoc.BInvalidAccountSms = true;
                return false;
            }
                  
        }

        #endregion GESTIONE CREDITI


    }



}
