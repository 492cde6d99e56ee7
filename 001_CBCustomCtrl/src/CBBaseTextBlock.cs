using System;
using System.Windows.Controls;
using System.Windows;

namespace CBCustomCtrl
{
    /// <summary>
    /// Custom TextBlock per la gestione dei controlli e la validazione del TextBlock base
    /// </summary>
    public class CBBaseTextBlock : TextBlock
    {
        //--------------------------------------------------------------
        // Proprieta'
        //--------------------------------------------------------------
        /// <summary>
        /// Proprieta' di tipologia controllo per il binding
        /// Default = senza sfondo
        /// Detail  = con sfondo grigio
        /// </summary>
        public static DependencyProperty ETypeProp = DependencyProperty.Register("ETypeLabel", typeof(eType), typeof(TextBlock));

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
        /// Costruttore per l'istanziazione di CBBaseTextBlock
        /// </summary>
        public CBBaseTextBlock()
        {
            // TextBlock type Default means ClearFields leaves its text alone; only Detail text
            // blocks are cleared.
            EType = eType.Default;
        }
    }
}
