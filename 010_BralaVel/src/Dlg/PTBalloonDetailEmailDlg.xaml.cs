/*
 * Shows the email counterpart of the SMS summary. The constructor keeps the email detail object,
 * and the Loaded event fills the time labels, the four email counters and the grid of failed
 * emails, and sets an error caption. The caption gets an extra hint about SMTP configuration when
 * the current company reports that it cannot send email.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using SMStrend;
using System.Diagnostics;
using BralaVel.Class;
using System.Windows.Controls;

namespace BralaVel.Dlg
{
	/// <summary>
	/// Summario notifica delle operazioni inerenti le pratiche 
	/// </summary>
	public partial class PTBalloonDetailEmailDlg : Window
	{

		private BralaVel.Class.CPTBalloonEmailDetail m_cBallDetail = null;

		#region COSTRUTTORI

		public PTBalloonDetailEmailDlg(BralaVel.Class.CPTBalloonEmailDetail cBallDetail)
		{
			InitializeComponent();

			// Null is refused at construction, so the detail is always set once the window loads.
			Debug.Assert(cBallDetail != null);
			if (cBallDetail == null)
				throw new Exception("Custom error:" + BralaVel.Status.eStato.OBJ_REQUIRED);
			m_cBallDetail = cBallDetail;
		}

		private void ShowDettagli()
		{
			try
			{
				if (m_cBallDetail != null)
				{

					m_cLblDataFine.Content = m_cBallDetail.CDataFine.ToShortTimeString();
					m_cLblDataInizio.Content = m_cBallDetail.CDataInizio.ToShortTimeString();

					m_cLblNroEmailDaProcessare.Content = m_cBallDetail.NNumeroEmailDaProcessare;
					m_cLblNroEmailFallite.Content = m_cBallDetail.NNumeroEmailFalliti;
					m_cLblNroEmailInviate.Content = m_cBallDetail.NNumeroEmailInviati;
					m_cLblNroEmailProcessate.Content = m_cBallDetail.NNumeroEmailProcessati;
					// The base caption is set on every load, whatever the failure counts are.
					m_lblError.Content = "BralaVel ha riscontrato errori nell'invio delle seguenti email";
					BralaVel.Class.CPTAzienda cAzienda = App.g_cDoc.CAziendaCorrente;
					// The SMTP hint is appended only when CanSendEmail on the current company
					// returns false.
					if (!cAzienda.CanSendEmail())
						m_lblError.Content += " : Verificare la configurazione del servizio smtp";
					m_cEmailGrid.ItemsSource = m_cBallDetail.CEmailFallite;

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
			// Closing comes first, then the main window kept on the global document is shown.
			this.Close();
			App.g_cDoc.CMainWindow.Show();
		}
		#endregion COSTRUTTORI
	}
}
