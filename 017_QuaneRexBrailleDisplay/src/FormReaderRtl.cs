// FormReader.RTLize, which SwitchForm calls on the texts it shows and speaks, is defined nowhere
// else: written here from its callers as an extension of Pronto.FormReader.
using System.Globalization;
using Pronto;

namespace QuaneRexBrailleDisplay
{
    internal static class FormReaderRtl
    {
        /// <summary>Marks a text as right-to-left (RLE ... PDF) when the user interface language is written right to left; other texts stay as they are.</summary>
        public static string RTLize(this FormReader fr, string text)
        {
            if (string.IsNullOrEmpty(text) || !CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft) return text;
            return "\u202B" + text + "\u202C";
        }
    }
}
