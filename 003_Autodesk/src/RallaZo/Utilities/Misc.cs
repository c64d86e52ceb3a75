/*
 * Small parsing helpers for text fields: a digit test, stripping trailing digits from a code, and
 * lenient number conversions that return a fallback value instead of throwing on bad text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace RallaZo.Utilities
{
    static class Misc
    {
        /// <summary>
        /// Parses the one-character string as an int, so only '0' to '9' give true; a lone sign has
        /// no digits and fails.
        /// </summary>
        public static bool IsNumeric(char c)
        {
            int number;
            return int.TryParse(new string(new char[] { c }), out number);
        }

        /// <summary>
        /// Walks the trimmed text from the end, dropping characters up to the first non-digit and
        /// keeping everything before it. For example, "TREE12" gives "TREE", "A1B23" gives "A1B",
        /// and "123" gives an empty string. Null input throws at Trim.
        /// </summary>
        public static string ExtractFeatureCode(string value)
        {
            value = value.Trim();
            List<char> temp = new List<char>();

            bool isNonDigitFound = false;
            foreach (char item in value.ToCharArray().Reverse())
            {
                if (!isNonDigitFound && !Misc.IsNumeric(item))
                {
                    isNonDigitFound = true;
                }

                if (isNonDigitFound)
                {
                    temp.Add(item);
                }
            }
            temp.Reverse();
            return new string(temp.ToArray());
        }

        /// <summary>
        /// Returns NaN rather than throwing. It uses the invariant culture with thousands
        /// separators allowed, so "1,234.5" gives 1234.5.
        /// </summary>
        public static double ConvertToDouble(string value)
        {
            double resultValue = double.NaN;
            double temp = double.NaN;

            if (double.TryParse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out temp))
            {
                resultValue = temp;
            }

            return resultValue;
        }

        /// <summary>
        /// Uses the current culture and returns 0 on failure, so "12.5" and "0" both give 0.
        /// </summary>
        public static int ConvertToInt(string value)
        {
            int resultValue = 0;
            int temp = 0;

            if (int.TryParse(value, out temp))
            {
                resultValue = temp;
            }

            return resultValue;
        }

        public static string ConvertToString(string value)
        {
            return value.Trim();
        }
    }
}
