/*
 * Shows a summary window for an SMS sending run. The constructor stores the detail object, and
 * when the window's Loaded event fires, ShowDettagli copies the start and end times, the message
 * counters and the list of failed sends into the labels and the grid. The close buttons only close
 * the window, while the return button also brings the main window back into view.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using SMStrend;
using System.Diagnostics;
using BralaVel.Class;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Controls.Primitives;
namespace BralaVel.Dlg
{
	/// <summary>
	/// Summario notifica delle operazioni inerenti le pratiche 
	/// </summary>
	public partial class PTBalloonDetailDlg : Window
	{

		private BralaVel.Class.CPTBalloonDetail m_cBallDetail = null;

		#region COSTRUTTORI

		public PTBalloonDetailDlg(BralaVel.Class.CPTBalloonDetail cBallDetail)
		{
			InitializeComponent();

			// A null detail is refused at construction, so m_cBallDetail is always set by the time
			// the window loads.
			Debug.Assert(cBallDetail != null);
			if (cBallDetail == null)
				throw new Exception("Custom error:" +BralaVel.Status.eStato.OBJ_REQUIRED);
			m_cBallDetail = cBallDetail;
		}

        private void ShowDettagli()
        {
            try
            {
                if (m_cBallDetail != null)
                {

                    // Only the time of day is shown, so a run that crosses midnight displays no
                    // date.
                    m_cLblDataFine.Content = m_cBallDetail.CDataFine.ToShortTimeString();
                    m_cLblDataInizio.Content = m_cBallDetail.CDataInizio.ToShortTimeString();

                    m_cLblNroMessDaProcessare.Content = m_cBallDetail.NNumeroMessaggiDaProcessare;
                    m_cLblNroMessFalliti.Content = m_cBallDetail.NNumeroMessaggiFalliti;
                    m_cLblNroMessInviati.Content = m_cBallDetail.NNumeroMessaggiInviati;
                    m_cLblNroMessProcessati.Content = m_cBallDetail.NNumeroMessaggiProcessati;

                    // The grid is bound directly to the collection of failed sends held by the
                    // detail object.
                    m_cSmsGrid.ItemsSource = m_cBallDetail.CInviiFalliti;


                }

            }
            catch (Exception e)
            {
                
                throw e;
            }



        }

        private void m_cBtnChiudi_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

		private void m_BtnChiudi_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
		{
			Close();
		}

		private void Window_Loaded(object sender, RoutedEventArgs e)
		{
			OnLoad();
		}

		private void OnLoad()
		{
			ShowDettagli();
		}

		private void m_cBtnGoToBralaVel_Click(object sender, RoutedEventArgs e)
		{
			TornaABralaVel();
		}
		private void TornaABralaVel()
		{
			// The dialog is closed first, then the main window kept on the global document is
			// shown again.
			this.Close();
			App.g_cDoc.CMainWindow.Show();
		}
		#endregion COSTRUTTORI
	}
}
