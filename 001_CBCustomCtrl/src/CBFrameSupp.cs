using System;
using System.Windows.Controls;

namespace CBCustomCtrl
{
    /// <summary>
    /// Supporto per la gestione dei controlli di tipo Frame
    /// </summary>
    public class CBFrameSupp
    {
        /// <summary>
        /// Metodo per il refresh della frame
        /// </summary>
        /// <param name="cFrame">Nome della frame</param>
        public static void ResetContent(Frame cFrame)
        {
            if (cFrame == null)
                throw new Exception("Custom Error: cFrame required");

            try
            {
                // Replacing the content with an empty Page drops the previous content from the
                // frame.
                Page cPage = new Page();
                cFrame.Content = cPage;
                cPage = null;
            }
            catch (Exception ex)
            {
                CBUtils.CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }
    }
}
