using System;
using System.Windows.Controls;
using System.Windows;

namespace CBCustomCtrl
{
    /// <summary>
    /// Custom ComboBox per la gestione dei controlli e la validazione del ComboBox base
    /// </summary>
    public class CBBaseValComboBox : ComboBox
    {
        //--------------------------------------------------------------
        // Proprieta'
        //--------------------------------------------------------------
        /// <summary>
        /// Proprieta' di validazione per il binding
        /// False = non valido
        /// True = valido
        /// </summary>
        public static DependencyProperty BIsValidProperty =
                                                DependencyProperty.Register("BIsValid", typeof(bool), typeof(ComboBox));

        /// <summary>
        /// Proprieta' di tipologia controllo per il binding
        /// Default = senza sfondo
        /// Detail  = con sfondo grigio
        /// </summary>
        public static DependencyProperty ETypeProp = DependencyProperty.Register("ETypeLabel", typeof(eType), typeof(ComboBox));

        /// <summary>
        /// Istanza privata del tipo di validazione
        /// </summary>
        private eValidation m_eValidation = eValidation.None;

        /// <summary>
        /// Stato di validita' del controllo
        /// </summary>
        public bool BIsValid
        {
            get { return (bool)this.GetValue(BIsValidProperty); }
            set { this.SetValue(BIsValidProperty, value); }
        }

        /// <summary>
        /// Tipo di validazione del controllo
        /// </summary>
        public eValidation EValidation
        {
            get { return m_eValidation; }
            set { m_eValidation = value; }
        }

        /// <summary>
        /// Tipologia del controllo
        /// </summary>
        public eType EType
        {
            get { return (eType)this.GetValue(ETypeProp); }
            set { this.SetValue(ETypeProp, value); }
        }

        //--------------------------------------------------------------
        // Enum (Tipologia di controllo)
        //--------------------------------------------------------------
        public enum eType { Default, Detail }

        //--------------------------------------------------------------
        // Enum (Validazione del controllo)
        //--------------------------------------------------------------
        public enum eValidation
        {
            /// <summary>
            /// Nessuna validazione
            /// </summary>
            None = 0,

            /// <summary>
            /// Stringa numerica
            /// </summary>
            Numeric = 1,

            /// <summary>
            /// Caseli che contiene lettere
            /// </summary>
            Letter = 2,

            /// <summary>
            /// Caselle che accettano solo numeri che non siano vuote
            /// </summary>
            NumericNotEmpty = 3,

            /// <summary>
            /// Caselle che accettano solo lettere che non siano vuote
            /// </summary>
            LetterNotEmpty = 4,

            /// <summary>
            /// Stringa non vuota
            /// </summary>
            NotEmpty = 5
        }

        //--------------------------------------------------------------
        // Costruttore
        //--------------------------------------------------------------
        /// <summary>
        /// Costruttore per l'istanziazione di CBBaseValComboBox
        /// </summary>
        public CBBaseValComboBox()
        {
            // The control starts as not valid until a validation sets the flag.
            BIsValid = false;
            EType = eType.Default;

            this.PreviewTextInput += new System.Windows.Input.TextCompositionEventHandler(CBBaseValComboBox_PreviewTextInput);
        }

        /// <summary>
        /// Evento di digitazione, inserisce la logica di verifica
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CBBaseValComboBox_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            CBBaseValComboBox cCB = (CBBaseValComboBox)sender;

            // Chiamata alla funzione di validazione del campo
            CBValidateEngine.ValidateField(cCB, e.Text);

            // A keystroke that fails the rule is swallowed by marking the event as handled.
            if (!cCB.BIsValid)
                e.Handled = true;
            else
                e.Handled = false;
        }
    }
}
