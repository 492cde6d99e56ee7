/*
 * WPF dialog showing one SMS send record: the constructor taking a record fills the labels once
 * via ShowDettagli and keeps the record, so clicking the details text can open a modal recipients
 * dialog. Close handlers just close the window; the go-to button also maximizes the main window.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using BralaVel.Class;

namespace BralaVel.Dlg
{
    /// <summary>
    /// Interaction logic for PTSmsDetailDlg.xaml
    /// </summary>
    public partial class PTSmsDetailDlg : Window
    {
        /// <summary>
        /// Set only by the constructor that takes a record, then passed to the recipients dialog.
        /// </summary>
        CPTInvii m_cInvioCorrente;
        public PTSmsDetailDlg(CPTInvii cInvii)
        {
            InitializeComponent();
            m_cInvioCorrente = cInvii;
            ShowDettagli(cInvii);
        }
        public PTSmsDetailDlg()
        {
            InitializeComponent();

        }
        void ShowDettagli(CPTInvii cInvio)
        {
            try
            {
                m_cTxtAzienda.Content = cInvio.CsNomeAzienda;
                m_cTxtCellulare.Content = cInvio.CsCellSmall;
                // Two or more recipients show a fixed label instead of the client description.
                if (cInvio.NCountDestinatari > 1)
                    m_cTxtCliente.Content = "Dest.Multipli";
                else
                    m_cTxtCliente.Content = cInvio.CsDescCli;
                DateTime time = cInvio.GetData();
                m_cTxtData.Content = time.ToShortDateString();
                m_cTxtIdSms.Content = cInvio.CsIdSMS;
                // The fixed sent message appears only when the scheduled date is past and the sent
                // flag is true; otherwise the log message is shown if a log exists, else the box
                // is left unchanged.
                if (cInvio.CData < DateTime.Now && cInvio.BInviato)
                    m_cTxtLog.Text = "Messaggio inviato";
                else
                {
                    if (cInvio.CLog != null)
                        m_cTxtLog.Text = cInvio.CLog.CsMsg;
                }
                m_cTxtNumeroDest.Content = cInvio.NCountDestinatari;
                m_cTxtOra.Content = cInvio.CsOraInvio;
                m_cTxtStato.Content = cInvio.EStatoInvio;
                m_cTxtTentativi.Content = cInvio.NTentativi;
                m_cTxtTesto.Text = cInvio.CsTesto;
                m_cTxtTipoSms.Content = cInvio.ETipologia; 

            }
            catch (Exception excp)
            {

                throw excp;
            }
        }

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
            this.Close();
            // Runs after Close, so maximizing happens once this dialog is gone.
            App.g_cDoc.CMainWindow.WindowState = WindowState.Maximized;
        }

        private void m_cTxBDettagli_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // ShowDialog blocks until the recipients dialog closes.
            PTSmsDestinatariDetailDlg dlg = new PTSmsDestinatariDetailDlg(m_cInvioCorrente);
            dlg.ShowDialog();
        }
    }
}
