/*
 * Extends the WPF TextBox with input masks chosen by EValidation. Each keystroke first reaches
 * PreviewKeyDown, which blocks Return and Space in numeric and date modes and copies Text into
 * m_csOriginalValue. PreviewTextInput then calls CBValidateEngine.ValidateField and checks
 * BIsValid before letting a character in; in date modes it writes each digit into Text itself.
 * After any change, TextChanged hands the text to MaskDecimal, MaskDateTime or MaskNumericSigned.
 * These rewrite Text with the TextChanged handler detached, so their own edits do not call them
 * again. Loaded sets alignment, clipboard blocking and the date tooltip once, from the EValidation
 * value at that moment, and the focus handlers switch to left alignment while the user edits.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace CBCustomCtrl
{
    public class CBBaseValTextBox : TextBox
    {
        public enum eAlignment
        {
            Left,
            Center,
            Right
        }


        public enum eType
        {
            Default,
            Detail
        }

        /// <summary>
        /// In this class Decimal and DecimalNotEmpty are always treated alike, as are Numeric and
        /// NumericNotEmpty. DateTime differs from DateTimeNotEmpty only in MaskDateTime, where an
        /// emptied DateTime field is left empty. None, Letter, LetterNotEmpty and NotEmpty get no
        /// masking here beyond the ValidateField call.
        /// </summary>
        public enum eValidation
        { 
            None,
            Numeric,
            NumericSigned,
            Decimal,
            DecimalNotEmpty,
            Letter,
            NumericNotEmpty,
            LetterNotEmpty,
            NotEmpty,
            DateTimeNotEmpty,
            DateTime

        }
        #region static
        /// <summary>
        /// Registered as a dependency property so the value can be bound. PreviewTextInput reads it
        /// right after ValidateField to decide whether to drop the typed text.
        /// </summary>
        public static DependencyProperty BIsValidProperty = DependencyProperty.Register("BIsValid", typeof(bool), typeof(TextBox));
        public static DependencyProperty ETypeProp = DependencyProperty.Register("ETypeLabel", typeof(eType), typeof(TextBox));

        #endregion

        #region Private attributes

        /// <summary>
        /// Holds Text as it was before the latest key or text input. MaskDateTime restores it when
        /// a date loses a separator, and MaskDecimal compares its length with the new text to move
        /// the caret.
        /// </summary>
        private string    m_csOriginalValue;

        private System.Windows.TextAlignment m_cTextAlign;
        private string       m_csValueNumeric;

        /// <summary>
        /// Matches the layout MaskDateTime enforces: two two-character fields, a four-character
        /// field and two separators, 2+2+4+2 = 10.
        /// </summary>
        private const int MAX_LENGHT_DATE = 10;
        public const string DATE_SEPARATOR = "/";

        /// <summary>
        /// Set to true on the first PreviewKeyDown. Nothing here sets it back to false, so after
        /// the first key it stays true for the life of the control.
        /// </summary>
        private bool        m_bKeyDoen;

        private eValidation    m_eValidation;
        private eAlignment     m_eAlignment;

        private DateTime? m_cDateTime;
        #endregion

        /// <summary>
        /// The getter re-parses Text on every read and overwrites m_cDateTime. It therefore returns
        /// null outside the two date modes, or when Text does not parse, even after a value was
        /// assigned.
        /// </summary>
        public DateTime? DateTime
        {
            get
            {
                m_cDateTime = null;

                if (m_eValidation == eValidation.DateTime || m_eValidation == eValidation.DateTimeNotEmpty )
                {
                    DateTime cDateValue = System.DateTime.MinValue;
                    if (System.DateTime.TryParse(this.Text, out cDateValue))
                        m_cDateTime = cDateValue;
                }
                return m_cDateTime;
            }
            set
            {
                // Assigning null stores null but leaves Text unchanged. A value writes its short
                // date string, which goes through TextChanged and so MaskDateTime.
                m_cDateTime = value;
                if (m_cDateTime.HasValue)
                {
                    DateTime cDateTime = m_cDateTime.Value;
                    this.Text = cDateTime.ToShortDateString();
                }
            }
        }

        public bool BIsValid
        {
            get { return (bool) this.GetValue(BIsValidProperty); }
            set { this.SetValue(BIsValidProperty, value); }
        }

        public eAlignment EAlignment
        {
            get { return m_eAlignment; }
            set { m_eAlignment = value; }
        }

        public eValidation EValidation
        {
            get { return m_eValidation; }
            set { m_eValidation = value; }
        }

        public eType EType
        {
            get { return (eType)this.GetValue(ETypeProp); }
            set { this.SetValue(ETypeProp, value); }
        }

        /// <summary>
        /// The setter always stores the raw string but copies it into Text only when it parses for
        /// the current mode. Under Numeric, "12.5" fails Int32.TryParse, so Text keeps its old
        /// content while ValueNumeric returns "12.5". In other modes Text is never touched.
        /// </summary>
        public string ValueNumeric
        {
            get { return m_csValueNumeric; }
            set
            {
                m_csValueNumeric = value;

                if (m_eValidation == eValidation.Decimal || m_eValidation == eValidation.DecimalNotEmpty)
                {
                    decimal nValue = 0;
                    if (decimal.TryParse(m_csValueNumeric, out nValue))
                    {
                        this.Text = m_csValueNumeric;
                    }
                }

                if (m_eValidation == eValidation.Numeric || m_eValidation == eValidation.NumericNotEmpty || m_eValidation == eValidation.NumericSigned)
                {
                    int nValue = 0;
                    if (Int32.TryParse(m_csValueNumeric, out nValue))
                    {
                        this.Text = m_csValueNumeric;
                    }
                }
            }
        }

        public CBBaseValTextBox():base()
        {
            // BIsValid starts false, so the control reads invalid until the first validation.
            this.BIsValid   = false;
            this.EType      = eType.Default;
                       
            m_csOriginalValue = string.Empty;

            // Left is the alignment LostFocus restores unless Loaded switches it to Right for a
            // numeric or decimal mode.
            this.m_cTextAlign = System.Windows.TextAlignment.Left;

            this.PreviewTextInput += new TextCompositionEventHandler(CBBaseValTextBox_PreviewTextInput);
            this.Loaded         += new RoutedEventHandler(CBBaseValTextBox_Loaded);
            this.GotFocus       += new RoutedEventHandler(CBBaseValTextBox_GotFocus);
            this.LostFocus      += new RoutedEventHandler(CBBaseValTextBox_LostFocus);
            this.TextChanged    += new TextChangedEventHandler(CBBaseValTextBox_TextChanged);
            this.PreviewKeyDown += new KeyEventHandler(CBBaseValTextBox_PreviewKeyDown);
        }


        /// <summary>
        /// Event Function for PreviewPasting and PreviewCopying
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCancelCommand(object sender, DataObjectEventArgs e)
        {
            // Cancelling the data-object command drops the whole paste or copy, so text can enter
            // only through typed input and the masking paths.
            e.CancelCommand();
        }


        private void CBBaseValTextBox_PreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            try
            {
                if (m_eValidation == eValidation.DateTime 
                    || m_eValidation == eValidation.DateTimeNotEmpty 
                    || m_eValidation == eValidation.Decimal 
                    || m_eValidation == eValidation.DecimalNotEmpty 
                    || m_eValidation == eValidation.Numeric
                    || m_eValidation == eValidation.NumericNotEmpty
                    || m_eValidation == eValidation.NumericSigned
                   )
                {
                    // Marking these keys handled stops them before they reach the text, so Enter
                    // and Space never land in a number or date.
                    if (e.Key == System.Windows.Input.Key.Return || e.Key == System.Windows.Input.Key.Space)
                        e.Handled = true;
                }

                if (m_eValidation == eValidation.DateTime || m_eValidation == eValidation.DateTimeNotEmpty)
                {
                    // Insert goes through the DateTime setter, which writes today's short date to
                    // Text and so triggers MaskDateTime.
                    if (e.Key == System.Windows.Input.Key.Insert)
                        this.DateTime = System.DateTime.Now;
                }

                // The snapshot is taken before the key changes the text, so the masks can compare
                // against or revert to the prior content.
                m_csOriginalValue = this.Text;
                m_bKeyDoen = true;

            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
        }

    

        private void CBBaseValTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            // The cast assumes the event comes from a CBBaseValTextBox, which holds because the
            // constructor subscribes only on this instance.
            CBBaseValTextBox cSender = (CBBaseValTextBox)sender;

            
            if (m_eValidation == eValidation.Decimal || m_eValidation == eValidation.DecimalNotEmpty)
            {
                MaskDecimal(cSender, e);
            }

            if (m_eValidation == eValidation.DateTime ||  m_eValidation == eValidation.DateTimeNotEmpty)
            {
                MaskDateTime(cSender, e);
            }

            if (m_eValidation == eValidation.NumericSigned)
            {
                MaskNumericSigned(cSender, e);
            }
        }

        /// <summary>
        /// Keeps a minus sign only in the first position. Any '-' after the first character is
        /// removed and the first character is kept. For example, "12-3" becomes "1" + "23" = "123",
        /// and "-4-5" becomes "-" + "45" = "-45".
        /// </summary>
        private void MaskNumericSigned(CBBaseValTextBox cSender, TextChangedEventArgs e)
        {
            try
            {
                // Removing a new delegate with the same target and method detaches the existing
                // subscription, so the Text assignment below does not re-enter this handler. The
                // finally block reattaches it, including on the early return for empty text.
                this.TextChanged -= new TextChangedEventHandler(CBBaseValTextBox_TextChanged);

                string csText = cSender.Text.Trim();
                if (string.IsNullOrEmpty(csText))
                    return;

                if (csText[0] == '-')
                {
                    e.Handled = false;
                }

                // Despite the names, csFirstChar holds everything after the first character and
                // csSecondChar holds the first character.
                string csFirstChar = csText.Substring(1);
                string csSecondChar = csText.Substring(0, 1);


                if (csFirstChar.Contains("-"))
                {
                    cSender.Text = csSecondChar + csFirstChar.Replace("-", "");
                    e.Handled = true;
                    return;
                }
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally 
            { 
                this.TextChanged += new TextChangedEventHandler(CBBaseValTextBox_TextChanged);
            }
        }

        private void CBBaseValTextBox_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            try
            {
                // Detached for the whole method because the date branch assigns Text several
                // times. Those writes must not run MaskDateTime, which would see half-built text.
                this.TextChanged -= new TextChangedEventHandler(CBBaseValTextBox_TextChanged);

                CBBaseValTextBox cSender = (CBBaseValTextBox)sender;
                m_csOriginalValue = cSender.Text;                

                //nel caso della tastiera in ingresso ci potrebbero essere caratteri non definiti dalla tastiera
                CBValidateEngine.ValidateField(cSender, e.Text);

                // ValidateField is expected to set BIsValid for the typed text. When it comes back
                // false, the keystroke is dropped before any mode-specific handling.
                if (!cSender.BIsValid)
                {
                    e.Handled = true;
                    return;
                }

                e.Handled = false;

                if (m_eValidation == eValidation.Decimal || m_eValidation == eValidation.DecimalNotEmpty)
                {
                    // A typed group separator is always dropped, because MaskDecimal inserts
                    // grouping itself when it formats with N2.
                    string csGroup = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator;

                    if (e.Text == csGroup)
                    {
                        e.Handled = true;
                        return;
                    }

                    string csSep = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;

                    // When the text already holds a decimal separator, typing one more only moves
                    // the caret past the existing one. For example, with "." as separator, Text
                    // "12.00" and caret 1, the caret jumps to 3 and nothing is inserted. If no
                    // separator is present, the method returns with Handled false and the
                    // separator is inserted normally.
                    if (e.Text == csSep)
                    {
                        int nPos = this.Text.IndexOf(csSep);
                        if (nPos < 0)
                            return;

                        this.SelectionStart = nPos + 1;
                        e.Handled = true; 

                        return;
                    }
                }

                if (m_eValidation == eValidation.DateTime || m_eValidation == eValidation.DateTimeNotEmpty)
                {
                    int nNewPos = this.SelectionStart;

                    // A typed separator moves the caret to the start of the next field: positions
                    // 0–2 go to 3, positions 3–5 go to 6, and from 6 onward it is dropped. In the
                    // first two cases execution continues, and the separator is then dropped as a
                    // non-digit below, so it only moves the caret.
                    if (e.Text == DATE_SEPARATOR)
                    {
                        if (nNewPos == 0 || nNewPos == 1 || nNewPos == 2)
                            this.SelectionStart = 3;

                        if (nNewPos == 3 || nNewPos == 4 || nNewPos == 5)
                            this.SelectionStart = 6;

                        if (nNewPos >= 6)
                        {
                            e.Handled = true;
                            return;
                        }
                    }

                    if (e.Text.Length != 1)
                    {
                        e.Handled = true;
                        return;
                    }

                    if (!char.IsDigit(e.Text[0]))
                    {
                        e.Handled = true;
                        return;
                    }

                    // An empty date field is first filled with today's short date, so the digit
                    // below overwrites one character of a full date instead of building one from
                    // nothing.
                    if (string.IsNullOrEmpty(this.Text))
                        this.Text = System.DateTime.Now.ToShortDateString();
                 
                    nNewPos = this.SelectionStart;

                    //Se il cursore si trova alla fine devo spostarlo all'indietro
                    if (nNewPos >= MAX_LENGHT_DATE || nNewPos >= this.Text.Length)
                    {
                        nNewPos--;
                        this.SelectionStart = nNewPos;
                    }

                    //Se il cursore è in corrispondenza del separatore lo devo spostare avanti
                    if (nNewPos == 2 || nNewPos == 5)
                    {
                        nNewPos++;
                        this.SelectionStart = nNewPos;
                    }

                    // Removing and then inserting at the same index overwrites one character, so
                    // the date length never changes while typing.
                    this.Text = this.Text.Remove(nNewPos, 1);
                    this.Text = this.Text.Insert(nNewPos, e.Text);

                    this.SelectionStart = nNewPos + 1;

                    // The keystroke is marked handled because the digit has already been
                    // written into Text above.
                    e.Handled = true;
                    return;
                }

            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
            finally 
            {
                this.TextChanged += new TextChangedEventHandler(CBBaseValTextBox_TextChanged);
            }
        }

        /// <summary>
        /// With the handler detached during typed digits, this runs for other changes such as
        /// Backspace or Delete and for Text assignments made elsewhere.
        /// </summary>
        private void MaskDateTime(CBBaseValTextBox cSender, TextChangedEventArgs e)
        {
            if (cSender == null)
                throw new Exception("Custom Error: Object required");

            try
            {
                this.TextChanged -= new TextChangedEventHandler(CBBaseValTextBox_TextChanged);


                string csValue = cSender.Text;

                // Only plain DateTime lets the user clear the field: once a key has been pressed,
                // empty text is left as is.
                if (m_eValidation == eValidation.DateTime && m_bKeyDoen)
                {
                    if (string.IsNullOrEmpty(csValue))
                    {
                        e.Handled = true;
                        return;
                    }
                }

                // If the text was empty before the keystroke, the field is refilled with today's
                // date and the caret goes to 0.
                if (string.IsNullOrEmpty(m_csOriginalValue) && m_bKeyDoen)
                {
                    DateTime cToday = System.DateTime.Now;
                    cSender.Text = cToday.ToShortDateString();
                    cSender.SelectionStart = 0;
                }


                string[] csValues = cSender.Text.Split(CBBaseValTextBox.DATE_SEPARATOR.ToCharArray());

                // Deleting a separator leaves fewer than three parts. The previous text from
                // m_csOriginalValue is put back, keeping the caret where it was.
                if (csValues.Length != 3)
                {
                    int nPos = cSender.SelectionStart;

                    this.Text = m_csOriginalValue;
                    this.SelectionStart = nPos;

                    e.Handled = true;
                    return;
                }

                int nNewPos = this.SelectionStart;

                // Both checks use the parts split before any insertion, so each can add one "0" at
                // the caret. For example, a backspace on "01/02/2024" with caret 7 leaves
                // "01/02/024" with caret 6; the year part has 3 characters, so "0" is inserted at
                // 6 to give "01/02/0024", and the deleted digit becomes a zero.
                if (!(csValues[0].Length == 2 && csValues[1].Length == 2))
                {
                    this.Text = this.Text.Insert(nNewPos, "0");
                    this.SelectionStart = nNewPos;
                }

                if (csValues[2].Length != 4)
                {
                    this.Text = this.Text.Insert(nNewPos, "0");
                    this.SelectionStart = nNewPos;
                }
            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
            finally 
            { 
                this.TextChanged += new TextChangedEventHandler(CBBaseValTextBox_TextChanged);
            }
        }

        private void MaskDecimal(CBBaseValTextBox cSender, TextChangedEventArgs e)
        {
            if (cSender == null)
                throw new Exception("Custom Error: Object required");


            try
            {
                this.TextChanged -= new TextChangedEventHandler(CBBaseValTextBox_TextChanged);

                decimal decNewValue = 0;
                // The TryParse result is ignored, so text that does not parse counts as zero and
                // also sets the caret to 2.
                decimal.TryParse(this.Text, out decNewValue);

                if (decNewValue == 0)
                {
                    this.SelectionStart = 2;
                }

                int nPos = 0;
                // Moving back by one when the text starts with "0" can give -1 when the caret is
                // at 0. Math.Abs below turns that into 1.
                if (cSender.Text.StartsWith("0") && cSender.Text.IndexOf("0", 0) == 0)
                {
                    nPos = cSender.SelectionStart - 1;
                }
                else
                    nPos = cSender.SelectionStart;


                string csGroup = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator;


                // Replace removes every group separator, not only the leading one; N2 formatting
                // below adds grouping back when the rest parses.
                if (cSender.Text.StartsWith(csGroup))
                    cSender.Text = cSender.Text.Replace(csGroup, "");

                nPos = Math.Abs(nPos);

                string strValue = cSender.Text;
                strValue = strValue.Trim();

                decimal dValue = 0;
                if (string.IsNullOrEmpty(strValue))
                {
                    // Emptied text becomes zero in N2 format, and the method returns before the
                    // caret adjustment.
                    cSender.Text = dValue.ToString("N2");
                    return;
                }

                strValue = cSender.Text;


                if (decimal.TryParse(strValue, out dValue))
                {
                    cSender.Text = dValue.ToString("N2");
                }


                // A change of two or more characters means formatting added or removed a group
                // separator. For example, with en-US, original "999.00" (6 characters) and '9'
                // typed at 0 gives "9,999.00" (8), a difference of 2. The caret then moves from 1
                // to 2, after the comma. A shrink of two or more moves the caret back one, but not
                // below 0.
                int nDiff = this.Text.Length - m_csOriginalValue.Length;

                if (nDiff >= 2)
                    nPos++;
                else
                {
                    if (nDiff <= -2)
                    {
                        if (nPos == 0)
                            nPos = 1;
                        nPos--;
                    }
                }

                cSender.SelectionStart = nPos;

            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
            finally 
            { 
                this.TextChanged += new TextChangedEventHandler(CBBaseValTextBox_TextChanged);
            }
        }


        /// <summary>
        /// Convert.ToInt32 parses with the current culture and NumberStyles.Integer, so N2 text
        /// such as "1,234.00" throws FormatException. Empty text throws as well. Any exception is
        /// logged and rethrown, so callers never receive the preset 0.
        /// </summary>
        public void GetValueAsNumber(out Int32 nValue)
        {
            nValue = 0;

            try
            {
                nValue = Convert.ToInt32(this.Text);
            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
        }

        public void GetValueAsNumber(out double dValue)
        {
            dValue = 0;

            try
            {
                dValue = Convert.ToDouble(this.Text);
            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
        }

        /// <summary>
        /// Convert.ToDecimal uses NumberStyles.Number, which accepts grouped N2 text. Overflow and
        /// format errors are logged and rethrown.
        /// </summary>
        public void GetValueAsNumber(out decimal dValue)
        {
            dValue = 0;

            try
            {
                dValue = Convert.ToDecimal(this.Text);
            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
        }


        private void CBBaseValTextBox_LostFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            // Restores the alignment chosen in Loaded, Right for numeric and decimal modes and
            // Left otherwise, after GotFocus forced Left.
            this.TextAlignment = this.m_cTextAlign;
        }

        private void CBBaseValTextBox_GotFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                this.TextAlignment = TextAlignment.Left;
                this.SelectionStart = 0;

                if (m_eValidation == eValidation.Decimal || m_eValidation == eValidation.DecimalNotEmpty)
                {
                    if (string.IsNullOrEmpty(this.Text))
                    {
                        decimal decValue = 0;
                        // Assigning Text here runs MaskDecimal through TextChanged, which moves
                        // the caret. The zero check below therefore sets the caret afterwards,
                        // leaving it at 1.
                        this.Text = decValue.ToString("N2");
                    }

                    decimal decNewValue = 0;
                    decimal.TryParse(this.Text, out decNewValue);

                    if (decNewValue == 0)
                    {
                        this.SelectionStart = 1;
                    }
                }
            }
            catch (Exception exc)
            {
                CBUtils.CBLogSupp.SetLogException(exc);
                throw exc;
            }
        }


        private void CBBaseValTextBox_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                //setto l'allineamento
                if (m_eValidation == eValidation.Numeric || m_eValidation == eValidation.NumericSigned || 
                    m_eValidation == eValidation.NumericNotEmpty || m_eValidation == eValidation.Decimal || 
                    m_eValidation == eValidation.DecimalNotEmpty)
                {
                    // The alignment is decided only here, so changing EValidation after the
                    // control has loaded does not realign it, nor add or remove the clipboard
                    // handlers.
                    m_cTextAlign  = TextAlignment.Right;
                    this.TextAlignment = m_cTextAlign;
                }

                if (m_eValidation == eValidation.DateTime || m_eValidation == eValidation.DateTimeNotEmpty ||
                      m_eValidation == eValidation.Decimal || m_eValidation == eValidation.DecimalNotEmpty ||
                      m_eValidation == eValidation.Numeric || m_eValidation == eValidation.NumericSigned ||
                      m_eValidation == eValidation.NumericNotEmpty
                  )
                {
                    //setto PreviewPasting e PreviewCopying, non usiamo più il command perchè non funziona
                    System.Windows.DataObject.AddPastingHandler(this, OnCancelCommand);
                    // Copying is blocked along with pasting for every numeric and date mode;
                    // Letter, NotEmpty and None keep the clipboard.
                    System.Windows.DataObject.AddCopyingHandler(this, OnCancelCommand);
                }

                if (m_eValidation == eValidation.DateTime || m_eValidation == eValidation.DateTimeNotEmpty)
                    //setto la toltip
                    this.ToolTip = "Premere INS per inserire la data corrente";                    
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }

    }
}
