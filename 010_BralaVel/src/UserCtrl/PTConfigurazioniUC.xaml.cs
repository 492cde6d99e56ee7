/*
 * Code-behind for a WPF configuration control: the constructor builds the layout from the XAML,
 * and pressing the save image shows a confirmation message box.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using BralaVel.Utility;
using Xceed.Wpf.Toolkit;

namespace BralaVel.UserCtrl
{
    /// <summary>
    /// Interaction logic for PTConfigurazioniUC.xaml
    /// </summary>
    public partial class PTConfigurazioniUC : UserControl
    {
        public PTConfigurazioniUC()
        {
            InitializeComponent();

           
        }

        private void m_cImgSave_MouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
               
               
                // Fully qualified because both System.Windows and Xceed.Wpf.Toolkit are imported
                // and each defines a MessageBox type, so the bare name would be ambiguous.
                System.Windows.MessageBox.Show("Le nuove impostazioni sono state salvate e pubblicate");
            } 
            catch(Exception ex)
            {
                throw ex;
            }
            
            
        }
    }
}
