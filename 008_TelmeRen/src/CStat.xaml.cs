using System.Windows;
using System.Windows.Controls;

namespace TelmeRen
{
    /// <summary>
    /// Logica di interazione per CStat.xaml
    /// </summary>
    public partial class CStat : UserControl
    {
        /// <summary>
        /// The code-behind holds no logic; the layout shows the counters of the view model.
        /// </summary>
        public CStat()
        {
            InitializeComponent();
        }
    }
}
