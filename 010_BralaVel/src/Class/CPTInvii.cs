using System;
using System.Text;
using System.Collections.Generic;
using BralaVel.Support;
using BralaVel.DbWrapper;
using BralaVel.DbMngr;

namespace BralaVel.Class
{
    /// <summary>
    /// Definisce la classe SMS che rappresenta un messaggio di invio.
    /// Da qui in poi SMS e messaggio verranno considerati sinonimi
    /// Questa classe rappresenta solo il messaggio e non i destinatari a cui viene inviato
    /// </summary>
    public class CPTInvii
    {        
        #region Private values
         /// <summary>
        /// Mantiene la lista dei destinatari di questo messaggio
        /// </summary>
        private List<CPTDestinatari> m_cListDest;
        /// <summary>
        /// Stato del messaggio durante l'esecuzione dell'invio (inviato, in attesa o fallito)
        /// </summary>
        private eStato m_kStato;
        /// <summary>
        /// Tipologia del messaggio in fase di invio, gia' inviato o in attesa di invio
        /// </summary>
        private eTipo m_eTipologia = eTipo.Tutti;
        /// <summary>
        /// ID dello SMS all'interno del database
        /// </summary>
        private int m_nID;
        /// <summary>
        /// ID dello SMS utilizzato da ASP primo
        /// </summary>
        private string m_csIdSMS;
        /// <summary>
        /// Campaign title, see CsCampagna. The constructor sets it to an empty string, never null.
        /// </summary>
        private string m_csCampagna;
        /// <summary>
        /// Vedi Proprieta' CsCodCli
        /// </summary>
        private string m_csCodCli;
        /// <summary>
        /// Vedi proprieta' CsTypeSMS
        /// </summary>
        private string m_csTypeSms;
        /// <summary>
        /// Vedi proprieta' CsDescCli
        /// </summary>
        private string m_csDescCli;
        /// <summary>
        /// Vedi proprieta CsCell
        /// </summary>
        private string m_csCell;
        /// <summary>
        /// Il numero di volte che l'sms ha provato l'invio prima di fallire
        /// </summary>
        private int m_nTentativi;
        /// <summary>
        /// Vedi proprieta' CsDataInvio
        /// </summary>
        private string m_csDataInvio;
        /// <summary>
        /// Vedi proprieta OraInvioPrimo
        /// </summary>
        private string m_csOraInvioPrimo;
        /// <summary>
        /// Vedi proprieta' CsOraCreazione
        /// </summary>
        private string m_csOraCreazione;
        /// <summary>
        /// Vedi proprieta CsDataCreazione
        /// </summary>
        private string m_csDataCreazione;
        /// <summary>
        /// Vedi proprieta CsIdPrimo
        /// </summary>
        private string m_csIdAzienda;
        /// <summary>
        /// Vedi proprieta CsTesto
        /// </summary>
        private string m_csTesto;
        /// <summary>
        /// Vedi proprieta CData
        /// </summary>
        private DateTime m_cData;
        /// <summary>
        /// Vedi proprieta CsPath;
        /// </summary>
        private string m_csPath;
        /// <summary>
        /// Vedi proprieta CsEliminabile
        /// </summary>
        private string m_csEliminabile;
        #endregion
        #region Lato public
        /// <summary>
        /// Mantiene la lista dei destinatari di questo messaggio
        /// </summary>
        public List<CPTDestinatari> ListDest
        {
            get { return m_cListDest; }
            set { m_cListDest = value; }
        }
        /// <summary>
        /// Stato del messaggio durante l'esecuzione dell'invio (inviato, in attesa o fallito)
        /// </summary>
        public eStato EStatoInvio
        {
            get { return m_kStato; }
            set { m_kStato = value; }
        }
        /// <summary>
        /// Tipologia del messaggio in fase di invio, gia' inviato o in attesa di invio
        /// </summary>
        public eTipo ETipologia
        {
            get { return m_eTipologia; }
            set { m_eTipologia = value; }
        }
        /// <summary>
        /// ID dello SMS all'interno del database
        /// </summary>
        public int NID
        {
            get { return m_nID; }
            set { m_nID = value; }
        }
        /// <summary>
        /// ID dello SMS utilizzato da ASP primo
        /// </summary>
        public string CsIdSMS
        {
            get { return m_csIdSMS; }
            set { m_csIdSMS = value; }
        }
        /// <summary>
        /// Mantiene il titolo della campagna, se esiste
        /// </summary>
        public string CsCampagna
        {
            get { return m_csCampagna; }
            set { m_csCampagna = value; }
        }
        /// <summary>
        /// Mantiene il codice del destinario, se esiste
        /// </summary>
        public string CsCodCli
        {
            get { return m_csCodCli; }
            set { m_csCodCli = value; }
        }
        /// <summary>
        /// Mantiene il tipo di invio, se e' un'invio di test (L) oppure normale
        /// </summary>
        public string CsTypeSms
        {
            get { return m_csTypeSms; }
            set { m_csTypeSms = value; }
        }
        /// <summary>
        /// Mantiene la descrizione del cliente, se esiste
        /// </summary>
        public string CsDescCli
        {
            get { return m_csDescCli; }
            set { m_csDescCli = value; }
        }

        /// <summary>
        /// Shows "Multipli" for more than one recipient. Otherwise it uses the message-level
        /// CsDescCli and CsCodCli, not the recipient list, so it shows them even when they are
        /// empty.
        /// </summary>
        public string CsDescCli_Codice
        {
            get
            {
                if (ListDest.Count > 1)
                    return "Multipli";
                else
                    return m_csDescCli + " (" + m_csCodCli + ")";
            }
        }
        /// <summary>
        /// Unlike CsDescCli_Codice, this reads the first entry of ListDest, so it expects at least
        /// one recipient; with an empty list ListDest[0] throws ArgumentOutOfRangeException.
        /// </summary>
        public string CsDescCli_CodiceCell
        {
            get
            {                
                if (ListDest.Count > 1)
                    return "Multipli";
                else
                    return ListDest[0].Nome + " (" + ListDest[0].Codice + ") " + ListDest[0].Cell;
            }
        }
        /// <summary>
        /// Questa una stringa, serve solo per la visualizzazione nel datagrid
        /// Mantiene le migliaia di destinatari del messaggio
        /// </summary>
        public string CsCell
        {
            // Cells are joined with a trailing separator, e.g. two recipients give "cell1;cell2;",
            // then passed to CPTSupport.ResizeString with a limit of 35. No recipients gives an
            // empty string.
            get
            {
                string csRes = string.Empty;

                if (ListDest.Count == 0)
                    return csRes;

                for (int i = 0; i < ListDest.Count; i++)
                    csRes += ListDest[i].Cell + ";";

                return CPTSupport.ResizeString(csRes, 35);
            }
        }
        /// <summary>
        /// Questa proprieta viene usata nella finestra per inviare messaggi a singoli destinatari
        /// </summary>
        public string CsCellSmall
        {
            get
            {
                string csRes = string.Empty;

                if (ListDest.Count == 0)
                    return csRes;

                for (int i = 0; i < ListDest.Count; i++)
                    csRes += ListDest[i].Cell + ";";

                return CPTSupport.ResizeString(csRes, 35);
            }
        }
        /// <summary>
        /// Questa e' la stringa completa di tutti i destinatari
        /// </summary>
        public string CsCellCompleti
        {
            // Full recipient string, one "Codice|Nome|Cell;" entry per recipient;
            // PopulateListDestinatari rebuilds ListDest from it. The constructor does not set it,
            // so it is null until assigned.
            get { return m_csCell; }
            set { m_csCell = value; }
        }
        /// <summary>
        /// Il numero di volte che l'sms ha provato l'invio prima di fallire
        /// Serve per la colonnina dei tentativi di invio
        /// </summary>
        public int NTentativi
        {
            get { return m_nTentativi; }
            set { m_nTentativi = value; }
        }
        /// <summary>
        /// Per un invio programmato, questa viene formattata, nel format yyyymmdd
        /// </summary>
        public string CsDataInvio
        {
            // Expected as eight digits yyyyMMdd, because GetData reads year, month and day from
            // fixed positions.
            get
            {
                string csRes = string.Empty;
                return m_csDataInvio;
            }
            set
            {
                m_csDataInvio = value;
            }
        }
        /// <summary>
        /// Risistema il campo m_csOraInvioPrimo
        /// </summary>
        public string CsOraInvio
        {
            // Turns the raw CsOraInvioPrimo into a display time by inserting colons at index 2 and
            // 5: "143005" becomes "14:30:05". It needs at least four characters, since Insert past
            // the end throws ArgumentOutOfRangeException.
            get
            {
                string csRes = string.Empty;

                StringBuilder sb = new StringBuilder();
                sb.Append(CsOraInvioPrimo);
                   sb.Insert(2, ":");
                  sb.Insert(5, ":");
                  string temp = sb.ToString();
               return temp;
            }

        }
        /// <summary>
        /// Questo e' il campo OraInvio di tutto l'SMS ASP Primo
        /// </summary>
        public string CsOraInvioPrimo
        {
            get { return m_csOraInvioPrimo; }
            set { m_csOraInvioPrimo = value; }
        }
        /// <summary>
        /// Mantiene l'ora di creazione dell'sms, in formato HH:mm:ss
        /// </summary>
        public string CsOraCreazione
        {
            get { return m_csOraCreazione; }
            set { m_csOraCreazione = value; }
        }
        /// <summary>
        /// Mantiene la data di creazione dell'sms del messaggio nel formato dd/MM/yyyy
        /// </summary>
        public string CsDataCreazione
        {
            get { return m_csDataCreazione; }
            set { m_csDataCreazione = value; }
        }
        /// <summary>
        /// Mantiene la data di creazione completa, con ora in formato dd/MM/yyyy HH:mm:ss
        /// </summary>
        public string CsDataCompletaCreazione
        {
            get
            {
                return CsDataCreazione + " " + CsOraCreazione;
            }
        }
        /// <summary>
        /// Mantiene il testo del messaggio
        /// </summary>
        public string CsTesto
        {
            get { return m_csTesto; }
            set { m_csTesto = value; }
        }
        /// <summary>
        /// Mantiene la parte iniziale del testo, usata in certe combobox
        /// </summary>
        public string CsTestoSmall
        {
            get
            {
                return CPTSupport.ResizeString(m_csTesto, 75);
            }
            set { m_csTesto = value; }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// Costruttore di default
        /// Inizializzo quasi tutti i membri e le stringhe.
        /// </summary>
        public CPTInvii()
        {
            m_nID = 0;
            m_nTentativi = 0;
            EStatoInvio = eStato.InAttesa;

            CsIdSMS = CsCodCli = CsTypeSms = CsDescCli = CsDataInvio = CsOraInvioPrimo = 
            CsIdAzienda = CsDataCreazione = CsOraCreazione = string.Empty;

            CsTesto = string.Empty;
            CsCampagna = string.Empty;

            ListDest = new List<CPTDestinatari>();

        }
        #endregion
        #region Methods
        /// <summary>
        /// Verifica se il messaggio e' stato programmato o meno.
        /// la modalita' migliore per verificare e' basarci sull'ora di invio
        /// </summary>
        /// <returns>true se è un'invio programmato</returns>
        public bool IsInvioPosticipato()
        {
            if (string.IsNullOrEmpty(CsOraInvioPrimo) && string.IsNullOrEmpty(CsDataInvio))
                return false;

            return true;
        }
        /// <summary>
        /// Aggiorna il campo dei tentativi e se raggiungono la soglia massima, lo stato risulta quindi fallito
        /// </summary>
        public void UpdateFallimento()
        {
            // The counter goes up before the check, and the state becomes Fallito only when it
            // exceeds CPTSuppDb.NMaxFallimenti. With a maximum of 3, the fourth failure marks it
            // failed. Below that, the state is left as it was.
            NTentativi++;
            if (NTentativi > CPTSuppDb.NMaxFallimenti)
                EStatoInvio = eStato.Fallito;
        }
        /// <summary>
        /// Stesso metodo di IsInvioPosticipato()
        /// </summary>
        public bool BPosticipato
        {
            get
            {
                if (IsInvioPosticipato())
                    return true;
                return false;
            }
        }
        /// <summary>
        /// Stesso metodo di IsInvioPosticipato()
        /// </summary>
        public bool IsRealmenteInviato
        {
            get
            {
                if (IsInvioPosticipato())
                    return true;
                return false;
            }
        }
        /// <summary>
        /// Mantiene la data di invio del messaggio
        /// </summary>
        public DateTime CData
        {
            get
            {
                // Recomputed from CsDataInvio and CsOraInvioPrimo on every read. The cached field
                // is overwritten each time, so changing those strings is the only way to change
                // the date.
                m_cData = GetData();
                return m_cData;
            }
        }
        /// <summary>
        /// Mantiene la data di invio del messaggio, svincolato dalla classe DateTime
        /// </summary>
        public string CsDataForDataGrid
        {
            get
            {
                DateTime cTemp = this.CData;
                if (CData == DateTime.MinValue)
                    return CsDataCompletaCreazione;
                else 
                    return this.CData.ToShortDateString() + "\n" + CsOraInvio;
            }
        }
        /// <summary>
        /// Mantiene solo la data di creazione del messaggio, risotrnando un oggetto DateTime
        /// </summary>
        public DateTime CDataCreazione
        {
            get
            {
                // Parses CsDataCreazione as dd/MM/yyyy and CsOraCreazione as HH:mm by fixed
                // positions. Seconds are dropped, so "14:30:59" gives 14:30:00. Empty or shorter
                // strings make Substring throw.
                short nGiorno  = Convert.ToInt16(CsDataCreazione.Substring(0, 2));
                short nMese    = Convert.ToInt16(CsDataCreazione.Substring(3, 2));
                short nAnno    = Convert.ToInt16(CsDataCreazione.Substring(6, 4));
                
                short nOra     = Convert.ToInt16(CsOraCreazione.Substring(0, 2));
                short nMinuto  = Convert.ToInt16(CsOraCreazione.Substring(3, 2));

                short nSecondo = 00;

                DateTime cData = new DateTime(nAnno, nMese, nGiorno, nOra, nMinuto, nSecondo);

                return cData;
            }
        }
        /// <summary>
        /// Preleva la data di invio del messaggio, estrapolandola e ricomponendola dagli altri membri della classe
        /// </summary>
        /// <returns>La data del messaggio in formato DateTime</returns>
        public DateTime GetData()
        {
            short nAnno, nMese, nGiorno, nOra, nMinuto, nSecondo;
            
            // CsDataInvio must hold at least eight digits: year at 0-3, month at 4-5, day at 6-7.
            // Empty (a message no longer scheduled) gives DateTime.MinValue; shorter or
            // non-numeric text throws.
            if (string.IsNullOrEmpty(CsDataInvio))
                return DateTime.MinValue;
            nAnno   = Convert.ToInt16(CsDataInvio.Substring(0, 4));
            nMese   = Convert.ToInt16(CsDataInvio.Substring(4, 2));
            nGiorno = Convert.ToInt16(CsDataInvio.Substring(6, 2));

            nOra = nMinuto = nSecondo = 0;

            // Two time formats are read. Six digits "HHmmss" work, e.g. "143005" gives 14:30:05,
            // and so does a dotted "HH.mm", e.g. "14.30" gives 14:30:00. Any other short value,
            // including empty, leaves the time at midnight.
            if (CsOraInvioPrimo.Length >= 6)
            {
                nOra = Convert.ToInt16(CsOraInvioPrimo.Substring(0, 2));
                nMinuto = Convert.ToInt16(CsOraInvioPrimo.Substring(2, 2));
                nSecondo = Convert.ToInt16(CsOraInvioPrimo.Substring(4, 2));
            }
            else
            {
                if (CsOraInvioPrimo.Contains("."))
                {
                    nOra = Convert.ToInt16(CsOraInvioPrimo.Substring(0, 2));
                    nMinuto = Convert.ToInt16(CsOraInvioPrimo.Substring(3, 2));
                }
            }

            DateTime cDataTemp = new DateTime(nAnno, nMese, nGiorno, nOra, nMinuto, nSecondo);
            return cDataTemp;
        }
        /// <summary>
        /// Conta quanti desinatari ha il messaggio
        /// </summary>
        public int NCountDestinatari
        {
            get
            {
                // The only member here that tolerates a null ListDest.
                if (ListDest != null)
                    return ListDest.Count;
                else
                    return 0;
            }
        }
        /// <summary>
        /// Verifica se questo messaggio e' stato inviato da questa azienda
        /// </summary>
        /// <returns></returns>
        public bool IsMessaggioAzienda()
        {
            // Plain ordinal string comparison. It needs App.g_cDoc.CAziendaCorrente to be
            // assigned, which the CPTDocument constructor does not do.
            if (App.g_cDoc.CAziendaCorrente.CsIdPrimo == CsIdAzienda)
                return true;

            return false;
        }
        /// <summary>
        /// Verifica se un messaggio programmato futuro e' eliminabile o meno
        /// </summary>
        /// <returns>true se e' eliminabile</returns>
        public bool IsEliminabile()
        {
            // TimeSpan.Days truncates toward zero, so the message must be at least a full 24 hours
            // ahead. Scheduled 23 hours from now gives Days 0 and is not deletable. Past dates
            // give zero or negative days and are not deletable either.
            DateTime cDataMsg = this.CData;
            DateTime cDataNow = DateTime.Now;
            if (cDataMsg.Subtract(cDataNow).Days <= 0)
                return false;

            return true;
        }
        /// <summary>
        /// Ottiene il LOG del messaggio attuale, cosi da poterne ricavare la motivazione dell'invio del messaggio
        /// non contemplo i messaggi considerati "vuoti" ma non eliminabili, in quanto mi dovrebbero ritornare null dal DB
        /// </summary>
        public CPTLog CLog
        {
            get
            {
                // Runs a database query on each read. It returns only the first log found, or null
                // when there is none.
                List<CPTLog> cList = null;
                CPTLogMngr.GetListLogByIdInvio(ref cList, this.NID, "S");
                if (cList != null && cList.Count > 0)
                    return cList[0];

                return null;
            }
        }
        /// <summary>
        /// Verifica se e' stato inviato o no
        /// </summary>
        /// <returns></returns>
        public bool IsSent()
        {
            if (EStatoInvio == CPTInvii.eStato.Inviato)
                return true;

            return false;
        }
        /// <summary>
        /// Mantiene l'id azienda dell'sms da inviare
        /// </summary>
        public string CsIdAzienda
        {
            get { return m_csIdAzienda; }
            set { m_csIdAzienda = value; }
        }
        /// <summary>
        /// Mantiene il percorso dell'immagine visualizzata sul datagrid
        /// </summary>
        public string CsPath
        {
            // FallitoNoCredito and Tutti have no image of their own. For them it returns whatever
            // m_csPath last held, or null if it was never set.
            get
            {
                if (EStatoInvio == CPTInvii.eStato.Inviato)
                    m_csPath = "/images/imGreenStatus.png";
                if (EStatoInvio == CPTInvii.eStato.InAttesa)
                    m_csPath = "/images/imOrangeStatus.png";
                if (EStatoInvio == CPTInvii.eStato.Fallito)
                    m_csPath = "/images/imRedStatus.png";

                return m_csPath;
            }
            set { m_csPath = value; }
        }
        /// <summary>
        /// Mantiene il path dell'immagine che definisce se questo sms e' eliminabile
        /// dall'utente oppure no
        /// </summary>
        public string CsEliminabile
        {
            // Recomputed from IsEliminabile on every read, so a value given to the setter is
            // replaced at the next get.
            get
            {
                if (IsEliminabile())
                    m_csEliminabile = "/images/imBtnDelete.png";
                else
                    m_csEliminabile = "/images/imForbiddenDelete.png";
                
                return m_csEliminabile;
            }
            set { m_csEliminabile = value; }
        }
        /// <summary>
        /// Verifica se l'sms e' un messaggio di cancellazione
        /// </summary>
        /// <returns></returns>
        public bool IsDeleteMessage()
        {
            // CompareTo is culture-sensitive. The constructor's empty default is not "D", and a
            // null CsTypeSms would throw here.
            if (CsTypeSms.CompareTo("D") == 0)
                return true;

            return false;
        }
        /// <summary>
        /// Come IsSent()
        /// </summary>
        public bool BInviato
        {
            get
            {
                if (!IsSent())
                    return false;

                return true;
            }
        }
        /// <summary>
        /// Mantiene il nome dell'azienda
        /// </summary>
        public string CsNomeAzienda
        {
            get
            {
                // Queries the database on each read. An unknown CsIdAzienda yields an empty name
                // rather than null.
                CPTAzienda cAzienda = null;
                CPTAziendaMngr.GetAziendaByIdPrimo(CsIdAzienda, out cAzienda);
                string csAziendaRagSoc = string.Empty;
                if (cAzienda != null)
                    csAziendaRagSoc = cAzienda.CsNome;

                return csAziendaRagSoc;
            }
        }
        /// <summary>
        /// Clona l'oggetto attuale ma prende solo i destinatari falliti
        /// </summary>
        /// <param name="csListCellDest">La lista dei numeri di cellulare falliti</param>
        /// <returns></returns>
        public CPTInvii CloneDestFalliti(string csListCellDest)
        {
            // Matching uses the exact Cell text, and every recipient with that Cell is collected.
            // A number repeated in csListCellDest collects the same recipient twice.
            List<CPTDestinatari> lsTempDel = new List<CPTDestinatari>();
            string[] listCell = csListCellDest.Split(';');
            foreach (var csCell in listCell)
            {
                foreach (var cDest in this.ListDest)
                {
                    CPTDestinatari cTempRemove = cDest;
                    if (cTempRemove.Cell == csCell)
                    {
                        CPTDestinatari cTemp = new CPTDestinatari();
                        cTemp.Codice = cTempRemove.Codice;
                        cTemp.Nome   = cTempRemove.Nome;
                        cTemp.Cell   = cTempRemove.Cell;
                        lsTempDel.Add(cTempRemove);
                    }
                }
            }
            // ora rimuovo dalla lista di destinatari vecchia i destinatari falliti
            foreach (var cDestDel in lsTempDel)
            {
                // Removal runs in its own loop because changing ListDest while the foreach above
                // enumerates it would throw InvalidOperationException. Remove takes out the first
                // equal entry each time.
                CPTDestinatari cDest = cDestDel;
                this.ListDest.Remove(cDest);
            }
            // Ora creo il nuovo oggetto vuoto e con le proprieta' giuste
            CPTInvii cCloneInvio = new CPTInvii();

            // svuoto gli id
            cCloneInvio.NID     = 0;

            // Inizializzo eventuali valori
            cCloneInvio.NTentativi  = 0;
            // The clone starts as a new unsent message with zero attempts, and its NID stays 0
            // from its constructor. Creation date and time are not copied and stay empty.
            cCloneInvio.EStatoInvio = eStato.InAttesa;

            // Copio il resto
            cCloneInvio.CsIdAzienda     = this.CsIdAzienda;
            cCloneInvio.CsOraInvioPrimo = this.CsOraInvioPrimo;
            cCloneInvio.CsDataInvio     = this.CsDataInvio;
            cCloneInvio.CsDescCli       = this.CsDescCli;
            cCloneInvio.CsTypeSms       = this.CsTypeSms;
            cCloneInvio.CsCodCli        = this.CsCodCli;
            cCloneInvio.CsIdSMS         = this.CsIdSMS;
            cCloneInvio.CsTesto         = this.CsTesto;
            cCloneInvio.CsCampagna      = this.CsCampagna;

            // Popolo la stringa
            foreach (var cDest in lsTempDel)
            {
                CPTDestinatari cTempDest = cDest;
                // The entry is rebuilt in the same "Codice|Nome|Cell;" shape that
                // PopulateListDestinatari parses. The Replace on this message's string removes it
                // only if the stored text matches exactly.
                string csCellItem = cTempDest.Codice + "|" + cTempDest.Nome + "|" + cTempDest.Cell + ";";
                cCloneInvio.CsCellCompleti += csCellItem;
                this.CsCellCompleti = this.CsCellCompleti.Replace(csCellItem, string.Empty);
            }

            // The clone's ListDest is rebuilt from the string, so it holds new objects, not the
            // ones removed from this message.
            cCloneInvio.PopulateListDestinatari();

            return cCloneInvio;
        }
        /// <summary>
        /// Questo metodo fonde oggetti CPTInvii, in teoria dovrebbero avere lo stesso testo del messaggio e campagna
        /// </summary>
        /// <param name="cInvio"></param>
        public void MergeDestinatari(CPTInvii cInvio)
        {
            // Recipients are appended and reparsed without removing duplicates. Both strings must
            // end with ';', or the last entry of this one and the first of cInvio fuse into one.
            // The text and campaign of cInvio are not used.
            this.CsCellCompleti += cInvio.CsCellCompleti;
            this.PopulateListDestinatari();
        }
        /// <summary>
        /// Returns only the cells, each followed by ';', e.g. "cell1;cell2;". It is empty when
        /// there are no recipients.
        /// </summary>
        public string GetCellInvioSms()
        {
            string csRes = string.Empty;

            foreach (CPTDestinatari cItem in this.ListDest)
                csRes += cItem.Cell + ";";

            return csRes;
        }
        /// <summary>
        /// Popola la lista dei destinatari
        /// </summary>
        public void PopulateListDestinatari()
        {
            // Delete messages keep their recipient list untouched.
            if (IsDeleteMessage())
                return;

            if (ListDest == null)
                ListDest = new List<CPTDestinatari>();

            // Without any ';' the list is left as it was, and only a debug build stops on the
            // assert. CsCellCompleti must be assigned first, since the constructor leaves it null.
            if (this.CsCellCompleti.IndexOf(';') == -1)
            {
                System.Diagnostics.Debug.Assert(false);
            }
            else
            {
                // The list is cleared first, so the string is the only source of recipients.
                // Entries without '|', such as the empty piece after the trailing ';', are
                // skipped. An entry with fewer than three fields throws IndexOutOfRangeException,
                // and fields after the third are ignored.
                ListDest.Clear();
                string[] celle = this.CsCellCompleti.Split(';');
                foreach (var item in celle)
                {
                    if (item.IndexOf('|') != -1)
                    {
                        string[] destParsing = item.Split('|');
                        CPTDestinatari cDest = new CPTDestinatari();
                        cDest.Codice = destParsing[0];
                        cDest.Nome   = destParsing[1];
                        cDest.Cell   = destParsing[2];
                        ListDest.Add(cDest);
                    }
                }
            }
        }
        /// <summary>
        /// Tutti is not a real message state but the "no filter" choice used as default by
        /// CPTInterfaceStatus. The numeric values are explicit, so reordering members does not
        /// change them.
        /// </summary>
        public enum eStato
        {
            Tutti = 0,
            Inviato = 1,
            InAttesa = 2,
            Fallito = 3,
            FallitoNoCredito = 4
        }
        /// <summary>
        /// As in eStato, Tutti stands for no filter on the message type, and it is the default for
        /// ETipologia.
        /// </summary>
        public enum eTipo
        {
            Tutti = 0,
            Compleanni = 1,
            Marketing = 2,
            Promemoria = 3
        }
        #endregion
    }
}
