/*
 * Turns loose text into numbers and codes. The converters return fallbacks instead of throwing on
 * unparsable text, and ExtractFeatureCode strips a trailing run of digits.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;


namespace RallaZo.Utilities
{
	static class Misc
	{
		public static bool IsNumeric(char c)
		{
			int cNum = 0;
			return int.TryParse(new string(new char[] { c }), out cNum);
		}



		public static string ExtractFeatureCode(string value)
		{
			// A null value throws here.
			value = value.Trim();

			List<char> chars = new List<char>();

			bool collect = false;
			// Scanning from the end, digits are skipped until the first non-digit, and every
			// character from there on is kept. So "TREE12" gives "TREE", "B2R5" gives "B2R", and
			// "123" gives an empty string.
			foreach (char c in value.ToCharArray().Reverse())
			{
				if (!collect && !IsNumeric(c))
					collect = true;

				if (collect)
				{
					chars.Add(c);
				}
			}

			chars.Reverse();

			return new string(chars.ToArray());
		}



		public static double ConvertToDouble(string value)
		{
			// val2 is 0 after a failed TryParse, so copying it only on success keeps NaN as the
			// failure result. "1,234.5" gives 1234.5.
			double val = double.NaN;
			
			double val2 = double.NaN;
			if (double.TryParse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out val2))
				val = val2;

			return val;
		}
		
		public static int ConvertToInt(string value)
		{
			int val = 0;
			
			int val2 = 0;
			// Uses the current culture and the default integer style, so "1,000" fails and gives
			// 0, the same result as "0".
			if (int.TryParse(value, out val2))
				val = val2;

			return val;
		}



		public static string ConvertToString(string value)
		{
			return value.Trim();
		}
	}
}
