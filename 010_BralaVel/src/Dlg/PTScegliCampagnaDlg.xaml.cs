/*
 * Lets the user pick one campaign name from the list that CPTInviiMngr.GetListCampagne returns
 * when the window loads. The OK button, by click or mouse-down, and a double-click on the grid all
 * store the selected string in CurrentCampagna and set DialogResult to true. The close handlers
 * set it to false. The caller should read CurrentCampagna only after ShowDialog returns true.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using BralaVel.DbMngr;
using BralaVel.CustomControl;

namespace BralaVel.Dlg
{
    /// <summary>
    /// Logica di interazione per PTScegliCampagnaDlg.xaml
    /// </summary>
    public partial class PTScegliCampagnaDlg : Window
    {
        //members
        private String m_csCurrentCampagna;

        #region init
        public PTScegliCampagnaDlg()
        {
            InitializeComponent();            
        }
        #endregion

        #region properties
        /// <summary>
        /// Stays null until a selection is confirmed. It is set with "as String", so a selected
        /// item that is not a string leaves it null.
        /// </summary>
        public String CurrentCampagna
        {
            get
            {
                return m_csCurrentCampagna;
            }
            set
            {
                m_csCurrentCampagna = value;
            }
        }
        #endregion

        #region init win
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            OnLoad();
        }

        private void OnLoad()
        {
            try
            {
                BralaVel.Status.eStato stato = BralaVel.Status.eStato.SUCCESS;
                List<string> l = null;
                // l starts as null and is filled through the ref argument. Any status other than
                // SUCCESS returns silently and leaves the grid without items.
                stato = CPTInviiMngr.GetListCampagne(ref l);

                if (stato != BralaVel.Status.eStato.SUCCESS)
                    return;

                this.m_cCampagneGrid.ItemsSource = l;

            }
            catch (Exception e)
            {
                // An exception is only reported in an alert, and the grid stays empty.
                MessageBoxCst.ShowAlert("BralaVel", "Impossibile inviare email", "Non è stato possibile inviare le email. Motivo:" + e.Message);
            }
        }
        #endregion

        #region button
        private void m_cBtnOk_Click(object sender, RoutedEventArgs e)
        {
            // Without a selection the alert is shown and the dialog stays open.
            if (this.m_cCampagneGrid.SelectedItem == null)
            {
                MessageBoxCst.ShowAlert("BralaVel", "Selezionare un filtro", "Per procedere è necessario selezionare un filtro");
                return;
            }
            this.CurrentCampagna = this.m_cCampagneGrid.SelectedItem as String;
            // Setting DialogResult is allowed only on a window opened with ShowDialog; otherwise
            // WPF throws InvalidOperationException.
            this.DialogResult = true;
            this.Close();
        }

        private void m_cBtnClose_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
        #endregion

        /// <summary>
        /// Uses the same selection check and result as the OK button, so a double-click confirms
        /// directly.
        /// </summary>
        private void m_cCampagneGrid_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {            
		        if (this.m_cCampagneGrid.SelectedItem == null)
		        {
		            MessageBoxCst.ShowAlert("BralaVel", "Selezionare una campagna", "Per procedere è necessario selezionare una campagna");
                    return;
		        }
                this.CurrentCampagna = this.m_cCampagneGrid.SelectedItem as String;
                this.DialogResult = true;
                this.Close();
        }

        /// <summary>
        /// Does the same as the close button's click handler, so pressing the mouse on the button
        /// also cancels.
        /// </summary>
        private void m_cBtnClose_MouseDown(object sender, MouseButtonEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        /// <summary>
        /// Does the same as the OK click handler, with the alert text of the double-click handler.
        /// </summary>
        private void m_cBtnOk_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (this.m_cCampagneGrid.SelectedItem == null)
            {
                MessageBoxCst.ShowAlert("BralaVel", "Selezionare una campagna", "Per procedere è necessario selezionare una campagna");
                return;
            }
            this.CurrentCampagna = this.m_cCampagneGrid.SelectedItem as String;
            this.DialogResult = true;
            this.Close();
        }
        
    }
}
