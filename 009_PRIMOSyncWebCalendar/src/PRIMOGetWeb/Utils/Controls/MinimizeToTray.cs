using System;
using System.Drawing;
using System.Windows.Forms;
using PRIMOGetWeb.Properties;

namespace PRIMOGetWeb.Utils.Controls
{
    /// <summary>
    /// Hooks the window's Resize event to switch between a taskbar entry and this instance's own
    /// tray icon.
    /// </summary>
    public class MinimizeToTray
    {
        private System.Windows.Forms.Form _window;
        private NotifyIcon _notifyIcon;
        private bool _balloonShown;

        /// <summary>
        /// Class constructor that minimizes the specified window to the system tray instead of the task bar.
        /// </summary>
        /// <param name="window">Window to minimize to the system tray.</param>
        public MinimizeToTray(System.Windows.Forms.Form window)
        {
            _window = window;
            _window.Resize += HandleStateChanged;
            if (_notifyIcon == null)
            {
                _notifyIcon = new NotifyIcon();
                var baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
                var Icon = Resources.p64___48___32__16;
                _notifyIcon.Icon = Icon;
                _notifyIcon.MouseClick += HandleNotifyIconOrBalloonClicked;
                _notifyIcon.BalloonTipClicked += HandleNotifyIconOrBalloonClicked;

                _notifyIcon.Text = "PRIMO-GetWeb è in esecuzione.";

                ContextMenu contextMenu = new ContextMenu();
                // Restoring the window raises Resize, whose handler brings back the taskbar entry
                // and hides the icon.
                contextMenu.MenuItems.Add("Visualizza", (s, e) => window.WindowState = FormWindowState.Normal);
                // Ends the process at once, without raising the form's closing events.
                contextMenu.MenuItems.Add("Esci", (s, e) => System.Environment.Exit(0));
                _notifyIcon.ContextMenu = contextMenu;
            }
        }

        /// <summary>
        /// Restores the window when it's un-minimized.
        /// </summary>
        private void HandleStateChanged(object sender, System.EventArgs e)
        {
            bool minimized = _window.WindowState == FormWindowState.Minimized;
            _window.ShowInTaskbar = !minimized;
            _notifyIcon.Visible = minimized;

            // Any Resize while not minimized also sets the flag, so this balloon appears at most
            // once, and only if minimizing comes before any other resize.
            if (minimized && !_balloonShown)
            {
                // Il programma è minimizzato nel tray
                string content = "PRIMO-GetWeb è in esecuzione.";
                _notifyIcon.ShowBalloonTip(1000, null, content, ToolTipIcon.None);
                _balloonShown = true;
            }

            // Runs on every Resize while not minimized, including border drags, not only on
            // restore.
            if (_window.WindowState != FormWindowState.Minimized)
            {
                _notifyIcon.ShowBalloonTip(1000, null, "PRIMO-GetWeb è in esecuzione (Maximized).", ToolTipIcon.None);
                _balloonShown = true;
            }
        }

        /// <summary>
        /// Restores the window when the notify icon or balloon is clicked.
        /// </summary>
        private void HandleNotifyIconOrBalloonClicked(object sender, System.EventArgs e)
        {
            _window.WindowState = FormWindowState.Normal;
            _notifyIcon.Visible = false;
        }

        /// <summary>
        /// Display un messaggio condizionale all'utente attraverso il ballon
        /// </summary>
        /// <param name="body">Stringa del messaggio ballon</param>
        /// <param name="title">Stringa del titolo del ballon</param>
        public void DisplayBalloon(string body, string title = null, int TimetoShow = 1000)
        {
            // An empty or null body forces the title to "Info"; otherwise the given title,
            // possibly null, is kept.
            title = string.IsNullOrEmpty(body) ? "Info" : title;
            // The icon stays visible even with the window shown, until the next Resize or icon
            // click hides it.
            _notifyIcon.Visible = true;
            _notifyIcon.ShowBalloonTip(TimetoShow, title, body, ToolTipIcon.None);
        }

        /// <summary>
        /// Modifica il titolo del notification tray
        /// </summary>
        /// <param name="text">Titolo</param>
        public void SetTrayTitle(string text)
        {
            // NotifyIcon.Text throws ArgumentException for text of 64 characters or more.
            _notifyIcon.Text = text;
        }
    }
}
