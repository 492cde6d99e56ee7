using System.Windows.Controls;
using System.Windows;

namespace CBCustomCtrl
{
    /// <summary>
    /// Custom TextBox per la gestione dei controlli e la validazione del TextBox base
    /// </summary>
    public partial class CBBaseValTextBox : TextBox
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
            DependencyProperty.Register("BIsValid", typeof(bool), typeof(TextBox));
      
        /// <summary>
        /// Proprieta' di tipologia controllo per il binding
        /// Default = senza sfondo
        /// Detail  = con sfondo grigio
        /// </summary>
        public static DependencyProperty ETypeProp =
            DependencyProperty.Register("EType", typeof(eType), typeof(TextBox));

        /// <summary>
        /// Campo della proprieta' EType secondo la convenzione di denominazione
        /// </summary>
        public static DependencyProperty ETypeProperty = ETypeProp;
        
        /// <summary>
        /// Istanza privata del tipo di validazione
        /// </summary>
        private eValidation m_eValidation = eValidation.None;

        //--------------------------------------------------------------
        // Enum (Tipologia di controllo)
        //--------------------------------------------------------------
        public enum eType { Default, Detail }

        //--------------------------------------------------------------
        // Costruttore
        // --------------------------------------------------
        /// <summary>
        /// Costruttore per l'istanziazione di CBBaseValTextBox
        /// </summary>
        public CBBaseValTextBox()
        {
            // The control starts as not valid, so IsValid must call ValidateField on it before its
            // state can be trusted.
            BIsValid = false;
            // Type Detail marks the field to be emptied by ClearFields, and Default leaves it as
            // it is.
            EType = eType.Default;
        }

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
            /// Stringa numerica con segno
            /// </summary>
            NumericSigned = 1, 
            
            /// <summary>
            /// Stringa numerica
            /// </summary>
            Numeric = 2, 
            
            /// <summary>
            /// Caseli che contiene lettere
            /// </summary>
            Letter = 3, 
            
            /// <summary>
            /// Caselle che accettano solo numeri che non siano vuote
            /// </summary>
            NumericNotEmpty = 4, 
            
            /// <summary>
            /// Caselle che accettano solo lettere che non siano vuote
            /// </summary>
            LetterNotEmpty = 5, 
            
            /// <summary>
            /// Stringa non vuota
            /// </summary>
            NotEmpty = 6, 
            
            /// <summary>
            /// Caselle che accettano solo decimali che non siano vuote
            /// </summary>
            DecimalNotEmpty = 7, 
            
            /// <summary>
            /// Caselle che accettano solo decimali
            /// </summary>
            Decimal = 8, 
            
            /// <summary>
            /// Caselle che accettano solo date che non siano vuote
            /// </summary>
            DateTimeNotEmpty = 9,
            
            /// <summary>
            /// Caselle che accettano solo date
            /// </summary>
            DateTime = 10,
        }
    }
}
