/*
 * Drives the main mail-composition window. At construction it connects to the database, stores the
 * current company in App.CDocument, fills the recipient grid and shows status icons for internet
 * access and the company's email parameters. The user edits an HTML body in m_cRichTextEmail,
 * picks colors, attachments and recipients, and can load or save the body as a template whose
 * colors are appended to the stored text. Sending does not deliver mail directly: it builds one
 * CMSEmailData per recipient and hands the list to CMSPrimoDbMngr.InsertEmail or InsertEmail_SQL.
 * Most database calls branch on App.CDocument.CsDBType, and m_csBackground, m_csForeground and
 * CurrentTemplate are shared by the color pickers, the template handlers and the send path.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using MailSender.Utility;
using MailSender.Dlg;
using Sid.Windows.Controls;
using Microsoft.Win32;
using Xceed.Wpf.Toolkit;
using MailSender.CustomControl;
using ColorConverter = System.Windows.Media.ColorConverter;

namespace MailSender
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        #region Properties

        /// <summary>
        /// Filter the constructor passes to LoadClienti. It is still null at that point, so the
        /// first load runs with no filter object. Later choices made in m_cBtnSelezionaFiltro_Click
        /// go straight to LoadClienti and are not stored here.
        /// </summary>
        private CMSFilter m_cCurrentFilterObj;
        public CMSFilter CurrentFilterObj
        {
            get { return m_cCurrentFilterObj; }
            set { m_cCurrentFilterObj = value; }
        }

        /// <summary>
        /// Background and foreground colors kept as text and read when OnBtnSendEmail builds the
        /// outgoing HTML wrapper. The pickers write them in Color.ToString form, so white becomes
        /// #FFFFFFFF. A loaded template with a missing color resets them to the six-digit #FFFFFF
        /// and #000000.
        /// </summary>
        private string m_csBackground;
        public string CsBackground
        {
            get { return m_csBackground; }
            set { m_csBackground = value; }
        }
        private string m_csForeground;
        public string CsForeground
        {
            get { return m_csForeground; }
            set { m_csForeground = value; }
        }


        
        /// <summary>
        /// Template most recently loaded or saved as new. When it is set, m_cBtnSaveUpdate_Click
        /// overwrites this record by NId; when it is null, that handler falls back to Save As.
        /// </summary>
        private CMSEmailTemplate m_cCurrentTemplate;
        public CMSEmailTemplate CurrentTemplate
        {
            get { return m_cCurrentTemplate; }
            set { m_cCurrentTemplate = value; }
        }
        #endregion

        public MainWindow()
        {
            InitializeComponent();
            // This connection is used only to read the current company. If it cannot be opened,
            // the constructor returns at once, so the filters, grid, status icons and default
            // colors are never set up and the grid has no ItemsSource.
            CMSPrimoDbMngr cPrimoDbMngr = new CMSPrimoDbMngr();
            bool bOk = cPrimoDbMngr.OpenConnection();
            if (bOk)
            {
                CMSAzienda cAzienda = null;
                // Only "0" and "1" select a reader. For any other value cAzienda stays null, that
                // null is stored as the current company, and OnBtnCheckSend later reports
                // INVALID_AZIENDA_CORRENTE.
                if (App.CDocument.CsDBType == "0")
                {
                    cPrimoDbMngr.GetCurAzienda(ref cAzienda);
                }
                else if (App.CDocument.CsDBType == "1")
                {
                    cPrimoDbMngr.GetCurAzienda_SQL(ref cAzienda);
                }
                App.CDocument.CAziendaCorrente = cAzienda;
            }
            else
                return;

            // Order matters: LoadClienti fills the grid that OnCheckAll iterates below. SetStati
            // opens its own connection instead of reusing the one above.
            LoadFiltri();                            
            LoadClienti(CurrentFilterObj);
            SetStati();
            // Colors.Black.ToString() yields #FF000000 and white yields #FFFFFFFF, the same
            // eight-digit form the color pickers produce.
            CsForeground = Colors.Black.ToString();
            CsBackground = Colors.White.ToString();

            /*Pongo l'html di default nel controllo per evitare problemi col
            primo inserimento di un link...che farebbe aggiungere anche quest'ultimo*/
            m_cRichTextEmail.ContentHtml = "<!DOCTYPE html><html><body></body></html>";
            // Starts with every loaded recipient selected; OnCheckAll copies the checkbox state
            // into each row's BIsSelezionato.
            m_cChkAll.IsChecked = true;
            OnCheckAll();
        }
        
        /// <summary>
        /// Reads the saved filter list through the DB-type-specific manager call and returns early
        /// when the call reports failure. The list stays local to this method.
        /// </summary>
        private void LoadFiltri()
        {
            try
            {
                CMSDbFilterMngr cDbFilterMngr = new CMSDbFilterMngr();
                List<CMSFilter> cFilterList = null;

                if (App.CDocument.CsDBType == "0")
                {
                    if (!cDbFilterMngr.GetListFilter(ref cFilterList))
                        return;
                }
                else if (App.CDocument.CsDBType == "1")
                {
                    if (!cDbFilterMngr.GetListFilter_SQL(ref cFilterList))
                        return;
                }
            }
            catch (Exception e)
            {
                // The exception is written to the log and then rethrown, so the caller still sees
                // the failure after it is recorded. Most handlers below use the same pattern.
                PTLogSupp.WriteLogException(e);
                throw e;
            }
        }

        /// <summary>
        /// Sets two pairs of indicator images, each showing one of its OK/NO images: one pair for
        /// internet reachability, one for whether the current company's parameters allow sending
        /// email.
        /// </summary>
        private void SetStati()
        {
            try
            {
                CMSPrimoDbMngr cPrimoDbMngr = new CMSPrimoDbMngr();
                bool bOpenedInit = cPrimoDbMngr.OpenConnection();
                // A failed open or company lookup shows a message and returns before either
                // indicator pair is touched.
                if (!bOpenedInit)
                {
                    System.Windows.MessageBox.Show("Impossibile aprire la connessione al db di primo");
                    return;
                }

                CMSAzienda cAzienda = null;
                if (App.CDocument.CsDBType == "0")
                {
                    if (!cPrimoDbMngr.GetCurAzienda(ref cAzienda))
                    {
                        System.Windows.MessageBox.Show("Impossibile recuperare l'azienda corrente");
                        return;
                    }
                }
                else if (App.CDocument.CsDBType == "1")
                {
                    if (!cPrimoDbMngr.GetCurAzienda_SQL(ref cAzienda))
                    {
                        System.Windows.MessageBox.Show("Impossibile recuperare l'azienda corrente");
                        return;
                    }
                }

                if (cPrimoDbMngr.isInternetWorking())
                {
                    m_cImgInterOk.Visibility = Visibility.Visible;
                    m_cImgInterNo.Visibility = Visibility.Hidden;
                }
                else
                {
                    m_cImgInterOk.Visibility = Visibility.Hidden;
                    m_cImgInterNo.Visibility = Visibility.Visible;
                }

                // CanSendEmail is the same check OnBtnCheckSend runs before attempting a test
                // message.
                if (cAzienda.CanSendEmail())
                {
                    m_cImgParAzOk.Visibility = Visibility.Visible;
                    m_cImgParAzNo.Visibility = Visibility.Hidden;
                }
                else
                {
                    m_cImgParAzOk.Visibility = Visibility.Hidden;
                    m_cImgParAzNo.Visibility = Visibility.Visible;
                }
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                throw e;
            }
        }

        /// <summary>
        /// Fetches the valid recipients for cFiltro and binds them to the grid as a
        /// List&lt;CMSDestinatari&gt;. OnBtnSendEmail, OnCheckAll and RefreshCount all read that
        /// ItemsSource back, and OnBtnSendEmail casts it to exactly this list type.
        /// </summary>
        private void LoadClienti(CMSFilter cFiltro)
        {
            try
            {
                CMSPrimoDbMngr cPrimoDbMngr = new CMSPrimoDbMngr();
                bool bOpenedInit = cPrimoDbMngr.OpenConnection();
                if (!bOpenedInit)
                {
                    System.Windows.MessageBox.Show("Impossibile aprire la connessione al db di primo");
                    return;
                }
                    

                // Starts empty, so an unrecognised DB type binds an empty grid rather than null.
                List<CMSDestinatari> cDestList = new List<CMSDestinatari>();

                if (App.CDocument.CsDBType == "0")
                {
                    // Each DB type closes its connection with its own matching close method right
                    // after the read.
                    cPrimoDbMngr.GetListDestinatariValidi(cFiltro, ref cDestList);
                    cPrimoDbMngr.CloseConnection();
                }
                else if (App.CDocument.CsDBType == "1")
                {
                    cPrimoDbMngr.GetListDestinatariValidi_SQL(cFiltro, ref cDestList);
                    cPrimoDbMngr.CloseConnection_SQL();
                }

                m_cClientiGrid.ItemsSource = cDestList;
            }
            catch (Exception e)
            {
                PTLogSupp.WriteLogException(e);
                throw e;
            }
        }

        /// <summary>
        /// Loads a stored template into the editor: the content goes into the rich text box, and
        /// the two stored colors go to the color pickers and the string fields.
        /// </summary>
        private void m_btnloadModel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                CMSSelezionaTemplateDlg cSelTempDlg = new CMSSelezionaTemplateDlg();
                cSelTempDlg.ShowDialog();

                // After ShowDialog a WPF window's DialogResult is true or false, false when the
                // dialog closed without confirming, so the template is applied only on
                // confirmation.
                if (!cSelTempDlg.DialogResult.Value)
                    return;

                CMSEmailTemplate cTemplate = cSelTempDlg.CTemplateSelezionato;

                if (cTemplate == null)
                    return;
                // CurrentTemplate is set before the content is parsed, so a later Save updates
                // this record.
                CurrentTemplate = cTemplate;

                /*Abbiamo il template salvato come un unica stringa
                *proveniente dal DB. Da quella stringa dobbiamo 
                *ristabilire il colore di Sfondo e primo piano
                */
                CMSEmailTemplateWrap cWrapTemplate = new CMSEmailTemplateWrap(cTemplate);
                // CMSEmailTemplateWrap splits the stored string into content and the two colors
                // written by the save handlers, which append
                // "|background;<color>;foreground;<color>" to the HTML.
                string csBckColor = cWrapTemplate.CsBackGroundColor;
                string csFrgColor = cWrapTemplate.CsForeGroundColor;
                string csContent = cWrapTemplate.CsContent;
                CMSUtils.ReverseValidateHtmlBody(ref csContent);
                m_cRichTextEmail.ContentHtml = csContent;

                // If either color is missing, both fall back to a white background and black text,
                // so the pickers never keep colors from the previously loaded template.
                if (string.IsNullOrEmpty(csBckColor) || string.IsNullOrEmpty(csFrgColor))
                {
                    m_csBackground = "#FFFFFF";
                    m_csForeground = "#000000";

                    // When the assigned color differs from the current one, the picker raises
                    // SelectedColorChanged. If the editor has a Document, the handlers below then
                    // rewrite these fields with Color.ToString text, e.g. #FFFFFFFF.
                    m_cClPForeground.SelectedColor = (System.Windows.Media.Color)ColorConverter.ConvertFromString(m_csForeground);
                    m_cClPBackground.SelectedColor = (System.Windows.Media.Color)ColorConverter.ConvertFromString(m_csBackground);
                    return;
                }

                m_csBackground = csBckColor;
                m_csForeground = csFrgColor;
                
                // ConvertFromString accepts both #RRGGBB and #AARRGGBB, e.g. #FF0000FF becomes
                // opaque blue. A stored color it cannot parse throws, and the exception is logged
                // and rethrown below.
                System.Windows.Media.Color newBckColor = (System.Windows.Media.Color)ColorConverter.ConvertFromString(m_csBackground);
                System.Windows.Media.Color newFrgColor = (System.Windows.Media.Color)ColorConverter.ConvertFromString(m_csForeground);

                m_cClPForeground.SelectedColor = newFrgColor;
                m_cClPBackground.SelectedColor = newBckColor;
                
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Attachments are kept only as full file paths in the list box; OnBtnSendEmail joins them
        /// into one string.
        /// </summary>
        private void m_cBtnAddAllegato_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string csBody = m_cRichTextEmail.Content.ToString();
                OpenFileDialog dlg = new OpenFileDialog();

                if (dlg.ShowDialog() == true)
                {
                    string csFileName = dlg.FileName;

                    m_cLstBoxAllegati.Items.Add(csFileName);
                }                
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
        }

        private void m_cBtnRemoveAllegato_Click(object sender, RoutedEventArgs e)
        {
            // Removes only the selected path; with nothing selected it shows an alert instead.
            if (m_cLstBoxAllegati.SelectedItem == null)
                MessageBoxCst.ShowAlert("Mail Sender", "Allegato non selezionato", "Selezionare una riga valida");
            else
                m_cLstBoxAllegati.Items.Remove(m_cLstBoxAllegati.SelectedItem);
        }

        private void m_cBtnSendEmail_Click(object sender, RoutedEventArgs e)
        {
            OnBtnSendEmail();
        }

        /// <summary>
        /// Builds the HTML body and one CMSEmailData per recipient, then inserts them into the
        /// database. Every early exit returns SUCCESS except the two missing-data cases on the
        /// manual tab, which return INVALID_PARAMETER.
        /// </summary>
        private Status.eStato OnBtnSendEmail()
        {
            try
            {
                // A missing subject or body stops the send after an alert.
                if (string.IsNullOrEmpty(m_cTxtSubject.Text))
                {
                    MessageBoxCst.ShowAlert("Mail Sender", "Oggetto email mancante", "Per continuare è necessario inserire l'oggetto dell'email");
                    m_cTxtSubject.Focus();
                    return Status.eStato.SUCCESS;
                }

                FontFamily fontFamily = m_cRichTextEmail.FontFamily;
                String csSource = string.Empty;
                String csHtml = m_cRichTextEmail.ContentHtml;

                CMSAzienda cAzienda;
                List<CMSDestinatari> cDestList;
                List<CMSEmailData> cEmailList;
                string csAllegati;
                string csSubject;
                bool bOkInserimento;

                if (string.IsNullOrEmpty(csHtml))
                {
                    MessageBoxCst.ShowAlert("Mail Sender", "Testo email mancante", "Per continuare è necessario inserire il testo dell'email");
                    return Status.eStato.SUCCESS;
                }

                // Recovers the font face from the first FONT tag in the editor HTML. The cut
                // starts 11 characters past the match, the length of "<FONT face=", and keeps text
                // up to the next ">". For <FONT face=Arial>Hi</FONT> the result is Arial; without
                // such a tag the editor's FontFamily.Source is used.
                if (csHtml.Contains("<FONT face="))
                {
                    int iIndex = csHtml.IndexOf("<FONT face=");
                    csSource = csHtml.Substring(iIndex + 11, csHtml.Length - (iIndex + 11) - 1);
                    iIndex = csSource.IndexOf(">");
                    csSource = csSource.Substring(0, iIndex);
                }
                else
                    csSource = fontFamily.Source;

                cAzienda = App.CDocument.CAziendaCorrente;
                // The as cast yields null if ItemsSource is not a List<CMSDestinatari>.
                cDestList = m_cClientiGrid.ItemsSource as List<CMSDestinatari>;
                cEmailList = new List<CMSEmailData>();
                csAllegati = string.Empty;

                // Each path is followed by a semicolon, so a.pdf and b.pdf give "a.pdf;b.pdf;" and
                // an empty list gives an empty string. Every email gets the same string.
                foreach (var item in m_cLstBoxAllegati.Items)
                {
                    csAllegati += item.ToString();
                    csAllegati += ";";

                }

                csSubject = m_cTxtSubject.Text;

                bOkInserimento = false;

                // Tab 0 sends to the checked grid rows and tab 1 to the single address typed in
                // m_cTxtNewEmail. With any other tab selected nothing is inserted and no message
                // is shown.
                if (m_cTabControl.SelectedIndex == 0)
                {
                    foreach (CMSDestinatari d in cDestList)
                    {
                        if (d.BIsSelezionato)
                        {
                            // The editor HTML is wrapped per recipient in a full document: the
                            // body tag carries the chosen colors and the FONT tag the font found
                            // above. The @csNome# placeholder is then replaced with the row's
                            // display name, so "Dear @csNome#" becomes "Dear X" for a row whose
                            // CsDisplayName is X.
                            string csBody = m_cRichTextEmail.ContentHtml;

                            csBody = "<!DOCTYPE html><html><body bgcolor=\"" + CMSUtils.ConvertToColor(m_csBackground) + "\" text=\"" + CMSUtils.ConvertToColor(m_csForeground) + "\"><FONT face=\"" + csSource + "\">" + csBody;
                            csBody += "</font></body></html>";

                            string csHTMLText = csBody.Replace("@csNome#", d.CsDisplayName);

                            CMSEmailData cEmail = new CMSEmailData();
                            cEmail.CsAllegato = csAllegati;
                            cEmail.CsCodAzienda = cAzienda.CsId;
                            cEmail.CsCodCliente = d.CsId;
                            cEmail.CsDescrCliente = d.CsDescr;
                            cEmail.CsIndEmail = d.CsAddress;

                            // ValidateHtmlBody runs after the placeholder replacement, so it also
                            // sees the substituted name.
                            CMSUtils.ValidateHtmlBody(ref csHTMLText);

                            cEmail.CsTesto = csHTMLText;
                            // Every email built here gets type "m".
                            cEmail.CsTipoEmail = "m";
                            cEmail.CsSubject = csSubject;

                            cEmailList.Add(cEmail);
                        }

                    }

                    // Counting after the loop means an all-unchecked grid gets an alert before any
                    // connection is opened.
                    if (cEmailList.Count == 0)
                    {
                        MessageBoxCst.ShowAlert("Mail Sender", "Invio email non effettuato", "Selezionare almeno un destinatario!");
                        return Status.eStato.SUCCESS;
                    }

                    Int32 iNumInserimenti = 0;
                    Int32 iNumErrori = 0;
                    // A fresh connection is opened for the insert. The insert call reports the
                    // counts of inserted and failed rows through its ref arguments.
                    CMSPrimoDbMngr cPrimoDbWorker = new CMSPrimoDbMngr();
                    bool bOpened = cPrimoDbWorker.OpenConnection();
                    if (!bOpened)
                    {
                        System.Windows.MessageBox.Show("Impossibile aprire la connessione al db di primo");
                        return Status.eStato.SUCCESS;
                    }

                    // The insert counts as successful only if the call returns true and no row
                    // failed. Here any DB type other than "0" takes the _SQL path.
                    if (App.CDocument.CsDBType == "0")
                        bOkInserimento = cPrimoDbWorker.InsertEmail(cEmailList, ref iNumErrori, ref iNumInserimenti) && iNumErrori == 0;
                    else
                        bOkInserimento = cPrimoDbWorker.InsertEmail_SQL(cEmailList, ref iNumErrori, ref iNumInserimenti) && iNumErrori == 0;
                }
                else if (m_cTabControl.SelectedIndex == 1)
                {
                    // The alias and the address are both required; the alias also replaces
                    // @csNome# in the body.
                    string csEmail = m_cTxtNewEmail.Text;

                    if(string.IsNullOrEmpty(m_cTxtAlias.Text))
                    {
                        MessageBoxCst.ShowDlg("Mail Sender", "Dati mancanti", "Inserire il nome del destinatario", string.Empty, string.Empty);
                        m_cTxtAlias.Focus();
                        return Status.eStato.INVALID_PARAMETER;
                    }

                    if (string.IsNullOrEmpty(m_cTxtNewEmail.Text))
                    {
                        MessageBoxCst.ShowDlg("Mail Sender", "Dati mancanti", "Inserire l'indirizzo email del destinatario", string.Empty, string.Empty);
                        m_cTxtNewEmail.Focus();
                        return Status.eStato.INVALID_PARAMETER;
                    }

                    string csBody = m_cRichTextEmail.ContentHtml;

                    csBody = "<!DOCTYPE html><html><body bgcolor=\"" + CMSUtils.ConvertToColor(m_csBackground) + "\" text=\"" + CMSUtils.ConvertToColor(m_csForeground) + "\"><FONT face=\"" + csSource + "\">" + csBody;
                    csBody += "</font></body></html>";


                    string csHTMLText = csBody.Replace("@csNome#", m_cTxtAlias.Text);

                    CMSEmailData cEmail = new CMSEmailData();
                    cEmail.CsAllegato = csAllegati;
                    cEmail.CsCodAzienda = cAzienda.CsId;
                    // A manual recipient has no client code, so one is derived from the current
                    // time. ToOADate returns days as a double and the int cast keeps whole days,
                    // so every manual recipient sent on the same day gets the same code.
                    cEmail.CsCodCliente = ((int)DateTime.Now.ToOADate()).ToString();
                    cEmail.CsDescrCliente = m_cTxtAlias.Text;
                    cEmail.CsIndEmail = csEmail;

                    CMSUtils.ValidateHtmlBody(ref csHTMLText);

                    cEmail.CsTesto = csHTMLText;
                    cEmail.CsTipoEmail = "m";
                    cEmail.CsSubject = csSubject;
                    cEmailList.Add(cEmail);

                    if (cEmailList.Count == 0)
                    {
                        MessageBoxCst.ShowAlert("Mail Sender", "Invio email non effettuato", "Selezionare almeno un destinatario!");
                        return Status.eStato.SUCCESS;
                    }

                    Int32 iNumInserimenti = 0;
                    Int32 iNumErrori = 0;
                    CMSPrimoDbMngr cPrimoDbWorker = new CMSPrimoDbMngr();
                    bool bOpened = cPrimoDbWorker.OpenConnection();
                    if (!bOpened)
                    {
                        System.Windows.MessageBox.Show("Impossibile aprire la connessione al db di primo");
                        return Status.eStato.SUCCESS;
                    }

                    if (App.CDocument.CsDBType == "0")
                        bOkInserimento = cPrimoDbWorker.InsertEmail(cEmailList, ref iNumErrori, ref iNumInserimenti) && iNumErrori == 0;
                    else
                        bOkInserimento = cPrimoDbWorker.InsertEmail_SQL(cEmailList, ref iNumErrori, ref iNumInserimenti) && iNumErrori == 0;
                }


                // Only full success shows a message; a failed or partial insert ends silently.
                if (bOkInserimento)
                    MessageBoxCst.ShowAlert("Mail Sender", "Invio email effettuato", "Le email sono state inviate con successo al sistema!");

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }            

            return Status.eStato.SUCCESS;
        }

        private void m_cBtnAddNameVariable_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (m_cRichTextEmail.Document == null)
                    return;

                m_cRichTextEmail.Document.InsertHTML("@csNome#");
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Runs the connection test and turns its status into an alert.
        /// INVALID_AZIENDA_CORRENTE_EMAIL_PARAMETERS gets its own text; any other non-success
        /// status is shown by its enum name.
        /// </summary>
        private void m_btnCheckSend_Click(object sender, RoutedEventArgs e)
        {
            Status.eStato eStat = Status.eStato.SUCCESS;
            
            eStat = OnBtnCheckSend();
            if (Status.eStato.INVALID_AZIENDA_CORRENTE_EMAIL_PARAMETERS == eStat)
            {
                MessageBoxCst.ShowAlert("Mail Sender", "Impossibile inviare email", "Non è stato possibile inviare le email. Motivo: I parametri di connessione non sono corretti");
            }
            else if (eStat != Status.eStato.SUCCESS && eStat != Status.eStato.INVALID_AZIENDA_CORRENTE_EMAIL_PARAMETERS)
            {
                MessageBoxCst.ShowAlert("Mail Sender", "Impossibile inviare email", "Non è stato possibile inviare le email. Motivo:" + eStat);
            }
        }

        /// <summary>
        /// Tests the company's email settings by sending a message from the company address to
        /// itself through its SMTP host and port. Returns SUCCESS only when CPTSendMail reports
        /// success.
        /// </summary>
        private Status.eStato OnBtnCheckSend()
        {
            try
            {
                CMSAzienda cAzienda = App.CDocument.CAziendaCorrente;
                if(cAzienda == null)
                    return Status.eStato.INVALID_AZIENDA_CORRENTE;

                // Without usable email parameters no send is attempted.
                if(!cAzienda.CanSendEmail())
                    return Status.eStato.INVALID_AZIENDA_CORRENTE_EMAIL_PARAMETERS;

                CMSPrimoDbMngr cPrimoDbMngr = new CMSPrimoDbMngr();
                string csidObj = null;
                Status.eStato eStat = CPTSendMail.SendEmailMarketing("I parametri di connessione al servizio email sono configurati correttamente. Primo sarà in grado di inviare le comunicazioni via email.",
                                                cAzienda.CsIndEmail,
                                                "Primo",
                                                cAzienda.CsIndEmail,
                                                "Primo: Test parametri email",
                                                string.Empty,
                                                string.Empty,
                                                cAzienda.CsSmtp,
                                                cAzienda.CsPorta,
                                                string.Empty,
                                                out csidObj);

                // Any failing status from the sender is reported as EX_SEND_EMAIL.
                if (eStat != Status.eStato.SUCCESS)
                {
                    return Status.eStato.EX_SEND_EMAIL;
                }
                else
                {
                    MessageBoxCst.ShowAlert("Mail Sender", "Test parametri di invio email ok", "Il test dell'invio delle email è avvenuto con successo! Riceverai a breve una email di conferma dell'operazione");
                }

            }
            catch (Exception ex)
            {
                // Exceptions are not rethrown here. They are logged, shown with their message and
                // turned into SENDING_EMAIL_NOT_ALLOWED, which the click handler then reports as
                // well.
                PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowAlert("Mail Sender", "Impossibile inviare email", "Non è stato possibile inviare le email. Motivo:" + ex.Message);
                return Status.eStato.SENDING_EMAIL_NOT_ALLOWED;
            }

            return Status.eStato.SUCCESS;
        }
        /// <summary>
        /// Keeps m_csBackground and the editor background in step with the picker. While the editor
        /// has no Document, neither is updated.
        /// </summary>
        private void m_cClPBackground_SelectedColorChanged(object sender, RoutedPropertyChangedEventArgs<System.Windows.Media.Color> e)
        {
            if (m_cRichTextEmail.Document != null)
            {
                m_csBackground = m_cClPBackground.SelectedColor.ToString();
                m_cRichTextEmail.Document.BackColor = m_cClPBackground.SelectedColor;
            }
        }

        /// <summary>
        /// Same as the background handler, for m_csForeground and the editor text color.
        /// </summary>
        private void m_cClPForeground_SelectedColorChanged(object sender, RoutedPropertyChangedEventArgs<System.Windows.Media.Color> e)
        {
            if (m_cRichTextEmail.Document != null)
            {
                m_csForeground = m_cClPForeground.SelectedColor.ToString();
                m_cRichTextEmail.Document.ForeColor = m_cClPForeground.SelectedColor;
            }
        }

        /// <summary>
        /// Reloads the grid with the chosen filter. The label shows the filter's id only when the
        /// dialog returns one, but LoadClienti runs either way, with null if none.
        /// </summary>
        private void m_cBtnSelezionaFiltro_Click(object sender, RoutedEventArgs e)
        {
            CMSSetFilterDlg cSetFilter = new CMSSetFilterDlg();
            cSetFilter.ShowDialog();

            if (!cSetFilter.DialogResult.Value)
                return;

            CMSFilter cFilter = cSetFilter.CurrentFilter;
            if (cFilter != null)
                this.m_cCurrentFilter.Content = cFilter.CsId;

            LoadClienti(cFilter);
            // The grid now holds a rebuilt list, so the select-all state is applied again.
            OnCheckAll();

        }

        private void m_cBtnExit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void m_cChkAll_Checked(object sender, RoutedEventArgs e)
        {
            OnCheckAll();
        }

        private void m_cChkAll_Unchecked(object sender, RoutedEventArgs e)
        {
            OnCheckAll();
        }

        /// <summary>
        /// Sets every loaded row's BIsSelezionato to the select-all checkbox state. Items.Refresh
        /// makes the grid re-read the rows so their checkboxes show the new values.
        /// </summary>
        private void OnCheckAll()
        {
            try
            {
                bool bOk = m_cChkAll.IsChecked.Value;
                foreach (CMSDestinatari d in m_cClientiGrid.ItemsSource)
                {
                    d.BIsSelezionato = bOk;
                }

                m_cClientiGrid.Items.Refresh();
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Saves the editor content as a new template under a name taken from the dialog; an empty
        /// name means cancel.
        /// </summary>
        private void m_cBtnSaveTemplateAs_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                CMSSalvaTemplateDlg cSalvaTempDlg = new CMSSalvaTemplateDlg();
                cSalvaTempDlg.ShowDialog();
                string csTemplateName = cSalvaTempDlg.CsNome;
                if (string.IsNullOrEmpty(csTemplateName))
                    return;

                CMSDbTemplateMngr cTemplateMngr = new CMSDbTemplateMngr(App.CDocument.CsDBType);
                string csHtmlBody = m_cRichTextEmail.ContentHtml;
                string csbackground = m_cClPBackground.SelectedColor.ToString();
                string csForeground = m_cClPForeground.SelectedColor.ToString();
                // Colors come from the pickers and are appended as a suffix. Black text on white
                // gives "<html...>|background;#FFFFFFFF;foreground;#FF000000", which the load path
                // splits back through CMSEmailTemplateWrap.
                string csEndHtmlBody = "|background;" + csbackground + ";foreground;" + csForeground;

                string tosaveTemplate = csHtmlBody + csEndHtmlBody;

                CMSEmailTemplate cTemplate = null;
                if (App.CDocument.CsDBType == "0")
                {
                    cTemplateMngr.InsertTemplate(csTemplateName, tosaveTemplate, ref cTemplate);
                }
                else
                {
                    cTemplateMngr.InsertTemplate_SQL(csTemplateName, tosaveTemplate, ref cTemplate);
                }

                // The inserted template, as returned through the ref argument, becomes the one
                // later updates overwrite.
                CurrentTemplate = cTemplate;

            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Overwrites the current template in place, keeping its id and name and storing the same
        /// content-plus-color text Save As builds. A failed update returns silently; with no
        /// current template it behaves as Save As.
        /// </summary>
        private void m_cBtnSaveUpdate_Click(object sender, RoutedEventArgs e)
        {
            if (CurrentTemplate != null)
            {
                CMSDbTemplateMngr cTemplateMngr = new CMSDbTemplateMngr(App.CDocument.CsDBType);
                string csHtmlBody = m_cRichTextEmail.ContentHtml;
                string csbackground = m_cClPBackground.SelectedColor.ToString();
                string csForeground = m_cClPForeground.SelectedColor.ToString();
                string csEndHtmlBody = "|background;" + csbackground + ";foreground;" + csForeground;

                string tosaveTemplate = csHtmlBody + csEndHtmlBody;
                if(App.CDocument.CsDBType == "0")
                {
                    bool bok = cTemplateMngr.UpdateTemplateById(CurrentTemplate.NId, CurrentTemplate.CsName, tosaveTemplate);
                    if (!bok)
                        return;
                }
                else
                {
                    bool bok = cTemplateMngr.UpdateTemplateById_SQL(CurrentTemplate.NId, CurrentTemplate.CsName, tosaveTemplate);
                    if (!bok)
                        return;
                }
            }
            else
                m_cBtnSaveTemplateAs_Click(null, null);
        }

        /// <summary>
        /// Per-row checkbox in the grid. Its DataContext is the bound CMSDestinatari row, whose
        /// flag is updated before the selected count is recomputed.
        /// </summary>
        private void CheckBox_Checked(object sender, RoutedEventArgs e)
        {
            CMSDestinatari lineData = (sender as System.Windows.Controls.CheckBox).DataContext as CMSDestinatari;
            lineData.BIsSelezionato = true;
            RefreshCount();
        }

        private void CheckBox_Unchecked(object sender, RoutedEventArgs e)
        {
            CMSDestinatari lineData = (sender as System.Windows.Controls.CheckBox).DataContext as CMSDestinatari;
            lineData.BIsSelezionato = false;
            RefreshCount();
        }

        /// <summary>
        /// Counts the checked rows across the whole ItemsSource and shows the number in
        /// m_cLblCount. The count is rebuilt from scratch on each toggle.
        /// </summary>
        private void RefreshCount()
        {
            try
            {
                int iCount = 0;
                foreach (CMSDestinatari currentObj in m_cClientiGrid.ItemsSource)
                {
                    if(currentObj.BIsSelezionato)
                        iCount++;
                }
                m_cLblCount.Content = iCount;
            }
            catch (Exception ex)
            {
                PTLogSupp.WriteLogException(ex);
                throw ex;
            }
        }
    }
}
