using System;
using System.Windows.Controls;
using System.Windows;

namespace CBCustomCtrl
{
    /// <summary>
    /// Custom Label per la gestione dei controlli e la validazione dell'Label base
    /// </summary>
    public class CBBaseLabel : Label
    {
        //--------------------------------------------------------------
        // Proprieta'
        //--------------------------------------------------------------
        /// <summary>
        /// Proprieta' di tipologia controllo per il binding
        /// Default = senza sfondo
        /// Detail  = con sfondo grigio
        /// </summary>
        public static DependencyProperty ETypeProp = DependencyProperty.Register("ETypeLabel", typeof(eType), typeof(Label));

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
        // Costruttore
        //--------------------------------------------------------------
        /// <summary>
        /// Costruttore per l'istanziazione di CBBaseLabel
        /// </summary>
        public CBBaseLabel()
        {
            // Label type Default means ClearFields leaves its content alone; only Detail labels
            // are cleared.
            EType = eType.Default;
        }
    }
}
