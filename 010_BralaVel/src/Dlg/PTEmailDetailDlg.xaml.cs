/*
 * Shows the details of one CPTEmail in a read-only window. The constructor that takes an email
 * stores it and calls ShowDettagli, which copies its fields into labels, text boxes and the
 * attachment list. The two close handlers only close the window. The third button also closes it
 * and then maximizes the application's main window.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using BralaVel.Class;

namespace BralaVel.Dlg
{
    /// <summary>
    /// Logica di interazione per PTEmailDetailDlg.xaml
    /// </summary>
    public partial class PTEmailDetailDlg : Window
    {
		/// <summary>
		/// Assigned only by the constructor that takes an email; nothing else in this class reads
		/// it.
		/// </summary>
		private CPTEmail m_cEmailCorrente;
        //init
        public PTEmailDetailDlg(CPTEmail cEmail)
        {
            InitializeComponent();
			m_cEmailCorrente = cEmail;
			ShowDettagli(cEmail);
					
        }
        /// <summary>
        /// Leaves every control empty, because ShowDettagli is not called.
        /// </summary>
        public PTEmailDetailDlg()
        {
            InitializeComponent();
			
        }

        //Questo metodo mostra i dettagli dell'email nella finestra
        private void ShowDettagli(CPTEmail cEmail)
        {
            // Any exception is shown in an exception dialog, and controls filled before the
            // failure keep their values. Examples are a null field, or CsOra shorter than two
            // characters, which makes Insert throw.
            try
            {
                m_cTxtAzienda.Content = cEmail.CsCodAz;
                m_cTxtEmail.Text = cEmail.CsTo;
                m_cTxtCliente.Content = cEmail.CsCodCli;
                m_cTxtData.Content = cEmail.GetData().ToShortDateString();
                string g = cEmail.CsOra;
                // Puts a colon after the first two characters, so "1430" becomes "14:30".
                string h = g.Insert(2, ":");
                m_cTxtOra.Content = h;
                m_cTxtOggettoEmail.Content = cEmail.CsOggetto;
                m_cTxtTestoEmail.Text = cEmail.CsBody;

                // If the status is none of these three values, the status label keeps its XAML
                // content.
                if (cEmail.Inviato == CPTEmail.eStatus.kInviato)
                    m_cTxtStato.Content = "Inviata";                    
                else if (cEmail.Inviato == CPTEmail.eStatus.kInAttesa)
                    m_cTxtStato.Content = "Non Inviata";
                else if (cEmail.Inviato == CPTEmail.eStatus.kFallito)
                    m_cTxtStato.Content = "Fallita";
                

                m_cTxtTipoEmail.Content = cEmail.CsTypeEmail;

                string stringaAllegati = cEmail.CsAllegato;                                    //aggiorno la visulaizzazione dei file allegati
				string[] arrAllegati;
				// Split keeps empty entries and the list is not cleared first. So "a.pdf;b.pdf;"
				// adds three items, the last one empty, and an empty string adds one empty item.
				arrAllegati = stringaAllegati.Split(';');
                foreach (string allegato in arrAllegati)
                {
                    m_cLstBAllegati.Items.Add(allegato);
                }

            }
            catch (Exception e)
            {
                BralaVel.CustomControl.MessageBoxCst.ShowDlgException("BralaVel", e);
            }
        }

        #region button

        private void m_cBtnChiudi_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void m_BtnChiudi_MouseDown(object sender, MouseButtonEventArgs e)
        {
            this.Close();
        }

        private void m_cBtnGoToBralaVel_Click(object sender, RoutedEventArgs e)
        {
            // The dialog is closed before the main window reached through App.g_cDoc is maximized.
            this.Close();
            App.g_cDoc.CMainWindow.WindowState = WindowState.Maximized;
        }

        #endregion


        
    }
}
