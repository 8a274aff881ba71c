using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace ZenreNex
{
    public static class clStringEx
    {
        /// <summary>
        /// An empty string returns true because the loop never runs. The same holds for
        /// IsAllDigits.
        /// </summary>
        public static bool IsAllLetters(this string s)
        {
            foreach (char c in s)
            {
                if (!Char.IsLetter(c))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Char.IsDigit accepts any Unicode decimal digit, not only 0-9.
        /// </summary>
        public static bool IsAllDigits(this string s)
        {
            foreach (char c in s)
            {
                if (!Char.IsDigit(c))
                    return false;
            }
            return true;
        }

        private static bool IsPonct(char c)
        {
            return ".;,:/!*-_[]()".Contains(c);
        }

        static Regex wordSplitter = new Regex(@"\W+");

        /// <summary>
        /// Splits on runs of non-word characters. Empty entries from leading or trailing separators
        /// are dropped, e.g. " ab, c_d." gives ["ab", "c_d"]. The underscore counts as a word
        /// character.
        /// </summary>
        public static string[] ExplodeSequence(this string s)
        {
            return wordSplitter.Split(s).Where(x => x != string.Empty).ToArray();
        }

        /// <summary>
        /// Returns the string at the specified index separated by separator
        /// </summary>
        /// <example>
        /// Extract("A | B | C", 2, " | ") returns "C"
        /// </example>
        /// <param name="s">The complete string</param>
        /// <param name="index">Index of string to extract</param>
        /// <param name="separator">Token used to separate strings</param>
        /// <returns>The extracted string, or null if the index is out of range</returns>
        public static string Extract(this string s, int index, string separator)
        {
            string ret = null;

            if (index < 0)
                return ret;

            // Empty tokens are kept so that indexes count positions: "a,,b".Extract(2, ",") gives
            // "b".
            string[] tok = s.Split(new string[] { separator }, StringSplitOptions.None);
            if (index >= tok.Count())
                return ret;

            ret = tok[index];
            return ret;
        }


    }
}
