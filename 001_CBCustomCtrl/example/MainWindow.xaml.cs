using System;
using System.Windows;
using CBCustomCtrl;

namespace CBCustomCtrlExample
{
    /// <summary>
    /// Example of the CBCustomCtrl fields: "Valida" checks the form (a popup shows the first
    /// invalid field for 2 seconds), "Pulisci" empties the Detail fields.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }

        private void OnValidate(object sender, RoutedEventArgs e)
        {
            if (CBValidateEngine.IsValid(m_cForm, 2))
                MessageBox.Show("Dati validi");
        }

        private void OnClear(object sender, RoutedEventArgs e)
        {
            CBClearFieldViewEngine.ClearFields(m_cForm);
        }

        [STAThread]
        public static void Main()
        {
            new Application().Run(new MainWindow());
        }
    }
}
