/*
 * Code-behind for a WPF user control: the constructor builds the layout from the XAML, and the
 * markup attaches the private handlers for the client search box, the start and end date pickers
 * and the delete and edit buttons, since no code here subscribes them.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Windows.Threading;

namespace BralaVel.UserCtrl
{
    /// <summary>
    /// Interaction logic for PTAppuntamentiUC.xaml
    /// </summary>
    public partial class PTAppuntamentiUC : UserControl
    {
        public PTAppuntamentiUC()
        {
            // Loads the compiled XAML and creates the named elements, so any code that touches
            // them must come after this call.
            InitializeComponent();
        }

        private void m_cTxtSearchCliente_TextChanged(object sender, TextChangedEventArgs e)
        {
            
        }

        private void m_cTxtSearchDataInizio_CalendarClosed(object sender, RoutedEventArgs e)
        {
           

        }

        private void m_cTxtSearchDataFine_CalendarClosed(object sender, RoutedEventArgs e)
        {

         
        }

        /// <summary>
        /// Takes MouseButtonEventArgs, so the markup must attach it to a mouse-button event such as
        /// MouseDown, not to Button.Click.
        /// </summary>
        private void m_cBtnElimina_Click(object sender, MouseButtonEventArgs e)
        {

        }

        private void m_cBtnEdit_Click(object sender, RoutedEventArgs e)
        {
            
        }

        
    }
}
