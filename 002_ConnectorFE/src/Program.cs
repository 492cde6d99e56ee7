/*
 * Starts the WinForms application, sets both shared bill-sync timestamps to the start time and
 * runs FrmConnectFE until it closes. ControlMainProcess ends this process when no process named
 * Primo is running.
 */
#region Namespaces

using System;
using System.Diagnostics;
using System.Windows.Forms;
using ConnectorFE.Utils;
using ConnectorFE.Utils.Lib;

#endregion

namespace ConnectorFE
{
	static class Program
	{
		#region Declarations

		public static DateTime CurrentSyncDateTimeBills, NextSyncDateTimeBills;

		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main()
		{
			Application.EnableVisualStyles();
			// This must run before any window is created, or WinForms throws
			// InvalidOperationException.
			Application.SetCompatibleTextRenderingDefault(false);


			CurrentSyncDateTimeBills = DateTime.Now;
			NextSyncDateTimeBills = CurrentSyncDateTimeBills;

			Application.Run(new FrmConnectFE());
		}
		#region Public Methods

		/// <summary>
		/// Se il processo Primo non è in esecuzione, chiude l'applicazione corrente.
		/// </summary>
		public static void ControlMainProcess(bool isFirstTime)
		{
			try
			{
				if (Process.GetProcessesByName("Primo").Length == 0)
				{

					Process[] procs = Process.GetProcesses();
					foreach (Process proc in procs)
					{
						// Finds this process in the full list; the loop stops here because
						// Environment.Exit ends the process.
						if (proc.Id == Process.GetCurrentProcess().Id)
						{
							proc.CloseMainWindow();
							proc.Close();

							if (!isFirstTime) Log.Write(null, false, false, "**** **** **** CHIUSURA TASK **** **** **** ", "INFO CONNECTFE");

							Environment.Exit(0);
						}
					}
				}
			}
			catch (Exception)
			{
				throw;
			}
		}
		#endregion
	}
}
