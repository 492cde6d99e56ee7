using System;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Media;

namespace CBCustomCtrl
{
    /// <summary>
    /// Supporto per la visualizzazione della barra di avanzamento
    /// </summary>
    public class CBProgressBarSupp : ProgressBar
    {
        /// <summary>
        /// The window is created anew on every ShowProgressBar call and exposed through CWindow, so
        /// the caller owns closing it.
        /// </summary>
        private Window m_cWindow;
        private ProgressBar m_cProgressBar;
        private CBBaseLabel m_csLabelAvanzamento;

        //--------------------------------------------------------------
        // Proprieta'
        //--------------------------------------------------------------

        /// <summary>
        /// Get della window che contiene il progress bar
        /// </summary>
        public Window CWindow
        {
            get { return m_cWindow; }
        }

        //--------------------------------------------------------------
        // Metodi
        //--------------------------------------------------------------
        /// <summary>
        /// Visualizza il progress bar in una window senza frame
        /// </summary>
        /// <param name="nWidth">int Larghezza</param>
        /// <param name="nHeight">int Altezza</param>
        /// <param name="dStartValue">double Posizione iniziale</param>
        /// <param name="csLabelAvanzamento">string testo della label di avanzamento</param>
        public void ShowProgressBar(int nWidth, int nHeight, double dStartValue, string csLabelAvanzamento)
        {
            // Width, height and start value are checked before anything is built, so a bad
            // argument never leaves a half-created window behind.
            if (nWidth <= 0)
                throw new Exception("Custom error: Invalid Number");

            if (nHeight <= 0)
                throw new Exception("Custom error: Invalid Number");

            if (dStartValue < 0)
                throw new Exception("Custom error: Invalid Number");

            // A null label text is rejected, while an empty string is accepted and simply shows an
            // empty label.
            if (csLabelAvanzamento == null)
                throw new Exception("Custom error: Object Required");

            try
            {
                // Creo l'istanza della Window da visualizzare
                m_cWindow = new Window();
                // A borderless window with AllowsTransparency and a transparent background shows
                // only the white grid and its gray border, not the system frame.
                m_cWindow.WindowStyle = WindowStyle.None;
                m_cWindow.Title = "Barra di avanzamento";
                m_cWindow.Name = "cProgressBarDlg";
                // The window is 150 wider and 80 taller than the bar to leave room for margins and
                // the label; for example, a 300 x 20 bar gives a 450 x 100 window.
                m_cWindow.Width = nWidth + 150;
                m_cWindow.Height = nHeight + 80;
                m_cWindow.AllowsTransparency = true;
                m_cWindow.Background = Brushes.Transparent; // Window trasparente
                m_cWindow.ShowInTaskbar = false;
                m_cWindow.WindowStartupLocation = WindowStartupLocation.CenterScreen;

                Grid win = new Grid();
                win.Background = Brushes.White;
                Border border = new Border();
                border.BorderBrush = Brushes.Gray;
                border.BorderThickness = new Thickness(2);
                // The border and the stack panel are both children of the same grid, so they
                // overlap and the border frames the whole window area.
                win.Children.Add(border);

                m_cProgressBar = new ProgressBar();
                m_cProgressBar.Name = "cPBar";
                m_cProgressBar.Width = nWidth;
                m_cProgressBar.Height = nHeight;
                m_cProgressBar.Value = dStartValue;
                m_cProgressBar.Margin = new Thickness(10, 20, 0, 13);
                StackPanel stkpnProgress = new StackPanel();
                stkpnProgress.Children.Add(m_cProgressBar);
                win.Children.Add(stkpnProgress);

                //Impostazioni label
                m_csLabelAvanzamento = new CBBaseLabel();
                m_csLabelAvanzamento.Content = csLabelAvanzamento;
                m_csLabelAvanzamento.Margin = new Thickness(10, 10, 10, 13);
                m_csLabelAvanzamento.Visibility = Visibility.Visible;
                stkpnProgress.Children.Add(m_csLabelAvanzamento);

                // Imposto il contenuto del win da visualizzare
                m_cWindow.Content = win;
                // Show is not modal, so the caller keeps running and can call UpdateProgress while
                // the window is open.
                m_cWindow.Show();
            }
            catch (Exception ex)
            {
                CBUtils.CBLogSupp.SetLogException(ex);
                // The exception is logged and then thrown again, so the caller still sees the
                // failure.
                throw ex;
            }
        }

        /// <summary>
        /// Metodo per l'aggiornamento dello stato del progress bar
        /// </summary>
        /// <param name="nTotale">int Numero di passi eseguiti dall'elaborazione</param>
        /// <param name="dValue">double Posizione corrente</param>
        public void UpdateProgress(int nTotale, double dValue)
        {
            // Istanzio un BarSupport
            CBBarSupport cBarSupp = new CBBarSupport();

            // Aggiorno il progressBar locale
            cBarSupp.UpdateProgress(m_cProgressBar, nTotale, dValue);

            // The label shows the raw dValue, not the value written to the bar; for example, step
            // 3 of 10 reads "Passo 3 di 10".
            m_csLabelAvanzamento.Content = "Passo " + dValue + " di " + nTotale.ToString();
        }
    }

    /// <summary>
    /// Classe per l'aggiornamento della BarSupport
    /// </summary>
    public class CBBarSupport : ProgressBar
    {
        // delegate verso il layout thread
        private delegate void UpdateProgressBarDelegate(DependencyProperty dp, Object value);

        /// <summary>
        /// Metodo per l'aggiornamento dello stato del progress bar
        /// </summary>
        /// <param name="cProgressBar">ProgressBar da modificare</param>
        /// <param name="nTotale">int Numero di passi eseguiti dall'elaborazione</param>
        /// <param name="dValue">double Posizione corrente</param>
        public void UpdateProgress(ProgressBar cProgressBar, int nTotale, double dValue)
        {
            // Only a null bar is rejected here; a step total of zero or less is rejected later by
            // NormalizeProgressBar.
            if (cProgressBar == null)
                throw new Exception("Custom Error: Object required");

            try
            {
                double dPassoNorm = 0;
                // The added offset is 100 divided by the total, so with a total of 4 and dValue 25
                // the bar is set to 50.
                NormalizeProgressBar(nTotale, out dPassoNorm);
                UpdateProgressBarDelegate updatePbDelegate = new UpdateProgressBarDelegate(cProgressBar.SetValue);

                // SetValue runs through the dispatcher at Background priority, and Invoke blocks
                // until it has run.
                Dispatcher.Invoke(updatePbDelegate, System.Windows.Threading.DispatcherPriority.Background, new object[] { RangeBase.ValueProperty, dValue + dPassoNorm });
            }
            catch (Exception ex)
            {
                CBUtils.CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Metodo per la normalizzazione del cProgressBar
        /// </summary>
        /// <param name="dDurataReale">Numero di passi dell'elaborazione</param>
        /// <param name="dPassoNormalizzato">Valore eseguito dall'elaborazione</param>
        private static void NormalizeProgressBar(double dDurataReale, out double dPassoNormalizzato)
        {
            dPassoNormalizzato = 0;

            // Zero or a negative total throws before the division, so the step offset is never
            // infinite or negative.
            if (dDurataReale <= 0)
                throw new Exception("Custom Error: Invalid number");

            try
            {
                // This assumes the default 0 to 100 range of ProgressBar; for example, 8 steps
                // give 12.5 per step.
                dPassoNormalizzato = 100 / dDurataReale;
            }
            catch (Exception ex)
            {
                CBUtils.CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }
    }
}
