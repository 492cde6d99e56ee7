/*
 * Turns loose database values into plain types with a default for missing data. Null, or a value
 * whose string form is empty, gives 0, 0.0, false or String.Empty. Any other value is handed to
 * Convert, which throws when the text does not parse. It also holds a shared, settable failure
 * limit.
 */
using System;

namespace BralaVel.Support
{
    public static class CPTSuppDb
    {
        /// <summary>
        /// The value passes through its string form first, so the text is parsed with the current
        /// culture. For example, the boxed double 3.5 becomes "3.5" and then 3.5 again.
        /// </summary>
        public static double ValidateDouble(object cVal)
        {
            if (cVal == null)
                return 0.0;
            else
            {
                string cD = Convert.ToString(cVal);
                if (String.IsNullOrEmpty(cD))
                    return 0.0;
                else
                    return Convert.ToDouble(cD);
            }
        }

        public static bool ValidateBool(object cVal)
        {
            if (cVal == null)
                return false;
            else
            {
                string cD = Convert.ToString(cVal);
                if (String.IsNullOrEmpty(cD))
                    return false;
                else
                    return Convert.ToBoolean(cVal);
            }
        }

        public static int ValidateInt(this object cVal)
        {
            if (cVal == null)
                return 0;
            else
            {
                string cD = Convert.ToString(cVal);
                if (String.IsNullOrEmpty(cD))
                    return 0;
                else
                    return Convert.ToInt32(cD);
            }
        }

        public static string ValidateString(this object cVal)
        {
            if (cVal == null)
                return String.Empty;
            else
            {
                string cD = Convert.ToString(cVal);
                if (String.IsNullOrEmpty(cD))
                    return String.Empty;
                else
                    return cD;
            }
        }
        public static int NMaxFallimenti
        {
            get { return m_nMaxFallimenti; }
            set { m_nMaxFallimenti = value; }
        }
        /// <summary>
        /// The limit starts at 3 and is static, so one change affects every caller.
        /// </summary>
        private static int m_nMaxFallimenti = 3;
     }
}
