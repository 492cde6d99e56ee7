/*
 * Shows a read-only preview of one email template. The wrapper splits out the content and colours,
 * and the dialog renders them in its WebBrowser with the colours applied to the HTML body.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace MailSender.Dlg
{
    public partial class CMSAnteprimaTemplateDlg : Window
    {
        CMSEmailTemplate m_cEmailTemplate; 

        public CMSAnteprimaTemplateDlg(CMSEmailTemplate cEmailTemplate)
        {
            System.Diagnostics.Debug.Assert(cEmailTemplate != null);
            if(cEmailTemplate == null) throw new System.Exception("Custom error: Template required"); 
            
            InitializeComponent();

            m_cEmailTemplate = cEmailTemplate;
            CMSEmailTemplateWrap cEmailTemplateWrap = new CMSEmailTemplateWrap(m_cEmailTemplate);
            
            m_cSelectedTemplateName.Content = m_cEmailTemplate.CsName;

            string csBody = cEmailTemplateWrap.CsContent;
            string csBackCol = cEmailTemplateWrap.CsBackGroundColor;
            string csForeCol = cEmailTemplateWrap.CsForeGroundColor;

            // The opening html and body tags carry the colours converted by
            // CMSUtils.ConvertToColor. The stored content follows them with no closing tags added.
            string csHtmlWithColors = "<!DOCTYPE html>" +
                                      "<html>" +
                                      "<body bgcolor=\"" + CMSUtils.ConvertToColor(csBackCol) + "\" " +
                                      "text=\"" + CMSUtils.ConvertToColor(csForeCol) + "\">" +
                                      csBody;

            m_cWebBrowser.NavigateToString(csHtmlWithColors);

        }

    

        private void m_cBtnClose_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Setting DialogResult works only when the window was opened with ShowDialog, as
            // CMSSelezionaTemplateDlg does.
            this.DialogResult = true;
            this.Close();
        }

    }
}
