using System;
using System.IO;
using System.Linq;

namespace IXRARIX.Common
{
    /// <summary>
    /// String helpers for labels and file names.
    /// </summary>
    public static class StringHelper
    {
        /// <summary>
        /// 1 gives "A", 26 "Z", 27 "AA".
        /// </summary>
        public static string ConvertInttoAlpha(int value)
        {
            string result = "";
            while (value > 0)
            {
                value--;
                result = (char)('A' + value % 26) + result;
                value /= 26;
            }
            return result;
        }

        /// <summary>
        /// The digits of a label as a number ("L12a" gives 12); 0 when it has none.
        /// </summary>
        public static int IntFromDirtyString(this string value)
        {
            string digits = new string((value ?? "").Where(char.IsDigit).ToArray());
            int result;
            int.TryParse(digits, out result);
            return result;
        }

        /// <summary>
        /// The letters of a label ("L12a" gives "La").
        /// </summary>
        public static string LettersFromDirtyString(string value)
        {
            return new string((value ?? "").Where(char.IsLetter).ToArray());
        }

        /// <summary>
        /// Drops the characters a file name may not hold.
        /// </summary>
        public static string SanitizeFileNameString(string value)
        {
            char[] bad = Path.GetInvalidFileNameChars().Concat(new[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' }).ToArray();
            return new string((value ?? "").Where(c => !bad.Contains(c)).ToArray()).Trim();
        }
    }
}
