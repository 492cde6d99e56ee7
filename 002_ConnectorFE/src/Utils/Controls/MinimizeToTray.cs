/*
 * Adds tray behaviour to a form. Minimising hides the taskbar button and shows a tray icon, and
 * clicking the icon or its balloon restores the window. The constructor subscribes to Resize and
 * builds the icon with a two-item menu. DisplayBalloon and SetTrayTitle show notices through the
 * same icon.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ConnectorFE.Properties;

namespace ConnectorFE.Utils.Controls
{
	public class MinimizeToTray
	{
		Form _window;
		NotifyIcon _notifyIcon;
		/// <summary>
		/// Set after any balloon in HandleStateChanged; once it is true, minimising shows no
		/// balloon.
		/// </summary>
		bool _balloonShown;

		public MinimizeToTray(Form window)
		{
			_window = window;
			_window.Resize += HandleStateChanged;
			if (_notifyIcon == null)
			{
				_notifyIcon = new NotifyIcon();
				var exeFileDirectory = AppDomain.CurrentDomain.BaseDirectory;

				Icon icoIcon = Resources.PRIMO_FE;

				_notifyIcon.Icon = icoIcon;
				_notifyIcon.MouseClick += HandleNotifyIconOrBalloonClicked;
				_notifyIcon.BalloonTipClicked += HandleNotifyIconOrBalloonClicked;
				_notifyIcon.Text = "PRIMO-ConnectFE è in esecuzione.";
				var m = new ContextMenu();
				m.MenuItems.Add("Visualizza", (s, e) => { window.WindowState = FormWindowState.Normal; });
				// Ends the process at once with code 0, without closing the form first.
				m.MenuItems.Add("Esci", (s, e) => { Environment.Exit(0); });
				_notifyIcon.ContextMenu = m;
			}
		}

		void HandleStateChanged(object sender, EventArgs e)
		{
			var minimized = _window.WindowState == FormWindowState.Minimized;
			_window.ShowInTaskbar = !minimized;
			_notifyIcon.Visible = minimized;
			if (minimized)
			{
				if (!_balloonShown)
				{
					var message =
						"PRIMO-ConnectFE è in esecuzione.";
					_notifyIcon.ShowBalloonTip(1000, null, message, ToolTipIcon.None);
					_balloonShown = true;
				}
			}

			// Runs on every resize that is not a minimise, so each restore or edge drag shows this
			// balloon.
			if (_window.WindowState != FormWindowState.Minimized)
			{
				String message = "PRIMO-ConnectFE è in esecuzione (Maximized).";
				_notifyIcon.ShowBalloonTip(1000, null, message, ToolTipIcon.None);
				_balloonShown = true;
			}
		}

		void HandleNotifyIconOrBalloonClicked(object sender, EventArgs e)
		{
			_window.WindowState = FormWindowState.Normal;
			_notifyIcon.Visible = false;
		}

		public void DisplayBalloon(string body, string title = null, int TimetoShow = 1000)
		{
			title = (string.IsNullOrEmpty(title)) ? "Info" : title;
			_notifyIcon.Visible = true;
			_notifyIcon.ShowBalloonTip(TimetoShow, title, body, ToolTipIcon.None);
		}

		public void SetTrayTitle(string text)
		{
			_notifyIcon.Text = text;
		}
	}
}
