using System;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Media;

namespace CBCustomCtrl
{
    /// <summary>
    /// Classe di supporto per la gestione del popup di informazione
    /// </summary>
    public class CBPopUpSupp
    {
        /// <summary>
        /// Window (senza le barre) che contiene il Popup
        /// </summary>
        private static Window m_WincPopUp;
        /// <summary>
        /// Popup da visualizzare
        /// </summary>
        private static CBPopUp m_cMyPopUp;

        /// <summary>
        /// Metodo per visualizzare il popup di informazione
        /// </summary>
        /// <param name="cCtr">Controllo che lo ha invocato</param>
        /// <param name="nWidth">Larghezza del popup</param>
        /// <param name="nHeight">Altezza del popup</param>
        /// <param name="csHeader">Testata del popup</param>
        /// <param name="csMess">Messaggio del popup</param>
        public static void ShowInfoPopup(Control cCtr,
                                  int nWidth, int nHeight,
                                  string csHeader, string csMess,
                                  double dDuration, System.Windows.Media.Color cColor)
        {
            // Validazione in ingresso
            if (cCtr == null)
                throw new Exception("Custom error: Control required");

            // Each call replaces the shared static window and popup, so only the most recent popup
            // can be closed by the storyboard handler.
            try
            {
                // Assegno le proprieta' della window
                m_WincPopUp = new Window();
                m_WincPopUp.Name = "PopUp";
                m_WincPopUp.AllowsTransparency = true;
                m_WincPopUp.Background = Brushes.Transparent;
                m_WincPopUp.WindowStyle = WindowStyle.None;
                m_WincPopUp.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                m_WincPopUp.ShowInTaskbar = false;
                m_WincPopUp.Topmost = true;
                m_WincPopUp.Height = nHeight;
                m_WincPopUp.Width = nWidth;

                // Creo il popup
                m_cMyPopUp = new CBPopUp();
                // The grid of the popup is sized to the same width and height as the window that
                // holds it.
                m_cMyPopUp.m_cGridContent.Width = nWidth;
                m_cMyPopUp.m_cGridContent.Height = nHeight;
                // The storyboard duration, given in seconds, sets how long the popup stays open
                // before Completed closes it.
                m_cMyPopUp.m_cStoryBoard.Duration = new Duration(TimeSpan.FromSeconds(dDuration));
                // The handler is attached before ShowDialog, because ShowDialog blocks until the
                // window closes.
                m_cMyPopUp.m_cStoryBoard.Completed += new EventHandler(m_cStoryBoard_Completed);
                // The storyboard starts once the window shows; its end closes the window.
                m_WincPopUp.Loaded += delegate { m_cMyPopUp.m_cStoryBoard.Begin(m_cMyPopUp); };

                m_cMyPopUp.m_cLblHeader.Text = csHeader;
                m_cMyPopUp.m_cLblMessage.Text = csMess;

                // Inserisco il popup dentro il frame
                Frame cFrPopUp = new Frame();
                cFrPopUp.Content = m_cMyPopUp;

                // Inserisco il popup dentro la window
                m_WincPopUp.Content = cFrPopUp;
                // ShowDialog is modal and Topmost, so the calling validation does not continue
                // until the storyboard finishes.
                m_WincPopUp.ShowDialog();
            }
            catch (Exception ex)
            {
                // Unlike the other helpers, this method rethrows without logging.
                throw ex;
            }
        }

        /// <summary>
        /// Evento che gestisce la chiusura della window del popup
        /// all'evento CompletedStoryBoard del popup
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private static void m_cStoryBoard_Completed(object sender, EventArgs e)
        {
            // The static field is closed, so this always acts on the window from the latest
            // ShowInfoPopup call.
            m_WincPopUp.Close();
        }
    }
}
