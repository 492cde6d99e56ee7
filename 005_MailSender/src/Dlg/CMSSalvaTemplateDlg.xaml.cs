/*
 * Asks the user for a template name. The caller reads CsNome after the window closes, and an empty
 * CsNome means no name was confirmed.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;


namespace MailSender.Dlg
{
    public partial class CMSSalvaTemplateDlg : Window
    {
        private string m_csNome = string.Empty; 

        public string CsNome
        {
            get { return m_csNome; }
            set { m_csNome = value; }
        }
        public CMSSalvaTemplateDlg()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Neither button sets DialogResult, so ShowDialog returns false in both cases and CsNome
        /// is the only sign of a confirmed name.
        /// </summary>
        private void m_cBtnOk_MouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                string csName = m_cTxtTemplateName.Text;

                // Only an empty field is refused; a name made of spaces is accepted.
                if(string.IsNullOrEmpty(csName))
                {
                    CustomControl.MessageBoxCst.ShowAlert("Mail Sender", "Inserire un nome", "Per salvare un template è necessario inserire un nome."); 
                    return ; 
                }

                CsNome = csName;
                this.Close(); 
            }
            catch (System.Exception ex)
            {
                throw ex;
            }

        }

        private void m_cBtnClose_MouseDown(object sender, MouseButtonEventArgs e)
        {
            this.Close(); 
        }

    }
}
