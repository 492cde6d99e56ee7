using TelmeRen.Properties;
using TelmeRen.Resources.UI.Controls.VM;
using System;
using System.Windows;
using System.Windows.Forms;

namespace TelmeRen.Utils.Controls
{
    /// <summary>
    /// Class delegata a rendere possibile il passaggio da finestra a System tray.
    /// </summary>
    public class MinimizeToTray
    {
        private Window _window;
        private NotifyIcon _notifyIcon;
        private bool _balloonShown;

        /// <summary>
        /// Istanzia un nuovo oggetto di tipo NotifyIcon.
        /// </summary>
        /// <param name="window">Finestra principale da minimizzare in tray.</param>
		public MinimizeToTray(Window window)
        {
            // The instance keeps a handler on the window, so it lives as long as the window does.
            _window = window;
            _window.StateChanged += HandleStateChanged;

            // Always true in the constructor, since the field starts out null.
            if (_notifyIcon == null)
            {
                _notifyIcon = new NotifyIcon();

                var icon = Properties.Resources.Primo;
                _notifyIcon.Icon = icon;
                _notifyIcon.MouseClick += HandleNotifyIconOrBalloonClicked;
                _notifyIcon.BalloonTipClicked += HandleNotifyIconOrBalloonClicked;
                _notifyIcon.Text = "TelmeRen è in esecuzione.";

                var contextMenu = new ContextMenu();
                // Restoring the state raises StateChanged, which hides the tray icon and shows the
                // taskbar button again.
                contextMenu.MenuItems.Add("Visualizza", (s, e) => window.WindowState = WindowState.Normal);
                contextMenu.MenuItems.Add("Esci", (s, e) => System.Windows.Application.Current.Shutdown());

                _notifyIcon.ContextMenu = contextMenu;
            }
        }

        /// <summary>
        /// Effettua il minimizzare verso tray.
        /// </summary>
        /// <remarks>
        /// Quando la finestra viene minimizzata viene nascosta dalla barra delle applicazioni e mostrata l'icona in tray. Alla prima minimizzazione viene mostrato un Baloon.
        /// </remarks>
		private void HandleStateChanged(object sender, EventArgs e)
        {
            var minimized = _window.WindowState == WindowState.Minimized;
            // Taskbar button and tray icon are toggled together so exactly one of them is visible.
            _window.ShowInTaskbar = !minimized;
            _notifyIcon.Visible = minimized;

            // The reminder balloon appears only on the first minimize of this instance.
            if (minimized && !_balloonShown)
            {
                var body = "TelmeRen è ancora in esecuzione.";
                _notifyIcon.ShowBalloonTip(1000, null, body, ToolTipIcon.None);
                _balloonShown = true;
            }
        }

        private void HandleNotifyIconOrBalloonClicked(object sender, EventArgs e)
        {
            // Restoring from the icon or the balloon hides the icon explicitly as well.
            _window.WindowState = WindowState.Normal;
            _notifyIcon.Visible = false;
        }

        /// <summary>
        /// Mostra la notifica di un testo all'utente.
        /// </summary>
        /// <remarks>
        /// Viene utilizzato per mostrare all'utente notifiche di testo attraverso elementi Baloon.
        /// </remarks>
        /// <param name="body">Testo del messaggio.</param>
        /// <param name="title">Titolo del messaggio.</param>
		public void DisplayBalloon(string body, string title = null)
        {
            // Null or empty titles become "Info".
            title = string.IsNullOrEmpty(title) ? "Info" : title;
            if (ViewModelClass.Instance.PopupEnabled)
            {
                // The icon is made visible first because a hidden NotifyIcon cannot show a
                // balloon; it stays visible after the balloon closes.
                _notifyIcon.Visible = true;
                _notifyIcon.ShowBalloonTip(1000, title, body, ToolTipIcon.None);
            }

        }

        public void SetTrayTitle(string text)
        {
            // NotifyIcon tooltip text is limited to 63 characters and throws above that.
            _notifyIcon.Text = text;
        }
    }

}
