using System;
using System.Windows;

namespace CBCustomCtrl
{
    /// <summary>
    /// Classe per la pulizia dei campi dalla view
    /// </summary>
    public class CBClearFieldViewEngine
    {
        /// <summary>
        /// Metodo per la pulizia dei campi
        /// </summary>
        /// <param name="cCrl">Nome del controllo</param>
        /// <returns>bool
        /// true  = pulizia eseguita
        /// </returns>
        public static bool ClearFields(DependencyObject cCrl)
        {
            if (cCrl == null)
                throw new Exception("Custom Error: Control required");

            // The walk is recursive and depth first, and a null child stops it with true, skipping
            // later siblings.
            foreach (object cObj in LogicalTreeHelper.GetChildren(cCrl))
            {
                if (cObj == null)
                    return true;

                if (cObj is DependencyObject)
                {
                    // Children are cleared first, then the control itself if it has type Detail.
                    ClearFields((DependencyObject)cObj);

                    if (cObj is CBBaseValTextBox)
                    {
                        CBBaseValTextBox cText = (CBBaseValTextBox)cObj;

                        // Se textbox di tipo detail
                        if (cText.EType == CBBaseValTextBox.eType.Detail)
                            cText.Text = string.Empty;
                    }
                    if (cObj is CBBaseValComboBox)
                    {
                        CBBaseValComboBox cComboBox = (CBBaseValComboBox)cObj;

                        // Se combobox di tipo detail
                        if (cComboBox.EType == CBBaseValComboBox.eType.Detail)
                            cComboBox.SelectedIndex = -1;
                    }
                    if (cObj is CBBaseValDatePicker)
                    {
                        CBBaseValDatePicker cDatePicker = (CBBaseValDatePicker)cObj;

                        // Se datepicker di tipo detail
                        if (cDatePicker.EType == CBBaseValDatePicker.eType.Detail)
                            cDatePicker.Text = string.Empty;
                    }
                    if (cObj is CBBaseValCheckBox)
                    {
                        CBBaseValCheckBox cCheckBox = (CBBaseValCheckBox)cObj;

                        // Se checkbox di tipo detail
                        if (cCheckBox.EType == CBBaseValCheckBox.eType.Detail)
                            cCheckBox.IsChecked = false;
                    }
                    if (cObj is CBBaseLabel)
                    {
                        CBBaseLabel cLabel = (CBBaseLabel)cObj;

                        // Se label di tipo detail
                        if (cLabel.EType == CBBaseLabel.eType.Detail)
                            cLabel.Content = string.Empty;
                    }
                    if (cObj is CBBaseTextBlock)
                    {
                        CBBaseTextBlock cTextBlock = (CBBaseTextBlock)cObj;

                        // Se textblock di tipo detail
                        if (cTextBlock.EType == CBBaseTextBlock.eType.Detail)
                            cTextBlock.Text = string.Empty;
                    }
                }
            }
            return true;
        }
    }
}
