using System;
using System.Globalization;
using System.Linq;

namespace CBUtils
{
    /// <summary>
    /// Regole di validazione dei campi. Ogni regola riceve sia il testo intero (IsValid) sia il
    /// solo carattere digitato (PreviewTextInput): una cifra passa le regole di data e il solo
    /// separatore decimale quella dei decimali, altrimenti ogni tasto verrebbe scartato. Le regole
    /// senza "NotEmpty" accettano il campo vuoto.
    /// </summary>
    public static class CBValidation
    {
        public static bool IsNotEmpty(string csValue)
        {
            return !string.IsNullOrEmpty(csValue);
        }

        public static bool IsNumeric(string csValue)
        {
            return string.IsNullOrEmpty(csValue) || csValue.All(c => c >= '0' && c <= '9');
        }

        /// <summary>Cifre con il segno meno solo in testa (il meno da solo e' il primo tasto).</summary>
        public static bool IsNumericSigned(string csValue)
        {
            return string.IsNullOrEmpty(csValue) || IsNumeric(csValue[0] == '-' ? csValue.Substring(1) : csValue);
        }

        /// <summary>Lettere e spazi.</summary>
        public static bool IsLetter(string csValue)
        {
            return string.IsNullOrEmpty(csValue) || csValue.All(c => char.IsLetter(c) || c == ' ');
        }

        public static bool IsNumericNotEmpty(string csValue)
        {
            return IsNotEmpty(csValue) && IsNumeric(csValue);
        }

        public static bool IsLetterNotEmpty(string csValue)
        {
            return IsNotEmpty(csValue) && IsLetter(csValue);
        }

        /// <summary>Numero nella cultura corrente, come lo scrive il formato N2 (es. "1.234,50").</summary>
        public static bool IsDecimal(string csValue)
        {
            decimal dValue;
            return string.IsNullOrEmpty(csValue)
                || csValue == CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                || decimal.TryParse(csValue, NumberStyles.Number, CultureInfo.CurrentCulture, out dValue);
        }

        public static bool IsDecimalNotEmpty(string csValue)
        {
            return IsNotEmpty(csValue) && IsDecimal(csValue);
        }

        /// <summary>Data gg/mm/aaaa; un tasto da solo e' una cifra o il separatore "/".</summary>
        public static bool IsDateTime(string csValue)
        {
            DateTime cDate;
            if (string.IsNullOrEmpty(csValue))
                return true;
            if (csValue.Length == 1)
                return char.IsDigit(csValue[0]) || csValue == "/";
            return DateTime.TryParseExact(csValue, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out cDate);
        }

        public static bool IsDateTimeNotEmpty(string csValue)
        {
            return IsNotEmpty(csValue) && IsDateTime(csValue);
        }
    }
}
