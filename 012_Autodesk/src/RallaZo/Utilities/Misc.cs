using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace RallaZo.Utilities
{
    /// <summary>
    /// This class contains miscellaneous helper methods
    /// </summary>
    internal static class Misc
    {
        /// <summary>
        /// Checks if a char value is numeric or not
        /// </summary>
        public static Boolean IsNumeric(Char c)
        {
            int i;
            return (Int32.TryParse(c.ToString(), out i));
        }

        /// <summary>
        /// Extracts the feature code from a given value.
        /// </summary>
        public static String ExtractFeatureCode(String value)
        {
            value = value.Trim();
            List<Char> characters = new List<Char>();

            // Check for characters in a reverse order
            Boolean bNonDigitFound = false;
            foreach (Char val in value.ToCharArray().Reverse())
            {
                if (!bNonDigitFound && !IsNumeric(val))
                    bNonDigitFound = true;
                if (bNonDigitFound)
                    characters.Add(val);
            }

            characters.Reverse();

            return new String(characters.ToArray());
        }

        /// <summary>
        /// Convert a string value to Double, if possible. Otherwise return with Double.NaN
        /// </summary>
        public static Double ConvertToDouble(String value)
        {
            Double dReturn = Double.NaN;

            Double dTemp = Double.NaN;
            if (Double.TryParse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out dTemp))
                dReturn = dTemp;
            return dReturn;
        }

        /// <summary>
        /// Convert a string value to Integer, if possible. Otherwise return with 0.
        /// </summary>
        public static Int32 ConvertToInt(String value)
        {
            Int32 iReturn = 0;

            Int32 iTemp = 0;
            if (Int32.TryParse(value, out iTemp))
                iReturn = iTemp;
            return iReturn;
        }

        /// <summary>
        /// Convert a string value to it's trimmed String
        /// </summary>
        public static String ConvertToString(String value)
        {
            return value.Trim();
        }
    }
}
