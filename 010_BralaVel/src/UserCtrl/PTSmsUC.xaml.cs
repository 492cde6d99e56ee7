/*
 * Shows the stored SMS sends (CPTInvii) in a grid and lets the user filter, delete, requeue,
 * inspect and export them. RefreshInterface reloads the full list into m_cObsListInvii through
 * CPTInviiMngr, and FilterData projects that list into the grid's ItemsSource. Every filter
 * control's event runs FilterData again. Delete and requeue walk the grid's SelectedItems, call
 * the manager for each eligible item, then call RefreshInterface to rebuild the list and restore
 * the selection. Filter values are copied into App.g_cDoc.CSMSIntStatus on Unloaded and read back
 * on Loaded, so they survive while the control is recreated. Excel and PDF export write files in
 * the working directory and open them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using Excel = Microsoft.Office.Interop.Excel;
using BralaVel.CustomControl;
using BralaVel.DbMngr;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System.IO;
using iTextSharp.text.xml;
using BralaVel.Dlg;
using BralaVel.Class;
using BralaVel.Utility;

namespace BralaVel.UserCtrl
{
    public partial class PTSmsUC : UserControl
    {
        /// <summary>
        /// Has the same signature as DependencyObject.SetValue(DependencyProperty, object), so the
        /// progress bar's SetValue can be queued through Dispatcher.Invoke at Background priority
        /// from inside the synchronous delete and requeue loops.
        /// </summary>
        private delegate void UpdateProgressBarDelegate(DependencyProperty dp, Object value);

        /// <summary>
        /// The full, unfiltered list. RefreshInterface fills it through CPTInviiMngr.GetListInvii,
        /// and OnElimina removes deleted items from it. FilterData only reads it and puts a
        /// filtered copy into the grid.
        /// </summary>
        private List<BralaVel.Class.CPTInvii> m_cObsListInvii = new List<CPTInvii>();
        private object misValue = System.Reflection.Missing.Value;

        public PTSmsUC()
        {
            // The combos are filled after InitializeComponent, so their SelectionChanged handlers
            // can already run FilterData. At that point the list is still empty and the date
            // pickers are blank, so FilterData returns early. RefreshInterface then loads the real
            // data.
            InitializeComponent();
            m_cSmsGrid.SelectedIndex = 0;
            LoadStati();
            LoadTipi();
            RefreshInterface();
        }

        private void LoadTipi()
        {
            // ItemsSource is the enum's own values, so SelectedItem is a boxed eTipo. FilterData
            // and UserControl_Unloaded can cast it back directly.
            m_cCmbTipo.ItemsSource = Enum.GetValues(typeof(CPTInvii.eTipo));
            m_cCmbTipo.SelectedItem = CPTInvii.eTipo.Tutti;
        }

        private void LoadStati()
        {
            m_cCmbSearchStato.ItemsSource = Enum.GetValues(typeof(CPTInvii.eStato));
            m_cCmbSearchStato.SelectedItem = CPTInvii.eStato.Tutti;
        }

        private void m_cTxtSearchCliente_TextChanged(object sender, TextChangedEventArgs e)
        {
            try
            {
                FilterData();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public void FilterData()
        {
            try
            {
                // An empty start picker leaves MinValue, which sets no lower bound on the send
                // date.
                DateTime cDataInizio = DateTime.MinValue;
                DateTime cFormattedDataInizio = DateTime.MinValue;

                if (!String.IsNullOrEmpty(m_cTxtSearchDataInizio.Text))
                {
                    cDataInizio = Convert.ToDateTime(m_cTxtSearchDataInizio.Text);
                    // The start day becomes 00:00:10 of that day. For example, 5 Mar gives 5 Mar
                    // 00:00:10, and any send with CData earlier than that on 5 Mar is filtered
                    // out.
                    cFormattedDataInizio = new DateTime(cDataInizio.Year, cDataInizio.Month, cDataInizio.Day, 0, 0, 10);
                }

                DateTime cDataFine = DateTime.MinValue;
                DateTime cFormattedDataFine = DateTime.MinValue;

                if (!String.IsNullOrEmpty(m_cTxtSearchDataFine.Text))
                {
                    cDataFine = Convert.ToDateTime(m_cTxtSearchDataFine.Text);
                    // The end day becomes 23:59:00. For example, 5 Mar gives 5 Mar 23:59:00, so a
                    // send at 23:59:30 on that day is filtered out.
                    cFormattedDataFine = new DateTime(cDataFine.Year, cDataFine.Month, cDataFine.Day, 23, 59, 0);
                }

                // With no end date the method stops before filtering, and the grid keeps whatever
                // ItemsSource it already had.
                if (cDataFine == DateTime.MinValue)
                    return;

                // The raw picker dates are compared. If the start is later than the end, the end
                // picker is moved to the start date and this run does no filtering; the next
                // filter event uses the corrected range.
                if (cDataInizio > cDataFine)
                {
                    m_cTxtSearchDataFine.SelectedDate = cDataInizio;
                    return;
                }

                DateTime cDataInizioCreazione = DateTime.MinValue;
                DateTime cFormattedDataInizioCreazione = DateTime.MinValue;

                if (!String.IsNullOrEmpty(m_cTxtSearchDataInizioCreazione.Text))
                {
                    cDataInizioCreazione = Convert.ToDateTime(m_cTxtSearchDataInizioCreazione.Text);
                    cFormattedDataInizioCreazione = new DateTime(cDataInizioCreazione.Year, cDataInizioCreazione.Month, cDataInizioCreazione.Day, 0, 0, 10);
                }

                // An empty creation-end picker leaves MaxValue, and an empty creation-start picker
                // leaves MinValue. The creation-date filter then keeps every item except ones
                // dated exactly at those extremes.
                DateTime cDataFineCreazione = DateTime.MaxValue;
                DateTime cFormattedDataFineCreazione = DateTime.MaxValue;
                if (!String.IsNullOrEmpty(m_cTxtSearchDataFineCreazione.Text))
                {
                    cDataFineCreazione = Convert.ToDateTime(m_cTxtSearchDataFineCreazione.Text);
                    cFormattedDataFineCreazione = new DateTime(cDataFineCreazione.Year, cDataFineCreazione.Month, cDataFineCreazione.Day, 23, 59, 0);
                }

                // A reversed creation range is handled the same way as the send range: the end
                // picker moves to the start date and this run stops.
                if (cDataInizioCreazione > cDataFineCreazione)
                {
                    m_cTxtSearchDataFineCreazione.SelectedDate = cDataInizioCreazione;
                    return;
                }

                // Null text becomes an empty string. Contains("") is true for any string, so an
                // empty search box matches every item.
                string csCliente = String.Empty;
                if (m_cTxtSearchCliente.Text != null)
                    csCliente = m_cTxtSearchCliente.Text;

                string csTesto = String.Empty;
                if (m_cTxtSearchTesto.Text != null)
                    csTesto = m_cTxtSearchTesto.Text;

                CPTInvii.eStato eStato = CPTInvii.eStato.Tutti;
                if (m_cCmbSearchStato.SelectedItem != null)
                    eStato = (CPTInvii.eStato)m_cCmbSearchStato.SelectedItem;

                CPTInvii.eTipo eTipo = CPTInvii.eTipo.Tutti;
                if (m_cCmbTipo.SelectedItem != null)
                    eTipo = (CPTInvii.eTipo)m_cCmbTipo.SelectedItem;

                // Exactly one of the four branches below replaces this query, because together
                // they cover every combination of stato Tutti or not with tipo Tutti or not. In
                // each branch, both text matches compare upper-cased strings, so the search
                // ignores case.
                IEnumerable<CPTInvii> listInvii =
                   m_cObsListInvii.Select(item => item);

                if(eStato != CPTInvii.eStato.Tutti && eTipo == CPTInvii.eTipo.Tutti)
                listInvii = m_cObsListInvii.Where(item =>
                                                       item.CsCellCompleti.ToUpper().Contains(csCliente.ToUpper()) &&
                                                       item.CsTesto.ToUpper().Contains(csTesto.ToUpper()) &&
                                                       item.CData >= cFormattedDataInizio &&
                                                       item.CData <= cFormattedDataFine &&
                                                       item.EStatoInvio == eStato);

                // The chosen tipo is turned into its one-letter code by GetTypeSmsByTipologia and
                // compared with CsTypeSms. For example, Compleanni keeps only items whose
                // CsTypeSms is "C".
                if (eStato == CPTInvii.eStato.Tutti && eTipo != CPTInvii.eTipo.Tutti)
                    listInvii = m_cObsListInvii.Where(item =>
                                                       item.CsCellCompleti.ToUpper().Contains(csCliente.ToUpper()) &&
                                                       item.CsTesto.ToUpper().Contains(csTesto.ToUpper()) &&
                                                       item.CsTypeSms.CompareTo( GetTypeSmsByTipologia(eTipo)) == 0 &&
                                                       item.CData >= cFormattedDataInizio &&
                                                       item.CData <= cFormattedDataFine);

                if (eStato == CPTInvii.eStato.Tutti  && eTipo == CPTInvii.eTipo.Tutti)
                    listInvii = m_cObsListInvii.Where(item =>
                                                           item.CsCellCompleti.ToUpper().Contains(csCliente.ToUpper()) &&
                                                           item.CsTesto.ToUpper().Contains(csTesto.ToUpper()) &&
                                                           item.CData >= cFormattedDataInizio &&
                                                           item.CData <= cFormattedDataFine);

                if (eStato != CPTInvii.eStato.Tutti && eTipo != CPTInvii.eTipo.Tutti)
                    listInvii = m_cObsListInvii.Where(item =>
                                                           item.CsCellCompleti.ToUpper().Contains(csCliente.ToUpper()) &&
                                                           item.CsTesto.ToUpper().Contains(csTesto.ToUpper()) &&
                                                           item.CData >= cFormattedDataInizio &&
                                                           item.CData <= cFormattedDataFine &&
                                                           item.EStatoInvio == eStato &&
                                                            item.CsTypeSms.CompareTo(GetTypeSmsByTipologia(eTipo)) == 0);
                // Both creation bounds are strict. An item created at exactly 00:00:10 on the
                // start day or exactly 23:59:00 on the end day is excluded.
                listInvii = listInvii.Where(m => m.CDataCreazione < cFormattedDataFineCreazione && m.CDataCreazione > cFormattedDataInizioCreazione);


                // The campaign label's Tag holds the name of the selected campaign. The campaign
                // button sets it and the remove-campaign button sets it to null; while it is null,
                // no campaign filter applies.
                var o = m_cLblCampagna.Tag;
                if (o != null)
                {
                    String csCampagna = o.ToString();
                    // This lower creation bound uses the start date at midnight. The earlier
                    // creation filter has already applied the stricter 00:00:10 bound, so here
                    // only the exact campaign-name match narrows the result.
                    listInvii = listInvii.Where(m => m.CsCampagna.CompareTo(csCampagna) == 0 &&
                        ( m.CDataCreazione < cFormattedDataFineCreazione && m.CDataCreazione > cDataInizioCreazione));
                }

                // ToList fixes the result as a List<CPTInvii>, and m_cBtnPdf_Click reads
                // ItemsSource back as that type. Count() runs the query again and gives the same
                // number of items.
                m_cSmsGrid.ItemsSource = listInvii.ToList();
                m_cLblCount.Content = listInvii.Count();
            }
            catch (Exception ex)
            {
                 // Every error ends here, including FormatException from picker text that
                 // Convert.ToDateTime cannot parse. The error is shown in a message box and not
                 // passed to the caller.
                 MessageBox.Show("Errore nel filtro dei dati :" + ex.Message);
            }
        }

        private void m_cTxtSearchTesto_TextChanged(object sender, TextChangedEventArgs e)
        {
            FilterData();
        }

        private void m_cCmbSearchStato_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterData();
        }

        private void m_cCmbTipo_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterData();
        }

        private void m_cTxtSearchDataInizio_CalendarClosed(object sender, RoutedEventArgs e)
        {
            FilterData();
        }

        private void m_cTxtSearchDataFine_CalendarClosed(object sender, RoutedEventArgs e)
        {
            FilterData();
        }

        private void m_cChkPosticipati_Checked(object sender, RoutedEventArgs e)
        {
            OnPosticipatiChecked();
        }

        private void m_cChkPosticipati_Unchecked(object sender, RoutedEventArgs e)
        {
            OnPosticipatiChecked();
        }

        /// <summary>
        /// FilterData reads no checkbox state, so checking and unchecking both just run the same
        /// filter again.
        /// </summary>
        private void OnPosticipatiChecked()
        {
            try
            {
                FilterData();
            }
            catch (Exception ex)
            {
                FilterData();
            }
        }

        private void m_cCmbAzienda_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterData();
        }

        private void m_cBtnElimina_Click(object sender, MouseButtonEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                Status.eStato eStato = Status.eStato.SUCCESS;
                // An empty selection returns before the shared BIsDeleting flag is set. The
                // finally block still resets the cursor.
                if (m_cSmsGrid.SelectedItems.Count == 0)
                {
                    MessageBox.Show("Selezionare almeno un messaggio");
                    return;
                }
                // Marks the shared document as deleting while the confirmation is shown. OnElimina
                // also sets the flag and clears it in its own finally block.
                App.g_cDoc.BIsDeleting = true;

                String message = "Conferma Eliminazione " + "\n"
                + "Sei sicuro di procedere? Eliminando i messaggi non sarà più possibile ripristinarli.";

                string title = "BralaVel";
                MessageBoxButton buttons = MessageBoxButton.YesNo;
                MessageBoxImage icon = MessageBoxImage.Question;
                MessageBoxResult result = MessageBox.Show(message, title, buttons, icon);

                // Only Yes deletes anything. No skips straight to clearing the flag.
                if (result == MessageBoxResult.Yes)
                 {
                    List<CPTInvii> cListInviiDaEliminareFallitiSMSTrend;
                    List<CPTInvii> cListInviiDaEliminareFallitiBralaVel;
                    eStato = OnElimina(out cListInviiDaEliminareFallitiSMSTrend, out cListInviiDaEliminareFallitiBralaVel);
                    if (eStato != Status.eStato.SUCCESS)
                        throw new Exception("Custom error: " + eStato);

                    // Deleting sends changes the remaining credit, so the main window reloads it
                    // after a successful run.
                    App.g_cDoc.CMainWindow.OnAggiornaCrediti();

                }
                App.g_cDoc.BIsDeleting = false;
            }
            catch (Exception ex)
            {
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Deletes in two passes. The first pass checks every selected grid item. Items that are
        /// both IsEliminabile and IsMessaggioAzienda are kept; Inviato ones first go through
        /// DeleteInvioSmsTrendByIdSms, and any that fail there go to the first out list. The second
        /// pass deletes the local record and then its log, and removes the item from
        /// m_cObsListInvii only when both succeed. The method returns SUCCESS unless an exception
        /// occurs; in that case it shows a dialog and rethrows.
        /// </summary>
        private Status.eStato OnElimina(out List<CPTInvii> cListInviiDaEliminareFallitiSMSTrend, out List<CPTInvii> cListInviiDaEliminareFallitiBralaVel)
        {
           
            try
            {
                bool bAggiornaGrid = false;
                // The finally block clears this flag, so the flag is false when OnElimina returns,
                // even though the caller set it earlier.
                App.g_cDoc.BIsDeleting = true;
                cListInviiDaEliminareFallitiSMSTrend = new List<CPTInvii>();
                cListInviiDaEliminareFallitiBralaVel = new List<CPTInvii>();
                int iCont;
                iCont = m_cSmsGrid.SelectedItems.Count;

                m_cProgressBarDelete.Visibility = Visibility.Visible;
                m_cProgressBarDelete.Minimum = 0.0;
                // The bar advances one step for every selected item, including items that are
                // skipped. For example, 5 selected items with 2 eligible still run the bar from 1
                // to 5.
                m_cProgressBarDelete.Maximum = iCont;
                m_cProgressBarDelete.Value = 0;

                double cont = 0;
                UpdateProgressBarDelegate updPbDelegate = new UpdateProgressBarDelegate(m_cProgressBarDelete.SetValue);

                Status.eStato eStato = Status.eStato.SUCCESS;
                List<CPTInvii> cListInviiDaEliminare = new List<CPTInvii>();

                for (int i = 0; i < iCont; i++)
                {
                    cont++;
                    // Dispatcher.Invoke at Background priority lets pending higher-priority
                    // dispatcher work, including rendering, run first. This lets the bar repaint
                    // while the loop runs on the UI thread.
                    Dispatcher.Invoke(updPbDelegate,
                 System.Windows.Threading.DispatcherPriority.Background,
                 new object[] { ProgressBar.ValueProperty, cont });

                    // Items are read by index from SelectedItems. Nothing is removed from the list
                    // during this pass; removal happens only in the second pass, so the selection
                    // the loop walks does not change while it runs.
                    CPTInvii invio = m_cSmsGrid.SelectedItems[i] as CPTInvii;
                    if (invio == null)
                        continue;

                    if (invio.IsEliminabile() == true && invio.IsMessaggioAzienda() == true)
                    {
                        int iIndex = m_cSmsGrid.SelectedIndex;

                        eStato = Status.eStato.SUCCESS;
                        // Only items that were already sent need the DeleteInvioSmsTrendByIdSms
                        // call. Every other eligible item keeps SUCCESS and goes straight to the
                        // local delete queue.
                        if (invio.EStatoInvio == CPTInvii.eStato.Inviato)
                           eStato = CPTInviiMngr.DeleteInvioSmsTrendByIdSms(invio.CsIdSMS);

                        if (eStato != Status.eStato.SUCCESS)
                            cListInviiDaEliminareFallitiSMSTrend.Add(invio);
                        else
                        {
                            bAggiornaGrid = true;
                            cListInviiDaEliminare.Add(invio);
                        }
                    }
                    else
                    {
                        //SMS non eliminabile
                    }
                }

               

                // If the local record is deleted but the log delete (NID with kind "S") fails, the
                // item stays in m_cObsListInvii and is added to neither failure list.
                foreach (CPTInvii item in cListInviiDaEliminare)
                {
                    eStato = CPTInviiMngr.DeleteInvioSmsByIdSms(item.CsIdSMS);
                    if (eStato != Status.eStato.SUCCESS)
                        cListInviiDaEliminareFallitiBralaVel.Add(item);
                    else
                    {
                        eStato = CPTLogMngr.DeleteLogByIdInvio(item.NID, "S");
                        if (eStato != Status.eStato.SUCCESS)
                            continue;
                        m_cObsListInvii.Remove(item);
                    }   

                }
                m_cProgressBarDelete.Visibility = Visibility.Hidden;
                // bAggiornaGrid is true as soon as any item passed the first pass, even if its
                // local delete then failed. RefreshInterface reloads and refilters in either case.
                if (bAggiornaGrid)
                {
                    RefreshInterface();
                }

            }
            catch (Exception ex)
            {
                CustomControl.MessageBoxCst.ShowDlgException("BralaVel", ex);

                throw ex;
            }
            finally
            {
                App.g_cDoc.BIsDeleting = false;
            }

            return Status.eStato.SUCCESS;
        }

        /// <summary>
        /// Marketing maps to "M", Compleanni to "C", and every other value, Tutti included, to "P".
        /// FilterData calls this only when tipo is not Tutti.
        /// </summary>
        private string GetTypeSmsByTipologia(CPTInvii.eTipo eTipologia)
        {
            if (eTipologia == CPTInvii.eTipo.Marketing)
                return "M";
            else if (eTipologia == CPTInvii.eTipo.Compleanni)
                return "C";
            else
                return "P";
        }

        // find the index of the given row
        int FindRowIndex(DataGridRow row)
        {
            // Let the DataGrid do the work, We just want to know witch DataGrid
            DataGrid dataGrid = ItemsControl.ItemsControlFromItemContainer(row) as DataGrid;

            // Get the index
            int index = dataGrid.ItemContainerGenerator.IndexFromContainer(row);
            // IndexFromContainer returns -1 when the row is not a container of that grid. The row
            // must belong to a DataGrid, because the cast result is used without a null check.
            return index;
        }

        private void m_cChkSelectAll_Checked(object sender, RoutedEventArgs e)
        {
            // IsChecked.Value needs a non-null state, so the checkbox must not be left in the
            // three-state null value.
            if (m_cChkSelectAll.IsChecked.Value)
            {
                m_cSmsGrid.SelectAll();
            }
            else
            {
                m_cSmsGrid.UnselectAll();
            }

            // Marks the routed event handled so it does not bubble further up the tree.
            e.Handled = true;
        }

        private void m_cBtnRecovery_Click(object sender, MouseButtonEventArgs e)
        {
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                Status.eStato eStato = Status.eStato.SUCCESS;
                if (m_cSmsGrid.SelectedItems.Count == 0)
                {
                    MessageBox.Show("Selezionare almeno un messaggio");
                    return;
                }

                String message = "Sei sicuro di procedere?";
                string title = "Riaccodare i messaggi per essere riprocessati?";
                MessageBoxButton buttons = MessageBoxButton.YesNo;
                MessageBoxImage icon = MessageBoxImage.Question;
                MessageBoxResult result = MessageBox.Show(message, title, buttons, icon);

                // Only Yes calls OnRecover. OnRecover shows its own error dialog before it
                // rethrows.
                if (result == MessageBoxResult.Yes)
                {
                    List<CPTInvii> cRecoveredSmsFalliti;
                    eStato = OnRecover(out cRecoveredSmsFalliti);
                    if (eStato != Status.eStato.SUCCESS)
                        throw new Exception("Custom error: " + eStato);

                }
            }
            catch (Exception ex)
            {

            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Moves failed single-recipient sends back to the awaiting state through
        /// CPTInviiMngr.UpdateStatoAsInAttesa. Items the manager could not update go to the out
        /// list. The method returns SUCCESS unless an exception occurs, which it shows and
        /// rethrows. The grid is refreshed when at least one update succeeded.
        /// </summary>
        private Status.eStato OnRecover(out List<CPTInvii> cRecoveredSmsFalliti)
        {
            try
            {

                bool bAggiornaGrid = false;
                int iCont;
                iCont = m_cSmsGrid.SelectedItems.Count;

                m_cProgressBarDelete.Visibility = Visibility.Visible;
                m_cProgressBarDelete.Minimum = 0.0;
                m_cProgressBarDelete.Maximum = iCont;
                m_cProgressBarDelete.Value = 0;

                double cont = 0;

                UpdateProgressBarDelegate updPbDelegate = new UpdateProgressBarDelegate(m_cProgressBarDelete.SetValue);

                Status.eStato eStato = Status.eStato.SUCCESS;
                List<CPTInvii> cListInviiDaEliminare = new List<CPTInvii>();
                cRecoveredSmsFalliti = new List<CPTInvii>();

                for (int i = 0; i < iCont; i++)
                {
                    // As in OnElimina, the bar counts every selected item, whether or not it can
                    // be requeued.
                    cont++;
                    Dispatcher.Invoke(updPbDelegate,
                 System.Windows.Threading.DispatcherPriority.Background,
                 new object[] { ProgressBar.ValueProperty, cont });

                    CPTInvii invio = m_cSmsGrid.SelectedItems[i] as CPTInvii;
                    if (invio == null)
                        continue;

                  
                    //solo i falliti
                    if ( (invio.EStatoInvio == CPTInvii.eStato.Fallito || invio.EStatoInvio == CPTInvii.eStato.FallitoNoCredito) && invio.NCountDestinatari<=1)
                    {
                        int iIndex = m_cSmsGrid.SelectedIndex;

                       
                            eStato = CPTInviiMngr.UpdateStatoAsInAttesa(invio);

                        if (eStato != Status.eStato.SUCCESS)
                            cRecoveredSmsFalliti.Add(invio);
                        else
                             bAggiornaGrid = true;

                        // Get the row
                        DataGridRow row = (DataGridRow)m_cSmsGrid.ItemContainerGenerator.ContainerFromIndex(iIndex);
                        m_cSmsGrid.SelectedIndex = iIndex;

                        object o = m_cSmsGrid.Items[iIndex];
                        m_cSmsGrid.ScrollIntoView(o);

                        // We changed selection so next time we run
                        // through the loop we will get a different row.
                        if (row != null)
                            row.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));

                    }
                    else
                    {
                        //SMS non riciclabile
                    }
                }

             
                m_cProgressBarDelete.Visibility = Visibility.Hidden;

                if (bAggiornaGrid)
                {
                    RefreshInterface();
                }

            }
            catch (Exception ex)
            {
                // Hides the progress bar before the dialog appears, so it does not stay visible
                // after an error.
                m_cProgressBarDelete.Visibility = Visibility.Hidden;
                CustomControl.MessageBoxCst.ShowDlgException("BralaVel", ex);
                throw ex;
            }
            return Status.eStato.SUCCESS;
        }

        /// <summary>
        /// Walks up the visual tree one parent at a time and returns the first Window it finds. It
        /// returns null when the top of the tree is reached without finding one, for example when
        /// the control is not yet in a window.
        /// </summary>
        public static Window GetParentWindow(DependencyObject child)
        {
            DependencyObject parent = VisualTreeHelper.GetParent(child);

            if (parent == null)
                return null;

            // Find the parent Window
            Window parentWindow = parent as Window;
            if (parentWindow != null)
            {
                return parentWindow;
            }
            else
            {
                // Recursively call ourself to keep walking up the tree
                return GetParentWindow(parent);
            }
        }


        public void RefreshInterface()
        {
            // The selection is taken before the reload so it can be restored afterwards. The item
            // is matched by NID, so an item loaded again as a new instance is still found.
            CPTInvii invio = m_cSmsGrid.SelectedItem as CPTInvii;

            CPTInviiMngr.GetListInvii(ref m_cObsListInvii);
            FilterData();

            // Works on the items FilterData has just bound. An empty grid skips the loop, so
            // nothing is selected and Items[0] is never read.
            for (int i = 0; i < m_cSmsGrid.Items.Count; i++)
            {
                // ContainerFromIndex returns null for rows that virtualization has not created. In
                // that case only the focus move is skipped; selection and scrolling still happen.
                DataGridRow row = (DataGridRow)m_cSmsGrid.ItemContainerGenerator.ContainerFromIndex(i);

                object o = m_cSmsGrid.Items[i];
                CPTInvii item = o as CPTInvii;

                //Nessun elemento selezionato è il primo che seleziono d'ufficio nella view
                if (invio == null || item == null)
                {
                    m_cSmsGrid.SelectedIndex = 0;
                    m_cSmsGrid.ScrollIntoView(m_cSmsGrid.Items[0]);
                    if (row != null)
                        row.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                    return;
                }

                if (invio.NID == item.NID)
                {
                    m_cSmsGrid.SelectedItem = o;
                    m_cSmsGrid.ScrollIntoView(o);

                    if (row != null)
                        row.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));

                    return;
                }
            }
        }

        private void m_cBtnDetails_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (m_cSmsGrid.SelectedItem == null)
                    return;

                // The button sits inside a grid row, so its DataContext is that row's CPTInvii.
                // The dialog shows that item even when it is not the selected row.
                BralaVel.Class.CPTInvii current = ((FrameworkElement)sender).DataContext as BralaVel.Class.CPTInvii;
                if (current == null)
                    return;

                PTSmsDetailDlg cDlgSmsDetail = new PTSmsDetailDlg(current);
                cDlgSmsDetail.ShowDialog();
            }
            catch (Exception ex)
            {
               throw ex;
            }
        }

        private void m_cBtnScegliCampagna_Click(object sender, MouseButtonEventArgs e)
        {
            PTScegliCampagnaDlg cDlg = new PTScegliCampagnaDlg();
            cDlg.ShowDialog();

            // Tag and Text are updated only when the dialog returns true. Tag is the key
            // FilterData uses for the campaign filter; Text is only the label the user sees.
            Boolean bResult = cDlg.DialogResult.Value;
            if (!bResult)
                return;

            String csCampagna = cDlg.CurrentCampagna;
            m_cLblCampagna.Tag = csCampagna;
            m_cLblCampagna.Text = csCampagna;
            FilterData();
        }

         private void m_cBtnEliminaCampagna_Click(object sender, MouseButtonEventArgs e)
        {
			  // A null Tag turns off FilterData's campaign filter. "Nessuna" is display text only.
			  m_cLblCampagna.Tag = null;
            m_cLblCampagna.Text ="Nessuna";
            FilterData();
        }
         private void m_cBtnXls_Click(object sender, MouseButtonEventArgs e)
        {
            OnBtnXls();
        }
        /// <summary>
        /// Exports the grid as displayed, reading values from the realized cells' TextBlocks, so
        /// GetCell may scroll the grid to realize each row. The header goes in row 1 while row 0 is
        /// processed, and data starts in row 2; 3 rows × 8 columns fill A1:H4. An empty grid writes
        /// no header. Cells without a TextBlock, such as the details button column, and cells that
        /// can't be realized export as empty strings.
        /// </summary>
        private void OnBtnXls()
        {
            try
            {

                object misValue = System.Reflection.Missing.Value;

                // Starts a separate Excel instance through COM interop. Every cell write below is
                // a cross-process call.
                Excel.Application xlexcel = new Excel.ApplicationClass();
                Excel.Workbook xlWorkBook = xlexcel.Workbooks.Add(misValue);
                Excel.Worksheet xlWorkSheet = (Excel.Worksheet)xlWorkBook.Worksheets.get_Item(1);


                int iRow = 0;
                int iColumn = 0;

                for (iRow = 0; iRow <= m_cSmsGrid.Items.Count - 1; iRow++)
                {
                    for (iColumn = 0; iColumn <= m_cSmsGrid.Columns.Count - 1; iColumn++)
                    {
                        if (iRow == 0)
                        {
                            // The header object of each column is written, on the same pass as the
                            // first data row.
                            xlWorkSheet.Cells[iRow + 1, iColumn + 1] = m_cSmsGrid.Columns[iColumn].Header;
                        }

                        DataGridCell cell = GetCell((int)iRow, (int)iColumn);
 
                        TextBlock tb = cell != null ? cell.Content as TextBlock : null;
                        String  cValue=String.Empty;
                        if (tb != null)
                            cValue = tb.Text;

                            xlWorkSheet.Cells[iRow + 2, iColumn + 1] = cValue;
                    }

                }

                // Formats the header cells from A to G, seven columns, in bold at size 16.
                Microsoft.Office.Interop.Excel.Range range = xlWorkSheet.get_Range("a1", "g1");
                range.Font.Bold = true;
                range.Font.Size = 16;
                xlWorkSheet.StandardWidth = 20;

                // GetFullPath resolves the name against the process's current working directory,
                // and each export replaces the same file.
                String csFileName = System.IO.Path.GetFullPath("reportSms.xls");
                xlWorkBook.SaveAs(csFileName, Excel.XlFileFormat.xlWorkbookNormal, misValue, misValue, misValue, misValue, Excel.XlSaveAsAccessMode.xlExclusive, misValue, misValue, misValue, misValue, misValue);
                // Close is called with true, so the workbook is saved again on close. Quit then
                // ends the Excel process started above.
                xlWorkBook.Close(true, misValue, misValue);
                xlexcel.Quit();

                // The sheet, then the workbook, then the application are released, so the Excel
                // instance can exit once COM references are freed.
                releaseObject(xlWorkSheet);
                releaseObject(xlWorkBook);
                releaseObject(xlexcel);

                // Opens the saved file with the program Windows associates with .xls.
                System.Diagnostics.Process.Start(csFileName);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void releaseObject(object obj)
        {
            try
            {
                // Only runtime-callable wrappers are released; any other object is just skipped.
                // GC.Collect in finally runs after every call, including failed ones.
                if (System.Runtime.InteropServices.Marshal.IsComObject(obj))
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(obj);
                obj = null;
            }
            catch (Exception ex)
            {
                obj = null;
                MessageBox.Show("Exception Occured while releasing object " + ex.ToString());
            }
            finally
            {
                GC.Collect();
            }
        }

        public DataGridCell GetCell(int row, int column)
        {
            // Returns null when the row cannot be realized or has no DataGridCellsPresenter in its
            // visual tree.
            DataGridRow rowContainer = GetRow(row);

            if (rowContainer != null)
            {
                DataGridCellsPresenter presenter = GetVisualChild<DataGridCellsPresenter>(rowContainer);
                if (presenter == null)
                    return null;

                // try to get the cell but it may possibly be virtualized
                DataGridCell cell = (DataGridCell)presenter.ItemContainerGenerator.ContainerFromIndex(column);
                if (cell == null)
                {
                    // now try to bring into view and retreive the cell
                    m_cSmsGrid.ScrollIntoView(rowContainer, m_cSmsGrid.Columns[column]);
                    cell = (DataGridCell)presenter.ItemContainerGenerator.ContainerFromIndex(column);
                }
                return cell;
            }
            return null;
        }

        public DataGridRow GetRow(int index)
        {
            // Rows outside the viewport have no container. The fallback updates the layout,
            // scrolls the item into view and tries once more. The index must be less than
            // Items.Count, because Items[index] is read here.
            DataGridRow rowContainer = (DataGridRow)m_cSmsGrid.ItemContainerGenerator.ContainerFromIndex(index);
            if (rowContainer == null)
            {
                m_cSmsGrid.UpdateLayout();

                // try again...
                m_cSmsGrid.ScrollIntoView(m_cSmsGrid.Items[index]);

                rowContainer = (DataGridRow)m_cSmsGrid.ItemContainerGenerator.ContainerFromIndex(index);
            }
            return rowContainer;
        }

        /// traverse through the visual tree to find the first visual child of the given type
        public static T GetVisualChild<T>(Visual parent) where T : Visual
        {
            // Searches depth-first: each child's whole subtree is checked before its next sibling.
            // The result is null when no descendant is of type T.
            T child = default(T);

            int numVisuals = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < numVisuals; i++)
            {
                Visual v = (Visual)VisualTreeHelper.GetChild(parent, i);
                child = v as T;
                if (child == null)
                {
                    child = GetVisualChild<T>(v);
                }
                if (child != null)
                {
                    break;
                }
            }
            return child;
        }

        private void m_cBtnPdf_Click(object sender, MouseButtonEventArgs e)
        {

            // A4 turned to landscape. The file is created with FileMode.Create, so an existing
            // sms.pdf is overwritten.
            iTextSharp.text.Document doc = new iTextSharp.text.Document(PageSize.A4.Rotate());
            String cPdfFileName = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase);
            string filePath = "sms.pdf";
            PdfWriter.GetInstance(doc, new FileStream(filePath, FileMode.Create));
            doc.Open();

            PdfPTable bodyTable = new PdfPTable(7);
            bodyTable.TotalWidth = 750f;
            bodyTable.LockedWidth = true;

            // iText treats these widths as proportions of the locked 750 pt total. They add up to
            // 893, so the text column gets 300 × 750 / 893, about 252 pt.
            float[] widths = new float[] { 60f, 200f, 65f,100f, 68f, 300f, 100f };
            bodyTable.SetWidths(widths);

           // Both send-date pickers must hold text that parses as a date. Otherwise the exception
           // leaves this handler before the document is written.
           DateTime cDataInvioDa =Convert.ToDateTime(m_cTxtSearchDataInizio.Text);
           DateTime cDataInvioA =Convert.ToDateTime(m_cTxtSearchDataFine.Text);

           iTextSharp.text.Font font8 = new iTextSharp.text.Font();
           font8.Size = 14;
           font8.Color = BaseColor.Black;

           PdfPCell cellRiepilogo = new PdfPCell(new Phrase("Riepilogo Sms Inviati. Periodo: Da " + cDataInvioDa.ToShortDateString() + " a " + cDataInvioA.ToShortDateString() + " - Azienda: " + App.g_cDoc.CAziendaCorrente.CsNome, font8));
           cellRiepilogo.Colspan = 7;
           // In iText, alignment 1 means centered. The title cell spans all 7 columns, so it fills
           // the whole first row.
           cellRiepilogo.HorizontalAlignment = 1;
           cellRiepilogo.BackgroundColor = iTextSharp.text.BaseColor.LightGray;   

           bodyTable.AddCell(cellRiepilogo);

            
           // The cast succeeds once FilterData has bound a list. The rows follow that list's
           // order, not any sorting the user applied in the grid, because grid sorting changes the
           // view and not the source list.
           List<CPTInvii> listInvii = m_cSmsGrid.ItemsSource as List<CPTInvii>;
            font8 = new iTextSharp.text.Font();
            font8.Size = 14;
            font8.Color = BaseColor.Black;

            PdfPCell cellTipo = new PdfPCell(new Phrase("Tipo", font8));
            cellTipo.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

           
            PdfPCell cellDestinatario = new PdfPCell(new Phrase("Destinatario", font8));
            cellDestinatario.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

             PdfPCell cellNumero = new PdfPCell(new Phrase("Numero", font8));
            cellNumero.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

            PdfPCell cellCellulare = new PdfPCell(new Phrase("Cellulare", font8));
            cellCellulare.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

            PdfPCell cellTentativi = new PdfPCell(new Phrase("Tentativi", font8));
            cellTentativi.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

             PdfPCell cellTesto = new PdfPCell(new Phrase("Testo", font8));
            cellTesto.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

             PdfPCell cellData = new PdfPCell(new Phrase("Data", font8));
            cellData.BackgroundColor =iTextSharp.text.BaseColor.LightGray;

          


            bodyTable.AddCell(cellTipo);
            bodyTable.AddCell(cellDestinatario);
            bodyTable.AddCell(cellNumero);
            bodyTable.AddCell(cellCellulare);
            bodyTable.AddCell(cellTentativi);
            bodyTable.AddCell(cellTesto);
            bodyTable.AddCell(cellData);

            foreach (CPTInvii cCPTInvio in listInvii)
            {
                bodyTable.AddCell(cCPTInvio.CsTypeSms);
                bodyTable.AddCell(cCPTInvio.CsDescCli_Codice);
                bodyTable.AddCell(cCPTInvio.NCountDestinatari.ToString());
                bodyTable.AddCell(cCPTInvio.CsCell);
                bodyTable.AddCell(cCPTInvio.NTentativi.ToString());
                bodyTable.AddCell(cCPTInvio.CsTesto);
                bodyTable.AddCell(cCPTInvio.CData.ToShortDateString());

            }
            doc.Add(bodyTable);
            doc.Close();

            // The relative path resolves against the working directory and opens in the default
            // PDF viewer.
            System.Diagnostics.Process.Start(filePath);
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Setting each control from the shared state can trigger its own handler and run
            // FilterData along the way. The final call below filters once more, with every value
            // restored.
            m_cTxtSearchCliente.Text = App.g_cDoc.CSMSIntStatus.CsCliente;
            m_cTxtSearchTesto.Text = App.g_cDoc.CSMSIntStatus.CsTesto;
            DateTime cData = App.g_cDoc.CSMSIntStatus.CDataDaInvio;
             m_cTxtSearchDataInizio.SelectedDate = App.g_cDoc.CSMSIntStatus.CDataDaInvio;
             m_cTxtSearchDataFine.SelectedDate = App.g_cDoc.CSMSIntStatus.CDataAInvio;
             m_cTxtSearchDataInizioCreazione.SelectedDate = App.g_cDoc.CSMSIntStatus.CDataDaCrea;
             m_cTxtSearchDataFineCreazione.SelectedDate = App.g_cDoc.CSMSIntStatus.CDataACrea;

             m_cCmbSearchStato.SelectedItem = App.g_cDoc.CSMSIntStatus.KStato;
             m_cCmbTipo.SelectedItem = App.g_cDoc.CSMSIntStatus.KTipo;

            FilterData();
        }

        /// <summary>
        /// Saves the filter into App.g_cDoc.CSMSIntStatus for the next Loaded. Empty date pickers
        /// leave the stored dates unchanged. Both combos must have a selection, because
        /// SelectedItem is unboxed directly.
        /// </summary>
        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            App.g_cDoc.CSMSIntStatus.CsCliente = m_cTxtSearchCliente.Text;
            App.g_cDoc.CSMSIntStatus.CsTesto = m_cTxtSearchTesto.Text;
            if (m_cTxtSearchDataInizio.SelectedDate.HasValue) 
                App.g_cDoc.CSMSIntStatus.CDataDaInvio = m_cTxtSearchDataInizio.SelectedDate.Value;
            if (m_cTxtSearchDataFine.SelectedDate.HasValue) 
                App.g_cDoc.CSMSIntStatus.CDataAInvio = m_cTxtSearchDataFine.SelectedDate.Value;
            if (m_cTxtSearchDataInizioCreazione.SelectedDate.HasValue) 
                App.g_cDoc.CSMSIntStatus.CDataDaCrea = m_cTxtSearchDataInizioCreazione.SelectedDate.Value;
            if (m_cTxtSearchDataFineCreazione.SelectedDate.HasValue) 
                App.g_cDoc.CSMSIntStatus.CDataACrea = m_cTxtSearchDataFineCreazione.SelectedDate.Value;
            App.g_cDoc.CSMSIntStatus.KStato = (CPTInvii.eStato)m_cCmbSearchStato.SelectedItem;
            App.g_cDoc.CSMSIntStatus.KTipo = (CPTInvii.eTipo)m_cCmbTipo.SelectedItem;
        }

        /// <summary>
        /// Runs the filter again when the creation-start calendar closes; the creation-end handler
        /// below does the same.
        /// </summary>
        private void m_cTxtSearchDataInizioCreazione_CalendarClosed(object sender, RoutedEventArgs e)
        {
            try
            {
                FilterData();
            }
            catch (Exception ex)
            {
                FilterData();
            }

        }

        private void m_cTxtSearchDataFineCreazione_CalendarClosed(object sender, RoutedEventArgs e)
        {
            try
            {
                FilterData();
            }
            catch (Exception ex)
            {
                FilterData();
            }
        }

        private void m_cSmsGrid_LoadingRow(object sender, DataGridRowEventArgs e)
        {
            try
            {

                // A row's DataContext is its CPTInvii. Rows whose send date is earlier than the
                // current time are shown in bold.
                CPTInvii cInvio = e.Row.DataContext as CPTInvii;
                if (cInvio != null)
                {
                    if (cInvio.CData < DateTime.Now)
                    {
                        e.Row.FontWeight = FontWeights.Bold; 
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure while loading a row is logged and shown in a dialog, and the exception
                // does not escape the event.
                Utility.PTLogSupp.WriteLogException(ex);
                BralaVel.CustomControl.MessageBoxCst.ShowDlgException("BralaVel", ex);
            }
        }

       


    }
}
