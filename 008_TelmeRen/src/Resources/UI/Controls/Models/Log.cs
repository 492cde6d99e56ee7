namespace TelmeRen.Resources.UI.Controls.Models
{
    /// <summary>
    /// One line of the synchronization log shown in the window: time and message.
    /// </summary>
    public class Log
    {
        public string Ora { get; set; }
        public string Messaggio { get; set; }
    }
}
