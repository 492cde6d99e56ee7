using System;
using System.Windows;
using Microsoft.Windows.Controls;
using Microsoft.Windows.Controls.Primitives;
using System.Reflection;

namespace CBCustomCtrl
{
    /// <summary>
    /// Custom DatePicker per la gestione dei controlli e la validazione del DatePicker base
    /// </summary>
    public class CBBaseValDatePicker : DatePicker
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
                                                DependencyProperty.Register("BIsValid", typeof(bool), typeof(System.Windows.Controls.DatePicker));

        /// <summary>
        /// Proprieta' di tipologia controllo per il binding
        /// Default = senza sfondo
        /// Detail  = con sfondo grigio
        /// </summary>
        public static DependencyProperty ETypeProp = DependencyProperty.Register("ETypeLabel", typeof(eType), typeof(System.Windows.Controls.DatePicker));

        /// <summary>
        /// Istanza privata del tipo di validazione
        /// </summary>
        private eValidation m_eValidation = eValidation.None;

        /// <summary>
        /// The private _textBox field of the toolkit DatePicker is reached through reflection, and
        /// it is null if the field is not found.
        /// </summary>
        FieldInfo _textboxFieldInfo;
        DatePickerTextBox _dateTextBox;

        /// <summary>
        /// Stato di validita' del controllo
        /// </summary>
        public bool BIsValid
        {
            get { return (bool)GetValue(BIsValidProperty); }
            set { SetValue(BIsValidProperty, value); }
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
            get { return (eType)GetValue(ETypeProp); }
            set { SetValue(ETypeProp, value); }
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
            /// Stringa non vuota
            /// </summary>
            NotEmpty = 1
        }

        //--------------------------------------------------------------
        // Costruttore
        //--------------------------------------------------------------
        /// <summary>
        /// Costruttore per l'istanziazione di CBBaseValDatePicker
        /// </summary>
        public CBBaseValDatePicker()
        {
            // The control starts as not valid until ValidateField runs on it.
            BIsValid = false;
            EType = eType.Default;

            // PreviewTextInput lets a keystroke be blocked before it reaches the text box.
            this.PreviewTextInput += new System.Windows.Input.TextCompositionEventHandler(CBBaseValDatePicker_PreviewTextInput);
            this.LostFocus += new RoutedEventHandler(CBBaseValDatePicker_LostFocus);
        }

        //--------------------------------------------------------------
        // Stile della casella di testo del Datepicker
        //--------------------------------------------------------------
        private void CBBaseValDatePicker_LostFocus(object sender, RoutedEventArgs e)
        {
            UpdateStyle();
        }

        protected override void OnRender(System.Windows.Media.DrawingContext drawingContext)
        {
            base.OnRender(drawingContext);
            // The style is refreshed on every render, so the placeholder returns whenever no date
            // is selected.
            UpdateStyle();
        }

        private void UpdateStyle()
        {
            _textboxFieldInfo = typeof(DatePicker).GetField("_textBox", BindingFlags.NonPublic | BindingFlags.Instance);

            if (_textboxFieldInfo != null)
            {
                // The text box can still be null before the template is applied, and this line
                // does not check it.
                _dateTextBox = (DatePickerTextBox)_textboxFieldInfo.GetValue(this);
                PropertyInfo watermarkpropertyinfo = typeof(DatePickerTextBox).GetProperty("Watermark", BindingFlags.NonPublic | BindingFlags.Instance);

                // The placeholder style and text are set only when there is no selected date; a
                // selected date leaves the text box untouched.
                if (!this.SelectedDate.HasValue)
                {
                    // The MyDatePickerBox resource must be reachable from this control, or
                    // FindResource throws.
                    _dateTextBox.Style = new Style(typeof(DatePickerTextBox), (Style)this.FindResource("MyDatePickerBox"));
                    _dateTextBox.Text = "Seleziona data...";
                }
            }
        }

        /// <summary>
        /// Evento di digitazione, inserisce la logica di verifica
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CBBaseValDatePicker_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            // The sender is cast directly, so this handler must be attached only to a
            // CBBaseValDatePicker.
            CBBaseValDatePicker cDP = (CBBaseValDatePicker)sender;

            // Chiamata alla funzione di validazione del campo
            CBValidateEngine.ValidateField(cDP, cDP.SelectedDate);

            // Input is blocked when the field is not valid; an empty date is not a reason to
            // block, since the keystroke is what fills it.
            if (!cDP.BIsValid && cDP.SelectedDate.HasValue)
                e.Handled = true;
            else
                e.Handled = false;
        }
    }
}
