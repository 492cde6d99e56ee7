using System;
using System.Windows;

namespace BralaVel.CustomControl
{
    /// <summary>
    /// Static wrappers over Sid.TaskDialog, so callers pass plain strings instead of the library's
    /// option values.
    /// </summary>
    public class MessageBoxCst
    {
        #region METODI STATICI
        /// <summary>
        /// motra la dialog form per l'eccezione
        /// </summary>
        /// <param name="csProgramName">nome del programma</param>
        /// <param name="ex">eccezione</param>
        public static void ShowDlgException(string csProgramName, Exception ex)
        {
            // The program name is passed as the dialog title together with the exception.
            Sid.Windows.Controls.TaskDialog.ShowException(csProgramName, ex);
        }
        #endregion METODI STATICI

        #region WRAPPER TASKDIALOG
        /// <summary>
        /// mostra il dlg di avvertimento
        /// </summary>
        /// <param name="csTitle">titolo finestra</param>
        /// <param name="csHeader">header</param>
        /// <param name="csText">messaggio</param>
        /// <param name="csDetail">dettaglio nella parte espandibile</param>
        /// <param name="csFooter">messaggio di footer</param>
        /// <returns>il dialogresult di certo nonn verrà mai usato perchè c'è il solo ok</returns>
        public static Sid.Windows.Controls.TaskDialogResult ShowDlg
        (
            string csTitle,
            string csHeader,
            string csText,
            string csDetail,
            string csFooter
        )
        {
            // Fixed layout: a single OK button that is also the default, Shield and Information
            // icons, and white and navy brushes. The result is passed straight through from the
            // dialog.
            return Sid.Windows.Controls.TaskDialog.Show(
                                    csTitle,
                                    csHeader,
                                    csText,
                                    csDetail,
                                    csFooter,
                                    Sid.Windows.Controls.TaskDialogButton.OK,
                                    Sid.Windows.Controls.TaskDialogResult.OK,
                                    Sid.Windows.Controls.TaskDialogIcon.Shield,
                                    Sid.Windows.Controls.TaskDialogIcon.Information,
                                    System.Windows.Media.Brushes.White,
                                    System.Windows.Media.Brushes.Navy
                                    );
        }

        /// <summary>
        /// mostra il dlg semplice di avvertimento
        /// </summary>
        /// <param name="csTitle">titolo finestra</param>
        /// <param name="csHeader">header</param>
        /// <param name="csText">messaggio</param>
        /// <returns>il dialogresult di certo nonn verrà mai usato perchè c'è il solo ok</returns>
        public static Sid.Windows.Controls.TaskDialogResult ShowAlert
        (
            string csTitle,
            string csHeader,
            string csText
        )
        {
            // Uses the library's three-string overload, so buttons and icons are left to its
            // defaults.
            return Sid.Windows.Controls.TaskDialog.Show(
                                    csTitle,
                                    csHeader,
                                    csText);
        }

        #endregion WRAPPER TASKDIALOG
    }    
}
