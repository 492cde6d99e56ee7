  /*
   * Shows a list of email records in a DataGrid and filters it in memory by client code, body
   * text, send-date range and send status. The full list is loaded through CPTEmailMngr into
   * m_cObsListEmail, and every filter pass rebuilds the grid's ItemsSource from that list. Each
   * filter control's event handler reruns FilterData. The filter values are restored from
   * App.g_cDoc.CEmIntStatus on Loaded and written back on Unloaded, so they survive when the
   * control is unloaded and loaded again. RefreshInterface reloads the data and tries to reselect
   * the previously selected email by NId.
   */
  using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using BralaVel.Class;
using BralaVel.DbMngr;
using BralaVel.Dlg;

namespace BralaVel.UserCtrl
{
    /// <summary>
    /// Logica di interazione per PTEmailUC.xaml
    /// </summary>
    public partial class PTEmailUC : UserControl
    {
        #region Property

        public bool BStato
        {
            get { return this.m_bStato; }
            set { this.m_bStato = value; }
        }
        private bool m_bStato = false;
        #endregion

        #region member

        /// <summary>
        /// The full, unfiltered list. FilterData always queries this list rather than the grid's
        /// current contents, so a filter can be widened again as well as narrowed.
        /// </summary>
        private List<CPTEmail> m_cObsListEmail;

        #endregion

        #region constructor/destructor

        public PTEmailUC()
        {
            InitializeComponent();

            // Both pickers start on today, so the first filter pass shows only today's emails.
            // UserControl_Loaded then replaces these dates with the stored ones.
            this.m_cTxtSearchDataInizio.SelectedDate = DateTime.Now;
            this.m_cTxtSearchDataFine.SelectedDate = DateTime.Now;

            this.InitEmailGrid();
            this.m_cEmailGrid.SelectedIndex = 0;
        }

        #endregion

        #region private method

        private void InitEmailGrid()
        {
            try
            {
                //inizializzo la lista email
                List<CPTEmail> cEmailList = null;
                // The manager fills the local variable through ref, and the grid is bound to that
                // same list instance.
                CPTEmailMngr.GetListEmail(ref cEmailList);

                this.m_cObsListEmail = cEmailList;
                this.m_cEmailGrid.ItemsSource = this.m_cObsListEmail;
            }
            catch (Exception cEx)
            {
                throw cEx;
            }
        }

        public void FilterData()
        {
            try
            {
                DateTime dFormattedDataInizio = DateTime.MinValue;
                DateTime dFormattedDataFine = DateTime.MinValue;

                //controllo se c'è un filtro per la data
                dFormattedDataInizio = DateTime.MinValue;
                // The date is parsed from the picker's Text, not from SelectedDate. The start is
                // moved to 00:00:10 of its day and the end to 23:59:00. For example, 5 March to 5
                // March keeps only emails stamped between 00:00:10 and 23:59:00 on that day.
                if (!String.IsNullOrEmpty(this.m_cTxtSearchDataInizio.Text))
                {
                    var dInizio = Convert.ToDateTime(this.m_cTxtSearchDataInizio.Text);
                    dFormattedDataInizio = new DateTime(dInizio.Year, dInizio.Month, dInizio.Day, 0, 0, 10);
                }
                dFormattedDataFine = DateTime.MinValue;
                if (!String.IsNullOrEmpty(this.m_cTxtSearchDataFine.Text))
                {
                    var dFine = Convert.ToDateTime(this.m_cTxtSearchDataFine.Text);
                    dFormattedDataFine = new DateTime(dFine.Year, dFine.Month, dFine.Day, 23, 59, 0);
                }

                //se il filtro della data finale è nulla allora vuol dire che la visualizzazione è azzerata -> esco
                if (dFormattedDataFine == DateTime.MinValue)
                    return;

                // An empty start date stays at DateTime.MinValue, which means no lower bound. A
                // start later than the end shows a message and leaves the grid as it was.
                if (dFormattedDataInizio > dFormattedDataFine)
                {
                    MessageBox.Show("Impostare correttamente il filtro delle date!");
                    return;
                }

                //controllo se c'è un filtro per il codice cliente
                string sCodCLiente = String.Empty;
                // Null text becomes an empty string. Contains("") is true for every string, so an
                // empty box matches all rows. Comparison ignores case because both sides are
                // upper-cased.
                if (this.m_cTxtSearchCliente.Text != null)
                    sCodCLiente = this.m_cTxtSearchCliente.Text;

                //controllo se c'è un filtro per testo email
                string sTesto = String.Empty;
                if (this.m_cTxtSearchTesto.Text != null)
                    sTesto = this.m_cTxtSearchTesto.Text;

                //controllo se c'è un filtro per lo stato di invio
                bool bInviata = this.m_cCheckInviata.IsChecked.Value;
                // Unchecked shows only kFallito emails and checked shows only kInviato emails, so
                // one pass never shows both statuses. A null IsChecked makes .Value throw, and the
                // catch below turns that into a message.
                CPTEmail.eStatus kStatus = CPTEmail.eStatus.kFallito;
                if (bInviata)
                    kStatus = CPTEmail.eStatus.kInviato;

                // The query is deferred, so it runs again on Count and whenever the grid
                // enumerates it. A null CsCodCli or CsBody throws NullReferenceException during
                // that enumeration.
                IEnumerable<CPTEmail> cFilteredData =
                    from item in this.m_cObsListEmail
                    where
                       item.CsCodCli.ToUpper().Contains(sCodCLiente.ToUpper()) &&
                       item.CsBody.ToUpper().Contains(sTesto.ToUpper()) &&
                       item.GetData() >= dFormattedDataInizio && item.GetData() <= dFormattedDataFine &&
                       (item.Inviato == kStatus)
                    select item;

                if (cFilteredData != null)
                {
                    this.m_cEmailGrid.ItemsSource = cFilteredData;
                    this.m_cLblCount.Content = cFilteredData.Count();
                }

            }
            catch (Exception cEx)
            {
                MessageBox.Show("Errore nel filtro dei dati :" + cEx.Message);
                return;
            }
        }

        #endregion

        #region control

        /// <summary>
        /// Selects or clears every grid row depending on the checkbox state. Setting Handled stops
        /// the routed event from bubbling further.
        /// </summary>
        private void m_cChkSelectAll_Checked(object sender, RoutedEventArgs e)
        {
            if (m_cChkSelectAll.IsChecked.Value)
            {
                this.m_cEmailGrid.SelectAll();
            }

            else
            {
                this.m_cEmailGrid.UnselectAll();
            }
            e.Handled = true;
        }

        #endregion

        #region public

        /// <summary>
        /// Remembers the current selection, reloads the list into the field and re-filters. It then
        /// scans the grid rows for the same NId. If nothing was selected before, or a row is not a
        /// CPTEmail, the first row is selected. If no row matches, the selection is left to the
        /// grid.
        /// </summary>
        public void RefreshInterface()
        {
            //salvo la mail selezionata prima dell'aggiornamento
            CPTEmail cSelectedItem = this.m_cEmailGrid.SelectedItem as CPTEmail;

            //refresh datagrid
            CPTEmailMngr.GetListEmail(ref this.m_cObsListEmail);
            this.FilterData();

            //ciclo sulla lista degli elementi dopo l'aggiornamento
            for (int i = 0; i < this.m_cEmailGrid.Items.Count; i++)
            {
                // ContainerFromIndex returns null for rows that have no generated container, such
                // as virtualized rows off screen. For that reason the focus moves below are
                // guarded by null checks.
                DataGridRow cRow = (DataGridRow)m_cEmailGrid.ItemContainerGenerator.ContainerFromIndex(i);
                object cItem = this.m_cEmailGrid.Items[i];
                CPTEmail cCurItem = cItem as CPTEmail;

                //se la mail prima della modifica o l'item corrente sono nulli seleziono il primo elemento
                if (cSelectedItem == null || cCurItem == null)
                {
                    this.m_cEmailGrid.SelectedIndex = 0;
                    m_cEmailGrid.ScrollIntoView(this.m_cEmailGrid.Items[0]);
                    if (cRow != null)
                        cRow.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                    return;
                }

                //se id uguali seleziono l'item
                if (cSelectedItem.NId == cCurItem.NId)
                {
                    this.m_cEmailGrid.SelectedItem = cItem;
                    m_cEmailGrid.ScrollIntoView(cItem);
                    if (cRow != null)
                        cRow.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                    return;
                }
            }
        }

        #endregion

        #region event

        private void m_cBtnDetails_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A selection is required, but the email shown comes from the clicked element's
                // DataContext, which is the row the button sits in.
                if (this.m_cEmailGrid.SelectedItem == null)
                    return;

                CPTEmail cEmailSelected = ((FrameworkElement)sender).DataContext as CPTEmail;

                if (cEmailSelected == null)
                    return;

                //visualizzo il dialog
                PTEmailDetailDlg cDlg = new PTEmailDetailDlg(cEmailSelected);
                // The dialog is modal, so this handler blocks until it closes.
                cDlg.ShowDialog();

            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        #endregion

        #region filter

        private void m_cTxtSearchDataInizio_CalendarClosed(object sender, RoutedEventArgs e)
        {
            this.FilterData();
        }

        private void m_cTxtSearchDataFine_CalendarClosed(object sender, RoutedEventArgs e)
        {
            this.FilterData();
        }

        private void m_cCheckInviata_Checked(object sender, RoutedEventArgs e)
        {
            this.FilterData();
        }

        private void m_cCmbTipo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            this.FilterData();
        }

        /// <summary>
        /// Fires on every keystroke and on the Text assignment in UserControl_Loaded, so the list
        /// is re-filtered each time.
        /// </summary>
        private void m_cTxtSearchCliente_TextChanged(object sender, TextChangedEventArgs e)
        {
            this.FilterData();
        }

        private void m_cTxtSearchTesto_TextChanged(object sender, TextChangedEventArgs e)
        {
            this.FilterData();
        }

        #endregion

        /// <summary>
        /// Each assignment here can fire its own filter handler before the rest are restored. The
        /// final FilterData call applies the complete restored set.
        /// </summary>
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            this.m_cTxtSearchCliente.Text = App.g_cDoc.CEmIntStatus.CsCliente;
            this.m_cTxtSearchTesto.Text = App.g_cDoc.CEmIntStatus.CsTesto;
            this.m_cTxtSearchDataInizio.SelectedDate = App.g_cDoc.CEmIntStatus.CDataDaInvio;
            this.m_cTxtSearchDataFine.SelectedDate = App.g_cDoc.CEmIntStatus.CDataAInvio;
            this.m_cCheckInviata.IsChecked = App.g_cDoc.CEmIntStatus.BInviata;

            this.FilterData();
        }

        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            App.g_cDoc.CEmIntStatus.CsCliente = this.m_cTxtSearchCliente.Text;
            App.g_cDoc.CEmIntStatus.CsTesto = this.m_cTxtSearchTesto.Text;
            // A cleared date picker leaves the previously stored date untouched rather than
            // clearing it.
            if (this.m_cTxtSearchDataInizio.SelectedDate.HasValue)
                App.g_cDoc.CEmIntStatus.CDataDaInvio = (DateTime)this.m_cTxtSearchDataInizio.SelectedDate;
            if (this.m_cTxtSearchDataFine.SelectedDate.HasValue)
                App.g_cDoc.CEmIntStatus.CDataAInvio = (DateTime)this.m_cTxtSearchDataFine.SelectedDate;
            App.g_cDoc.CEmIntStatus.BInviata = this.m_cCheckInviata.IsChecked.Value;
        }
    }
}
