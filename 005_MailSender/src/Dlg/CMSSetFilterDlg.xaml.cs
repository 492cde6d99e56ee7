/*
 * Shows a modal list of saved filters and hands back the one the user picks. When the window
 * loads, OnLoad fetches the filters through one of two data-access calls, chosen by the document's
 * database type, and binds them to the grid. Each row is coloured by whether its filter is valid.
 * The OK click, the OK mouse press and a double-click on the grid all need a selection, store it
 * in CurrentFilter and close with DialogResult true. The close paths set DialogResult false.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using MailSender.CustomControl;

namespace MailSender.Dlg
{
    public partial class CMSSetFilterDlg : Window
    {
        /// <summary>
        /// Set only by the confirming handlers; after a cancel it keeps whatever the caller
        /// assigned, null by default.
        /// </summary>
        private CMSFilter m_cCurrentFilter;
        /// <summary>
        /// Initializes a new instance of the CMSSetFilterDlg class.
        /// </summary>
        public CMSSetFilterDlg()
        {
            InitializeComponent();
        }
        public CMSFilter CurrentFilter
        {
            get { return m_cCurrentFilter; }
            set { m_cCurrentFilter = value; }
        }
        #region eventHandler

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            OnLoad();
        }

        #endregion

        #region Gestione interfaccia

        private void OnLoad()
        {
            try
            {
                CMSDbFilterMngr            dbFilterMngr    = new CMSDbFilterMngr();
                List<CMSFilter> lstFilter = null;

                // Type "0" uses GetListFilter and "1" uses GetListFilter_SQL; any other value
                // leaves lstFilter null, so the grid is bound to null and shows no rows.
                if (App.CDocument.CsDBType == "0")
                {
                    // A false return exits without binding the grid and without any message.
                    if (!dbFilterMngr.GetListFilter(ref lstFilter))
                        return;
                }
                else if (App.CDocument.CsDBType == "1")
                {
                    if (!dbFilterMngr.GetListFilter_SQL(ref lstFilter))
                        return;
                }
                m_cFiltriGrid.ItemsSource = lstFilter;
            }
            catch (Exception e)
            {
                // Any exception while loading is shown in a message box and the dialog stays open.
                MessageBoxCst.ShowAlert("Mail Sender", "Impossibile inviare email", "Non è stato possibile inviare le email. Motivo:" + e.Message);
            }
        }
        #endregion

        #region "Event m_cBtnOk click"
        private void m_cBtnOk_Click(object sender, RoutedEventArgs e)
        {
            // With no selection the dialog stays open and DialogResult is not set.
            if (m_cFiltriGrid.SelectedItem == null)
            {
                MessageBoxCst.ShowAlert("Mail Sender", "Selezionare un filtro", "Per procedere è necessario selezionare un filtro");
                return;
            }
            CurrentFilter = m_cFiltriGrid.SelectedItem as CMSFilter;
            DialogResult = true;
            this.Close();

        }
        #endregion
        #region "Event m_cBtnClose click"
        private void m_cBtnClose_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            this.Close();
        }
        #endregion

        #region "Event m_cFiltriGrid double click"
        /// <summary>
        /// Double-clicking confirms exactly like the OK button, including the selection check.
        /// </summary>
        private void m_cFiltriGrid_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (m_cFiltriGrid.SelectedItem == null)
            {
                MessageBoxCst.ShowAlert("Mail Sender", "Selezionare un filtro", "Per procedere è necessario selezionare un filtro");
                return;
            }
            CurrentFilter = m_cFiltriGrid.SelectedItem as CMSFilter;
            DialogResult = true;
            this.Close();
        }

        #endregion

        #region "Event m_cBtnClose mouse down"
        /// <summary>
        /// A mouse press on the close button cancels just like its click handler.
        /// </summary>
        private void m_cBtnClose_MouseDown(object sender, MouseButtonEventArgs e)
        {
            DialogResult = false;
            this.Close();
        }

        #endregion

        #region "Event m_cBtnOk mouse down"
        /// <summary>
        /// A mouse press on OK confirms just like its click handler, including the selection check.
        /// </summary>
        private void m_cBtnOk_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (m_cFiltriGrid.SelectedItem == null)
            {
                MessageBoxCst.ShowAlert("Mail Sender", "Selezionare un filtro", "Per procedere è necessario selezionare un filtro");
                return;
            }
            CurrentFilter = m_cFiltriGrid.SelectedItem as CMSFilter;
            DialogResult = true;
            this.Close();
        }

        #endregion

        /// <summary>
        /// Runs as each row is generated. Both branches assign a background, so a reused row never
        /// keeps the colour of the filter it showed before.
        /// </summary>
        private void m_cFiltriGrid_LoadingRow(object sender, DataGridRowEventArgs e)
        {
            try
            {
                CMSFilter fil = e.Row.DataContext as CMSFilter;
                if (fil != null)
                {
                    if (fil.IsValid )
                        e.Row.Background = Brushes.LightGreen;
                    else
                        e.Row.Background = Brushes.OrangeRed;
                }
            }
            catch (Exception ex)
            {
                // A failure while colouring one row is logged and shown, but the grid still loads
                // the other rows.
                MailSender.Utility.PTLogSupp.WriteLogException(ex);
                MessageBoxCst.ShowDlgException("Mail Sender", ex);
            }
        }

    }
}
