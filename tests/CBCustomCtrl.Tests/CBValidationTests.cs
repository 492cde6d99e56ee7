/*
 * Tests CBValidation's text rules under the it-IT culture, which uses a decimal comma and
 * dd/MM/yyyy dates. One test checks complete field texts, and the other checks lone characters
 * typed as a field's first keystroke. The constructor sets the culture and Dispose restores the
 * one captured before, so each test leaves the thread as it found it.
 */
using System;
using System.Globalization;
using System.Threading;
using CBUtils;
using Xunit;

namespace CBCustomCtrl.Tests
{
    // The rules in the Italian culture the fields are used in (decimal comma, dd/MM/yyyy dates).
    public class CBValidationTests : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor body, so this holds the culture from
        /// before the switch.
        /// </summary>
        private readonly CultureInfo m_cCulture = Thread.CurrentThread.CurrentCulture;

        public CBValidationTests()
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("it-IT");
        }

        public void Dispose()
        {
            Thread.CurrentThread.CurrentCulture = m_cCulture;
        }

        [Fact]
        public void WholeTextsFollowEachRule()
        {
            // The plain rules accept an empty text; only the NotEmpty variants reject it.
            Assert.True(CBValidation.IsNumeric("0123") && CBValidation.IsNumeric(""));
            Assert.False(CBValidation.IsNumeric("12a") || CBValidation.IsNumeric("-1") || CBValidation.IsNumericNotEmpty(""));
            Assert.True(CBValidation.IsNumericSigned("-12") && CBValidation.IsNumericSigned("12"));
            Assert.False(CBValidation.IsNumericSigned("1-2"));
            Assert.True(CBValidation.IsLetter("Mario Rossi") && CBValidation.IsLetterNotEmpty("Àà"));
            Assert.False(CBValidation.IsLetter("R2") || CBValidation.IsLetterNotEmpty("") || CBValidation.IsNotEmpty(""));
            // "1.234,50" uses the it-IT group dot and decimal comma; "12,3,4" fails on its second
            // comma.
            Assert.True(CBValidation.IsDecimal("1.234,50") && CBValidation.IsDecimal("-3,5") && CBValidation.IsDecimal(""));
            Assert.False(CBValidation.IsDecimal("12,3,4") || CBValidation.IsDecimal("abc") || CBValidation.IsDecimalNotEmpty(""));
            Assert.True(CBValidation.IsDateTime("29/02/2024") && CBValidation.IsDateTime(""));
            // 30/02 is not a real date, and ISO or single-digit day and month forms fail, so a
            // complete date must match dd/MM/yyyy exactly.
            Assert.False(CBValidation.IsDateTime("30/02/2024") || CBValidation.IsDateTime("2024-02-01") || CBValidation.IsDateTime("1/2/2024"));
            Assert.False(CBValidation.IsDateTimeNotEmpty(""));
        }

        [Fact]
        public void SingleKeystrokesOfTheirFieldsPass()
        {
            // Each of these rules accepts a lone digit as a partial entry, even the date rules,
            // which reject a complete "1/2/2024".
            Func<string, bool>[] cDigitRules = { CBValidation.IsNumeric, CBValidation.IsNumericNotEmpty, CBValidation.IsNumericSigned,
                CBValidation.IsDecimal, CBValidation.IsDecimalNotEmpty, CBValidation.IsDateTime, CBValidation.IsDateTimeNotEmpty };
            foreach (Func<string, bool> fRule in cDigitRules)
            {
                Assert.True(fRule("7"));
                Assert.False(fRule("x"));
            }
            // A lone separator also passes as the start of a field: the comma for decimals, the
            // slash for dates and the minus for signed numbers.
            Assert.True(CBValidation.IsDecimalNotEmpty(",") && CBValidation.IsDecimal(","));
            Assert.True(CBValidation.IsDateTimeNotEmpty("/") && CBValidation.IsNumericSigned("-"));
            Assert.True(CBValidation.IsLetterNotEmpty("a") && CBValidation.IsLetter(" ") && CBValidation.IsNotEmpty(" "));
            Assert.False(CBValidation.IsNumeric("-") || CBValidation.IsLetter("1"));
        }
    }
}
