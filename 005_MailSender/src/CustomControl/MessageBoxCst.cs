/*
 * Wraps Sid.Windows.Controls TaskDialog calls in static helpers that show an exception dialog, an
 * OK/Cancel warning dialog with detail and footer text, or a plain alert. The class holds no
 * state, so the methods can be called in any order.
 */
using Sid.Windows.Controls;
using System;
using System.Windows.Media;
namespace MailSender.CustomControl
{
    public class MessageBoxCst
    {
        /// <summary>
        /// Affichage d'une exception avec le detail
        /// </summary>
        public static void ShowDlgException(string csProgramName, Exception ex)
        {
            // Returns nothing, so callers cannot tell how the dialog was closed.
            TaskDialog.ShowException(csProgramName, ex);
        }
        /// <summary>
        /// Boite de dialogue avec le detail
        /// </summary>
        public static TaskDialogResult ShowDlg(string csTitle, string csHeader, string csText, string csDetail, string csFooter)
        {
            // Fixes OK/Cancel buttons with Cancel as the default-result argument, two shield
            // icons, and white and navy brushes.
            return TaskDialog.Show(csTitle,
                        csHeader,
                        csText,
                        csDetail,
                        csFooter,
                        TaskDialogButton.OKCancel,
                        TaskDialogResult.Cancel,
                        TaskDialogIcon.ShieldWarningWhite,
                        TaskDialogIcon.ShieldGreen,
             Brushes.White,
             Brushes.Navy);
        }
        /// <summary>
        /// Affiche une boite d'avertissement
        /// </summary>
        public static TaskDialogResult ShowAlert(string csTitle, string csHeader, string csText)
        {
            // Passes only title, header and text, leaving buttons and icons to this overload.
            return TaskDialog.Show(csTitle,
                       csHeader,
                       csText);
        }
    }
}
