/*
 * Lists stored email templates and lets the user preview, pick or delete one, returning a pick to
 * the caller through CTemplateSelezionato. Templates come from CMSDbTemplateMngr, and
 * App.CDocument.CsDBType decides which of its two method families is called, both on load and on
 * delete. Row buttons find their template from their own DataContext, while the select button and
 * double-click use the list's SelectedItem. After a delete, the list is reloaded from storage
 * rather than edited in place.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;

using Sid.Windows.Controls;

namespace MailSender.Dlg
{
    public partial class CMSSelezionaTemplateDlg : Window
    {
       
        private CMSEmailTemplate m_cTemplateSelezionato;

        public CMSEmailTemplate CTemplateSelezionato
        {
            get { return m_cTemplateSelezionato; }
            set { m_cTemplateSelezionato = value; }
        }


        public CMSSelezionaTemplateDlg()
        {
            InitializeComponent();

            LoadTemplate(); 
        }



        private void LoadTemplate()
        {
            try
            {
                CMSDbTemplateMngr cDBManager = new CMSDbTemplateMngr(App.CDocument.CsDBType);

                List<CMSEmailTemplate> lstTemplate = null; 

                // CsDBType "0" uses GetListTemplate, and any other value uses the _SQL variant.
                // The list starts null and is filled through the ref argument.
                if (App.CDocument.CsDBType == "0")
                {
                    cDBManager.GetListTemplate(ref lstTemplate);
                }
                else
                {
                    cDBManager.GetListTemplate_SQL(ref lstTemplate);
                }

                m_cListViewTemplate.ItemsSource = lstTemplate;
              
                

            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// ShowDialog returns true without a choice, leaving CTemplateSelezionato unchanged (null
        /// unless set beforehand). Callers must therefore check it rather than the dialog result.
        /// </summary>
        private void m_cBtnClose_MouseDown(object sender, MouseButtonEventArgs e)
        {
            this.DialogResult = true;
            this.Close(); 
        }

        private void m_cBtnAnteprimaTemplate_Click(object sender, RoutedEventArgs e)
        {
            // Uses the clicked row button's DataContext, so a preview works without that row being
            // selected.
            var ddd = (sender as FrameworkElement).DataContext as CMSEmailTemplate;

            if(ddd == null)
            {
                CustomControl.MessageBoxCst.ShowAlert("Mail Sender", "Template non selezionato", "Selezionare un template valido" ); 
                return ;
            }
            else
            {
                CMSAnteprimaTemplateDlg cAnteprimDlg = new CMSAnteprimaTemplateDlg(ddd);
                cAnteprimDlg.ShowDialog();
            }
        }

        private void m_cBtnSelezionaTemplate_Click(object sender, RoutedEventArgs e)
        {
            var ddd = (m_cListViewTemplate.SelectedItem) as CMSEmailTemplate;

            if (ddd == null)
            {
                CustomControl.MessageBoxCst.ShowAlert("Mail Sender", "Template non selezionato", "Selezionare un template valido");
                return;
            }
            else
            {
                this.m_cTemplateSelezionato = ddd; 
                this.DialogResult = true;
                this.Close();
            }
        }

        /// <summary>
        /// Double-click takes the same selection path as OnBtnTemplateClick, including the alert
        /// shown when nothing is selected.
        /// </summary>
        private void m_cListViewTemplate_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            OnBtnTemplateClick();
        }

         private void OnBtnTemplateClick()
         {
            var ddd = (m_cListViewTemplate.SelectedItem) as CMSEmailTemplate;

            if (ddd == null)
            {
                CustomControl.MessageBoxCst.ShowAlert("Mail Sender", "Template non selezionato", "Selezionare un template valido");
                return;
            }
            else
            {
                this.DialogResult = true;
                this.m_cTemplateSelezionato = ddd; 
                this.Close();
            }
         }

         /// <summary>
         /// Row-level select takes the template from the button's DataContext. A missing template
         /// is ignored silently instead of raising the alert.
         /// </summary>
         private void m_cBtnSelectTemplate_Click(object sender, RoutedEventArgs e)
         {
             Button button = sender as Button;
             if (button == null) return;

             CMSEmailTemplate ddd = button.DataContext as CMSEmailTemplate;

             if (ddd == null) return;

             this.m_cTemplateSelezionato = ddd;
             this.DialogResult = true;
             this.Close();
         }

       

         private void m_cBtnDeleteTemplate_Click(object sender, RoutedEventArgs e)
         {
             Button button = sender as Button;
             if (button == null) return;

             CMSEmailTemplate ddd = button.DataContext as CMSEmailTemplate;

             if (ddd == null) return; 


             var mb = CustomControl.MessageBoxCst.ShowDlg("Mail Sender", "Eliminazione Template", "L'eliminazione del template è irreversibile. Sicuro di volere eliminare il template " + ddd.CsName + "?",
                 "", "Questa operazione è irreversibile"); 
            
             // Any result other than OK from the confirmation dialog cancels the delete.
             if(mb != TaskDialogResult.OK) return;       
                
             CMSDbTemplateMngr cDBManager = new CMSDbTemplateMngr(App.CDocument.CsDBType);

             // Follows the same CsDBType "0" rule as LoadTemplate, passing the id as the text form
             // of NId.
             if(App.CDocument.CsDBType == "0")
             {
                cDBManager.DeleteTemplateById(ddd.NId.ToString());
             }
             else

                 cDBManager.DeleteTemplateById_SQL(ddd.NId.ToString()); 

             // ItemsSource must be cleared first, because WPF forbids Items.Clear while an
             // ItemsSource is bound. LoadTemplate then binds a fresh list read from storage.
             m_cListViewTemplate.ItemsSource = null; 

             // delete dalla lista 
             m_cListViewTemplate.Items.Clear();
             m_cListViewTemplate.Items.Refresh(); 

             LoadTemplate(); 
             
         }





    }
}
