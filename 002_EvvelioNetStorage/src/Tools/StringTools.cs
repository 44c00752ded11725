/*
 * String helpers: one replaces each run of characters not allowed in file names with a single
 * underscore, and the other detects characters above 255.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace Evvelio.Net.Storage.Tools
{
    internal class StringTools
    {
        public static string CleanFileName(string filename)
        {
            // Example: "a:b//c" becomes "a_b_c", because the run "//" is one match.
            Regex regex = new Regex("[\\\\/:\"*?<>|\r\n]+");
            return regex.Replace(filename, "_");
        }

        public static bool ContainsUnicodeCharacter(string input)
        {
            // Example: "é" is 233 and passes, while "Ā" is 256 and makes this true.
            return input.ToCharArray().Any(c => c > 255);
        }
    }
}
