/*
 * Turns the stored sync range into two strings for the scheduler view: the range and the next sync
 * time. Each call re-reads settings and yields a placeholder if that returns false.
 */
using TelmeRen.Settings;
using System;
using System.Windows;
using System.Windows.Controls;

namespace TelmeRen
{
    /// <summary>
    /// Logica di interazione per CScheduler.xaml
    /// </summary>
    public partial class CScheduler : UserControl
    {
        public CScheduler()
        {
            InitializeComponent();
        }

        public string GetSyncRange()
        {
            if (!Configuration.ReadSettings())
                return "0";
            else
                return Configuration.GetSyncRange.ToString();
        }

        public string GetNextSync()
        {
            if (!Configuration.ReadSettings())
                return "N/D";
            else
            {
                DateTime dataDaOra = DateTime.Now;
                // Range counts as minutes: 14:50:00 with range 30 gives 15:20:00.
                dataDaOra = dataDaOra.AddMinutes(Configuration.GetSyncRange);

                return dataDaOra.ToString("dd/MM/yyyy H:mm:ss");
            }
        }

    }
}
