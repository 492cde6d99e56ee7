using System.Windows;
using System.Windows.Controls;

namespace CBCustomCtrl
{
    /// <summary>
    /// Custom CheckBox per la gestione dei controlli e la validazione del CheckBox base
    /// </summary>
    public class CBBaseValCheckBox : CheckBox
    {
        public static DependencyProperty BIsValidProperty = DependencyProperty.Register("BIsValid", typeof(bool), typeof(CheckBox));

        public static DependencyProperty ETypeProp = DependencyProperty.Register("ETypeLabel", typeof(eType), typeof(CheckBox));

        private eValidation m_eValidation = eValidation.None;

        public enum eType { Default, Detail }

        /// <summary>
        /// None = nessuna validazione, Checked = la casella deve essere spuntata
        /// </summary>
        public enum eValidation { None = 0, Checked = 1 }

        public CBBaseValCheckBox()
        {
            BIsValid = false;
            EType = eType.Default;
        }

        public bool BIsValid
        {
            get { return (bool)GetValue(BIsValidProperty); }
            set { SetValue(BIsValidProperty, value); }
        }

        public eValidation EValidation
        {
            get { return m_eValidation; }
            set { m_eValidation = value; }
        }

        public eType EType
        {
            get { return (eType)GetValue(ETypeProp); }
            set { SetValue(ETypeProp, value); }
        }
    }
}
