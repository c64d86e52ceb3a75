/*
 * Static helpers for parsing text fields: a digit test, stripping a trailing number from a code,
 * and lenient conversions that fall back to NaN or zero instead of throwing.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace RallaZo.Utilities
{
    internal static class Misc
    {
        public static bool IsNumeric(char c) {
            int dummyIntegerResult;
            return int.TryParse(new string(c, 1), out dummyIntegerResult);
        }

        public static string ExtractFeatureCode(string value) {
            value = value.Trim();

            var result = new List<char>();

            var nonDigitAppeared = false;

            // Walks the trimmed text backwards, dropping digits only until the first non-digit;
            // earlier digits are kept, so "TREE12" gives "TREE", "A1B2" gives "A1B", and all-digit
            // or empty text gives "".
            foreach (var character in value.ToCharArray().Reverse()) {
                if (!nonDigitAppeared && !IsNumeric(character)) {
                    nonDigitAppeared = true;
                }

                if (nonDigitAppeared) {
                    result.Add(character);
                }
            }

            result.Reverse();

            return new string(result.ToArray());
        }

        public static double ConvertToDouble(string value) {
            var result = double.NaN;
            double dblResult;
            // Invariant culture with thousands separators, so "1,234.5" yields 1234.5 on any
            // machine locale; unparsable text yields NaN.
            if (double.TryParse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out dblResult)) result = dblResult;
            return result;
        }

        public static int ConvertToInt(string value) {
            var result = 0;
            int intResult;
            if (int.TryParse(value, out intResult)) result = intResult;
            return result;
        }

        public static string ConvertToString(string value) {
            return value.Trim();
        }
    }
}
