/*
 * Walks a control's logical tree and checks the custom input controls in it, along with the cells
 * of any toolkit DataGrid it meets. IsValid recurses depth-first and stops at the first failure.
 * On a failure it shows a popup through CBPopUpSupp, moves focus to the failing field and returns
 * false. The ValidateField overloads set a control's BIsValid from its EValidation rule, using the
 * CBValidation helpers for text rules. The controls' own preview-input handlers call these
 * overloads too. Every method logs a caught exception through CBLogSupp and throws it again.
 */
using System;
using System.Windows.Controls;
using Microsoft.Windows.Controls;
using System.Windows;
using CBUtils;

namespace CBCustomCtrl
{
    /// <summary>
    /// Classe di validazione per i controlli del FormUI
    /// </summary>
    public class CBValidateEngine
    {

        /// <summary>
        /// Every public method here is static, so callers never need an instance; this constructor
        /// does nothing.
        /// </summary>
        public CBValidateEngine()
        {
        }

        /// <summary>
        /// Metodo di validazione per le caselle di testo
        /// </summary>
        /// <param name="cCrl">Nome del controllo</param>
        /// <param name="dDurationInfoPopUp">Durata del popup in secondi</param>
        /// <returns>bool
        /// true  = campo valido
        /// false = campo non valido
        /// </returns>
        public static bool IsValid(DependencyObject cCrl, double dDurationInfoPopUp)
        {
            // The recursion below only ever passes non-null children, so this check can only fire
            // on the caller's own argument.
            if (cCrl == null)
                throw new Exception("Custom Error: Control required");

            // The duration becomes the popup storyboard length in seconds, so zero or negative
            // values are rejected before any field is examined.
            if (dDurationInfoPopUp <= 0)
                throw new Exception("Custom Error: dDurationInfoPopUp invalid");

            try
            {
                // A DataGrid's cells are checked before its logical children, so a cell error is
                // reported and ends the walk before any child control is looked at.
                if (cCrl is Microsoft.Windows.Controls.DataGrid)
                {
                    Microsoft.Windows.Controls.DataGrid cDataGrid = (Microsoft.Windows.Controls.DataGrid)cCrl;
                    if (!ValidateDataGrid(cDataGrid, dDurationInfoPopUp))
                        return false;
                }

                // Depth-first order: each child's descendants are validated before the child
                // itself. For example, in a panel holding text box A, then a group holding text
                // box B, A is reported before B.
                foreach (object cObj in LogicalTreeHelper.GetChildren(cCrl))
                {
                    // A null child ends the loop at this level with success, and later siblings at
                    // this level are not examined.
                    if (cObj == null)
                        return true;

                    // Children that are not dependency objects, such as plain string content, are
                    // neither validated nor descended into.
                    if (cObj is DependencyObject)
                    {
                        // A false from any descendant is passed straight up the stack, so one call
                        // shows at most one popup.
                        if (!IsValid((DependencyObject)cObj, dDurationInfoPopUp))
                            return false;

                        if (cObj is CBBaseValTextBox)
                        {
                            // The text box is checked against its whole current Text, unlike the
                            // preview handler, which passes only the typed characters.
                            CBBaseValTextBox cText = (CBBaseValTextBox)cObj;

                            // Validazione del campo
                            ValidateField(cText, cText.Text);

                            if (!cText.BIsValid)
                            {
                                // The required-field text is the default message; only the two
                                // date rules replace it with a format message.
                                string csErrDescription= "Campo obbligatorio";
                                if (cText.EValidation == CBBaseValTextBox.eValidation.DateTime ||
                                    cText.EValidation == CBBaseValTextBox.eValidation.DateTimeNotEmpty )
                                   csErrDescription = "Formato data non corretto";

                                // ShowInfoPopup opens its window with ShowDialog, so this call
                                // blocks until the storyboard finishes and closes the popup.
                                CBPopUpSupp.ShowInfoPopup(cText, 300, 150, "Errore Validazione", csErrDescription, dDurationInfoPopUp,
                                    System.Windows.Media.Color.FromRgb(252, 255, 4));
                                // Focus moves to the failing field only after the popup has
                                // closed.
                                cText.Focus();
                                return false;
                            }
                        }
                        // The combo box is judged on its displayed Text, not on SelectedItem.
                        if (cObj is CBBaseValComboBox)
                        {
                            CBBaseValComboBox cComboBox = (CBBaseValComboBox)cObj;

                            // Validazione del campo
                            ValidateField(cComboBox, cComboBox.Text);

                            if (!cComboBox.BIsValid)
                            {
                                CBPopUpSupp.ShowInfoPopup(cComboBox, 300, 150, "Errore Validazione", "Campo obbligatorio", dDurationInfoPopUp,
                                    System.Windows.Media.Color.FromRgb(252, 255, 4));
                                cComboBox.Focus();
                                return false;
                            }
                        }
                        // Date pickers are judged on SelectedDate, so text typed in the box that
                        // has not become a date counts as empty.
                        if (cObj is CBBaseValDatePicker)
                        {
                            CBBaseValDatePicker cDatePicker = (CBBaseValDatePicker)cObj;

                            // Validazione del campo
                            ValidateField(cDatePicker, cDatePicker.SelectedDate);

                            if (!cDatePicker.BIsValid)
                            {
                                CBPopUpSupp.ShowInfoPopup(cDatePicker, 300, 150, "Errore Validazione", "Campo obbligatorio", dDurationInfoPopUp,
                                      System.Windows.Media.Color.FromRgb(252, 255, 4));
                                cDatePicker.Focus();
                                return false;
                            }
                        }
                        // The check box overload takes no value, because the rule reads IsChecked
                        // from the control itself.
                        if (cObj is CBBaseValCheckBox)
                        {
                            CBBaseValCheckBox cCheckBox = (CBBaseValCheckBox)cObj;

                            // Validazione del campo
                            ValidateField(cCheckBox);

                            if (!cCheckBox.BIsValid)
                            {
                                CBPopUpSupp.ShowInfoPopup(cCheckBox, 300, 150, "Errore Validazione", "Campo obbligatorio", dDurationInfoPopUp,
                                      System.Windows.Media.Color.FromRgb(252, 255, 4));
                                cCheckBox.Focus();
                                return false;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Each recursive level has its own catch. An exception raised three levels deep is
                // therefore logged three times on its way out.
                CBLogSupp.SetLogException(ex);
                throw ex;
            }
            // This is reached when every child passed or the control has no logical children.
            return true;
        }

        /// <summary>
        /// Metodo di validazione per le grid
        /// </summary>
        /// <param name="cGrid">Grid</param>
        /// <param name="dDurationInfoPopUp">Durata del popup in secondi</param>
        /// <returns>bool</returns>
        private static bool ValidateDataGrid(Microsoft.Windows.Controls.DataGrid cGrid, double dDurationInfoPopUp)
        {
            // Only IsValid calls this, after a type test, so a null grid can only come from a
            // direct call.
            if (cGrid == null)
                throw new Exception("Custom Error: object required");

            try
            {
                // Rows form the outer loop and columns the inner one. With errors at row 0, column
                // 2 and at row 1, column 0, the row 0 error is the one reported.
                for (int i = 0; i < cGrid.Items.Count; i++)
                {
                    for (int x = 0; x < cGrid.Columns.Count; x++)
                    {
                        FrameworkElement cElement = null;

                        // Recupero la casella di testo
                        if (cGrid.Columns[x].GetCellContent(cGrid.Items[i]) != null)
                        {
                            // GetCellContent can return null, and such cells are skipped instead
                            // of being treated as errors.
                            cElement = (FrameworkElement)cGrid.Columns[x].GetCellContent(cGrid.Items[i]);

                            // Validation.GetErrors reads the WPF binding validation errors
                            // attached to the cell element. The first one's ErrorContent becomes
                            // the popup text.
                            if (Validation.GetErrors(cElement).Count > 0)
                            {
                                string csErrDescription = Validation.GetErrors(cElement)[0].ErrorContent.ToString();
                                CBPopUpSupp.ShowInfoPopup(cGrid, 300, 150, "Errore Validazione", csErrDescription, dDurationInfoPopUp,
                                    System.Windows.Media.Color.FromRgb(252, 255, 4));
                                // Focus goes to the cell's element itself, not to the grid.
                                cElement.Focus();
                                return false;
                            }
                        }
                    }
                }
                // An empty grid, or one with no columns, passes at once.
                return true;
            }
            catch (Exception ex)
            {
                CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Metodo per la validazione del campo
        /// </summary>
        /// <param name="cText">TextBox di riferimento da validare</param>
        /// <param name="csValue">Valore di riferimento da validare</param>
        /// <returns>void</returns>
        public static void ValidateField(CBBaseValTextBox cText, string csValue)
        {
            // Throws before BIsValid is touched, so a null argument leaves no control state
            // changed.
            if (cText == null)
                throw new Exception("Custom Error: CBBaseValTextBox required");


            try
            {
                // BIsValid is reset to true first because each case below can only set it to
                // false. Without the reset, a false from an earlier check would stick after the
                // value was corrected.
                cText.BIsValid = Boolean.Parse("true");
                // All eleven values of the text box enum have a case. A value cast from an
                // undefined number matches none and leaves the field valid.
                switch (cText.EValidation)
                {
                    // Each rule uses the CBValidation helper with the same name; the result
                    // depends only on the string passed in, not on the control's other state.
                    case CBBaseValTextBox.eValidation.NumericSigned:
                        if (!CBValidation.IsNumericSigned(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.Numeric:
                        if (!CBValidation.IsNumeric(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.Letter:
                        if (!CBValidation.IsLetter(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.NumericNotEmpty:
                        if (!CBValidation.IsNumericNotEmpty(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.LetterNotEmpty:
                        if (!CBValidation.IsLetterNotEmpty(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.NotEmpty:
                        if (!CBValidation.IsNotEmpty(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    // The None case only restates the reset above; any input passes.
                    case CBBaseValTextBox.eValidation.None:
                        cText.BIsValid = Boolean.Parse("true");
                        break;
                    case CBBaseValTextBox.eValidation.DecimalNotEmpty:
                        if (!CBValidation.IsDecimalNotEmpty(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.Decimal:
                        if (!CBValidation.IsDecimal(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    // The two date rules are the ones for which IsValid shows the date-format
                    // message instead of the required-field one.
                    case CBBaseValTextBox.eValidation.DateTimeNotEmpty:
                        if (!CBValidation.IsDateTimeNotEmpty(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValTextBox.eValidation.DateTime:
                        if (!CBValidation.IsDateTime(csValue))
                        {
                            cText.BIsValid = Boolean.Parse("false");
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Metodo per la validazione del campo
        /// </summary>
        /// <param name="cComboBox">ComboBox di riferimento da validare</param>
        /// <param name="csValue">Valore di riferimento da validare</param>
        /// <returns>void</returns>
        public static void ValidateField(CBBaseValComboBox cComboBox, string csValue)
        {
            // Same contract as the text box overload: a null argument throws before any state
            // changes.
            if (cComboBox == null)
                throw new Exception("Custom Error: CBBaseValComboBox required");


            try
            {
                // Validazione
                cComboBox.BIsValid = Boolean.Parse("true");

                // When called from the combo box's preview handler, csValue is only the newly
                // typed text. Typing '7' passes "7", not the whole field, whereas IsValid passes
                // the full Text.
                switch (cComboBox.EValidation)
                {
                    // The combo box enum has no signed, decimal or date rules; the rules it has
                    // use the same helpers as the text box.
                    case CBBaseValComboBox.eValidation.Numeric:
                        if (!CBValidation.IsNumeric(csValue))
                        {
                            cComboBox.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValComboBox.eValidation.Letter:
                        if (!CBValidation.IsLetter(csValue))
                        {
                            cComboBox.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValComboBox.eValidation.NumericNotEmpty:
                        if (!CBValidation.IsNumericNotEmpty(csValue))
                        {
                            cComboBox.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValComboBox.eValidation.LetterNotEmpty:
                        if (!CBValidation.IsLetterNotEmpty(csValue))
                        {
                            cComboBox.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    case CBBaseValComboBox.eValidation.NotEmpty:
                        if (!CBValidation.IsNotEmpty(csValue))
                        {
                            cComboBox.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    // As for text boxes, None only repeats the reset to true.
                    case CBBaseValComboBox.eValidation.None:
                        cComboBox.BIsValid = Boolean.Parse("true");
                        break;
                }
            }
            catch (Exception ex)
            {
                CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Metodo per la validazione del campo
        /// </summary>
        /// <param name="cDatePicker">DatePicker di riferimento da validare</param>
        /// <param name="cDateTime">Valore di riferimento da validare</param>
        /// <returns>void</returns>
        public static void ValidateField(CBBaseValDatePicker cDatePicker, DateTime? cDateTime)
        {
            // The date value is passed separately, so the preview handler and IsValid can both
            // supply SelectedDate.
            if (cDatePicker == null)
                throw new Exception("Custom Error: CBBaseValDatePicker required");

            try
            {
                // Validazione
                cDatePicker.BIsValid = Boolean.Parse("true");

                // Only two rules exist for date pickers, so any date, however old or far ahead,
                // passes NotEmpty.
                switch (cDatePicker.EValidation)
                {
                    case CBBaseValDatePicker.eValidation.NotEmpty:
                        // A null SelectedDate fails NotEmpty; for example, a picker whose date has
                        // been cleared gets BIsValid false.
                        if (!cDateTime.HasValue)
                        {
                            cDatePicker.BIsValid = Boolean.Parse("false");
                        }
                        break;
                    // None keeps the field valid even with no date selected.
                    case CBBaseValDatePicker.eValidation.None:
                        cDatePicker.BIsValid = Boolean.Parse("true");
                        break;
                }
            }
            catch (Exception ex)
            {
                CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }

        /// <summary>
        /// Metodo per la validazione del campo
        /// </summary>
        /// <param name="cCheckBox">checkBox di riferimento da validare</param>
        /// <returns>void</returns>
        public static void ValidateField(CBBaseValCheckBox cCheckBox)
        {
            // A null check box throws before BIsValid is reset.
            if (cCheckBox == null)
                throw new Exception("Custom Error: CBBaseValCheckBox required");

            try
            {
                // Validazione
                cCheckBox.BIsValid = Boolean.Parse("true");

                // Only the Checked rule can set BIsValid to false; any other rule value leaves the
                // check box valid.
                switch (cCheckBox.EValidation)
                {
                    case CBBaseValCheckBox.eValidation.Checked:
                        // The indeterminate (null) state counts as not checked.
                        if (cCheckBox.IsChecked != true)
                        {
                            cCheckBox.BIsValid = Boolean.Parse("false");
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                CBLogSupp.SetLogException(ex);
                throw ex;
            }
        }
    }
}
