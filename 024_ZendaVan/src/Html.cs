/*
 * Converts an HTML fragment to plain text in one left-to-right pass. Tags from '<' to the next '>'
 * are dropped, named entities are replaced through a fixed table, and decimal or hexadecimal
 * numeric references are decoded. The private Token type pairs each entity name with its
 * character, and GetText scans that table in order at each '&'. Any text that is neither a tag nor
 * a recognised reference is copied unchanged, so spaces and line breaks are kept as they are.
 */
using System;
using System.Text;

namespace ZendaVan
{
    class Html
    {
        #region Private fields
        private const char nbsp = '\u00A0';

        /// <summary>
        /// Each name includes its leading '&amp;' and trailing ';' and is compared
        /// case-sensitively, in array order. Entries given as numbers are cast to char by the Token
        /// constructor, so every character here fits in one UTF-16 unit.
        /// </summary>
        private static Token[] Tokens = new Token[]	{
			new Token("&quot;"	, 34)	,
			new Token("&amp;"	, 38)	,
			new Token("&apos;"	, 39)	,
			new Token("&lt;"	, 60)	,
			new Token("&gt;"	, 62)	,
			new Token("&nbsp;"	, '\u00A0')		,
			new Token("&iexcl;"	, 161)	,
			new Token("&cent;"	, 162)	,
			new Token("&pound;"	, 163)	,
			new Token("&curren;", 164)	,
			new Token("&yen;"	, 165)	,
			new Token("&brvbar;", 166)	,
			new Token("&sect;"	, 167)	,
			new Token("&uml;"	, 168)	,
			new Token("&copy;"	, 169)	,
			new Token("&ordf;"	, 170)	,
			new Token("&laquo;"	, 171)	,
			new Token("&not;"	, 172)	,
			new Token("&shy;"	, 173)	,
			new Token("&reg;"	, 174)	,
			new Token("&macr;"	, 175)	,
			new Token("&deg;"	, 176)	,
			new Token("&plusmn;", 177)	,
			new Token("&sup2;"	, 178)	,
			new Token("&sup3;"	, 179)	,
			new Token("&acute;"	, 180)	,
			new Token("&micro;"	, 181)	,
			new Token("&para;"	, 182)	,
			new Token("&middot;", 183)	,
			new Token("&cedil;"	, 184)	,
			new Token("&sup1;"	, 185)	,
			new Token("&ordm;"	, 186)	,
			new Token("&raquo;"	, 187)	,
			new Token("&frac14;", 188)	,
			new Token("&frac12;", 189)	,
			new Token("&frac34;", 190)	,
			new Token("&iquest;", 191)	,
			new Token("&Agrave;", 192)	,
			new Token("&Aacute;", 193)	,
			new Token("&Acirc;"	, 194)	,
			new Token("&Atilde;", 195)	,
			new Token("&Auml;"	, 196)	,
			new Token("&Aring;"	, 197)	,
			new Token("&AElig;"	, 198)	,
			new Token("&Ccedil;", 199)	,
			new Token("&Egrave;", 200)	,
			new Token("&Eacute;", 201)	,
			new Token("&Ecirc;"	, 202)	,
			new Token("&Euml;"	, 203)	,
			new Token("&Igrave;", 204)	,
			new Token("&Iacute;", 205)	,
			new Token("&Icirc;"	, 206)	,
			new Token("&Iuml;"	, 207)	,
			new Token("&ETH;"	, 208)	,
			new Token("&Ntilde;", 209)	,
			new Token("&Ograve;", 210)	,
			new Token("&Oacute;", 211)	,
			new Token("&Ocirc;"	, 212)	,
			new Token("&Otilde;", 213)	,
			new Token("&Ouml;"	, 214)	,
			new Token("&times;"	, 215)	,
			new Token("&Oslash;", 216)	,
			new Token("&Ugrave;", 217)	,
			new Token("&Uacute;", 218)	,
			new Token("&Ucirc;"	, 219)	,
			new Token("&Uuml;"	, 220)	,
			new Token("&Yacute;", 221)	,
			new Token("&THORN;"	, 222)	,
			new Token("&szlig;"	, 223)	,
			new Token("&agrave;", 224)	,
			new Token("&aacute;", 225)	,
			new Token("&acirc;"	, 226)	,
			new Token("&atilde;", 227)	,
			new Token("&auml;"	, 228)	,
			new Token("&aring;"	, 229)	,
			new Token("&aelig;"	, 230)	,
			new Token("&ccedil;", 231)	,
			new Token("&egrave;", 232)	,
			new Token("&eacute;", 233)	,
			new Token("&ecirc;"	, 234)	,
			new Token("&euml;"	, 235)	,
			new Token("&igrave;", 236)	,
			new Token("&iacute;", 237)	,
			new Token("&icirc;"	, 238)	,
			new Token("&iuml;"	, 239)	,
			new Token("&eth;"	, 240)	,
			new Token("&ntilde;", 241)	,
			new Token("&ograve;", 242)	,
			new Token("&oacute;", 243)	,
			new Token("&ocirc;"	, 244)	,
			new Token("&otilde;", 245)	,
			new Token("&ouml;"	, 246)	,
			new Token("&divide;", 247)	,
			new Token("&oslash;", 248)	,
			new Token("&ugrave;", 249)	,
			new Token("&uacute;", 250)	,
			new Token("&ucirc;"	, 251)	,
			new Token("&uuml;"	, 252)	,
			new Token("&yacute;", 253)	,
			new Token("&thorn;"	, 254)	,
			new Token("&yuml;"	, 255)	,
			new Token("&OElig;"	, 338)	,
			new Token("&oelig;"	, 339)	,
			new Token("&Scaron;", 352)	,
			new Token("&scaron;", 353)	,
			new Token("&Yuml;"	, 376)	,
			new Token("&fnof;"	, 402)	,
			new Token("&circ;"	, 710)	,
			new Token("&tilde;"	, 732)	,
			new Token("&Alpha;"	, 913)	,
			new Token("&Beta;"	, 914)	,
			new Token("&Gamma;"	, 915)	,
			new Token("&Delta;"	, 916)	,
			new Token("&Epsilon;",917)	,
			new Token("&Zeta;"	, 918)	,
			new Token("&Eta;"	, 919)	,
			new Token("&Theta;"	, 920)	,
			new Token("&Iota;"	, 921)	,
			new Token("&Kappa;"	, 922)	,
			new Token("&Lambda;", 923)	,
			new Token("&Mu;"	, 924)	,
			new Token("&Nu;"	, 925)	,
			new Token("&Xi;"	, 926)	,
			new Token("&Omicron;",927)	,
			new Token("&Pi;"	, 928)	,
			new Token("&Rho;"	, 929)	,
			new Token("&Sigma;"	, 931)	,
			new Token("&Tau;"	, 932)	,
			new Token("&Upsilon;",933)	,
			new Token("&Phi;"	, 934)	,
			new Token("&Chi;"	, 935)	,
			new Token("&Psi;"	, 936)	,
			new Token("&Omega;"	, 937)	,
			new Token("&alpha;"	, 945)	,
			new Token("&beta;"	, 946)	,
			new Token("&gamma;"	, 947)	,
			new Token("&delta;"	, 948)	,
			new Token("&epsilon;",949)	,
			new Token("&zeta;"	, 950)	,
			new Token("&eta;"	, 951)	,
			new Token("&theta;"	, 952)	,
			new Token("&iota;"	, 953)	,
			new Token("&kappa;"	, 954)	,
			new Token("&lambda;", 955)	,
			new Token("&mu;"	, 956)	,
			new Token("&nu;"	, 957)	,
			new Token("&xi;"	, 958)	,
			new Token("&omicron;",959)	,
			new Token("&pi;"	, 960)	,
			new Token("&rho;"	, 961)	,
			new Token("&sigmaf;",962)	,
			new Token("&sigma;"	, 963)	,
			new Token("&tau;"	, 964)	,
			new Token("&upsilon;",965)	,
			new Token("&phi;"	, 966)	,
			new Token("&chi;"	, 967)	,
			new Token("&psi;"	, 968)	,
			new Token("&omega;"	, 969)	,
			new Token("&thetasym;",977)	,
			new Token("&upsih;"	, 978)	,
			new Token("&piv;"	, 982)	,
			new Token("&ensp;"	,8194)	,
			new Token("&emsp;"	,8195)	,
			new Token("&thinsp;",8201)	,
			new Token("&zwnj;"	,8204)	,
			new Token("&zwj;"	,8205)	,
			new Token("&lrm;"	,8206)	,
			new Token("&rlm;"	,8207)	,
			new Token("&ndash;"	,8211)	,
			new Token("&mdash;"	,8212)	,
			new Token("&lsquo;"	,8216)	,
			new Token("&rsquo;"	,8217)	,
			new Token("&sbquo;"	,8218)	,
			new Token("&ldquo;"	,8220)	,
			new Token("&rdquo;"	,8221)	,
			new Token("&bdquo;"	,8222)	,
			new Token("&dagger;",8224)	,
			new Token("&Dagger;",8225)	,
			new Token("&bull;"	,8226)	,
			new Token("&hellip;",8230)	,
			new Token("&permil;",8240)	,
			new Token("&prime;"	,8242)	,
			new Token("&Prime;"	,8243)	,
			new Token("&lsaquo;",8249)	,
			new Token("&rsaquo;",8250)	,
			new Token("&oline;"	,8254)	,
			new Token("&frasl;"	,8260)	,
			new Token("&euro;"	,8364)	,
			new Token("&image;"	,8465)	,
			new Token("&weierp;",8472)	,
			new Token("&real;"	,8476)	,
			new Token("&trade;"	,8482)	,
			new Token("&alefsym;",8501)	,
			new Token("&larr;"	,8592)	,
			new Token("&uarr;"	,8593)	,
			new Token("&rarr;"	,8594)	,
			new Token("&darr;"	,8595)	,
			new Token("&harr;"	,8596)	,
			new Token("&crarr;"	, 8629)	,
			new Token("&lArr;"	,8656)	,
			new Token("&uArr;"	,8657)	,
			new Token("&rArr;"	,8658)	,
			new Token("&dArr;"	,8659)	,
			new Token("&hArr;"	,8660)	,
			new Token("&forall;",8704)	,
			new Token("&part;"	,8706)	,
			new Token("&exist;"	,8707)	,
			new Token("&empty;"	,8709)	,
			new Token("&nabla;"	,8711)	,
			new Token("&isin;"	,8712)	,
			new Token("&notin;"	,8713)	,
			new Token("&ni;"	, 8715)	,
			new Token("&prod;"	,8719)	,
			new Token("&sum;"	,8721)	,
			new Token("&minus;"	,8722)	,
			new Token("&lowast;",8727)	,
			new Token("&radic;"	,8730)	,
			new Token("&prop;"	,8733)	,
			new Token("&infin;"	,8734)	,
			new Token("&ang;"	,8736)	,
			new Token("&and;"	,8743)	,
			new Token("&or;"	, 8744),
			new Token("&cap;"	, 8745),
			new Token("&cup;"	, 8746),
			new Token("&int;"	, 8747),
			new Token("&there4;", 8756),
			new Token("&sim;"	, 8764),
			new Token("&cong;"	, 8773),
			new Token("&asymp;", 8776),
			new Token("&ne;"	, 8800),
			new Token("&equiv;", 8801),
			new Token("&le;"	, 8804),
			new Token("&ge;"	, 8805),
			new Token("&sub;"	, 8834),
			new Token("&sup;"	, 8835),
			new Token("&nsub;"	, 8836),
			new Token("&sube;"	, 8838),
			new Token("&supe;"	, 8839),
			new Token("&oplus;", 8853),
			new Token("&otimes;", 8855),
			new Token("&perp;"	, 8869),
			new Token("&sdot;"	, 8901),
			new Token("&lceil;"	, 8968),
			new Token("&rceil;"	, 8969),
			new Token("&lfloor;", 8970),
			new Token("&rfloor;", 8971),
			new Token("&lang;"	, 9001),
			new Token("&rang;"	, 9002),
			new Token("&loz;"	, 9674),
			new Token("&spades;", 9824),
			new Token("&clubs;"	, 9827),
			new Token("&hearts;", 9829),
			new Token("&diams;"	, 9830),
		};
        #endregion

        #region Public static methods
        /// <summary>
        /// Returns html with markup removed and references decoded; html must not be null. Only pos
        /// moves through the string, and each case below leaves pos on the last character it
        /// consumed, because the for loop's pos++ then steps past it.
        /// </summary>
        public static string GetText(string html)
        {
            StringBuilder textBuilder = new StringBuilder();

            for (int pos = 0; pos < html.Length; pos++)
                switch (html[pos])
                {
                    case '&':
                        // A '&' not followed by '#' is looked up as a named entity, including a
                        // '&' at the very end of the string.
                        if (pos + 1 >= html.Length || html[pos + 1] != '#')
                        {
                            //Handle encoded symbols
                            bool found = false;
                            foreach (Token token in Tokens)
                                if (pos + token.Name.Length <= html.Length && html.Substring(pos, token.Name.Length) == token.Name)
                                {
                                    // Moves to the entity's closing ';'. For "&lt;b", pos goes
                                    // from 0 to 3, '<' is appended, and the next character read is
                                    // 'b'.
                                    pos += token.Name.Length - 1;
                                    textBuilder.Append(token.Char);
                                    found = true;
                                    break;
                                }
                            if (found)
                                break;
                            // For an unknown name, the '&' is kept as text and the characters
                            // after it are copied on later iterations.
                            textBuilder.Append(html[pos]);
                        }
                        else
                        {
                            int code = 0;
                            // Skips '&' and '#', so pos is on the first digit or on the 'x'/'X'
                            // marker.
                            pos += 2;
                            bool hex = pos < html.Length && (html[pos] == 'x' || html[pos] == 'X');
                            if (hex)
                                pos++;
                            // Digits are added up until the first character that is not a digit of
                            // the chosen base. For "&#x41;", the hex digits give 4*16+1 = 65,
                            // which is appended as 'A'; "&#65;" gives the same in decimal.
                            for (; pos < html.Length && (hex ? Uri.IsHexDigit(html[pos]) : char.IsDigit(html[pos])); pos++)
                            {
                                code *= hex ? 16 : 10;
                                code += hex ? Uri.FromHex(html[pos]) : html[pos] - '0';
                            }
                            // With no digits at all, as in "&#;", code stays 0 and that character
                            // is appended.
                            char ch = (char)code;
                            // A numeric reference to the non-breaking space becomes a plain space,
                            // while the named &nbsp; entity goes through the table and keeps the
                            // U+00A0 character.
                            if (ch == '\u00A0')
                                ch = ' ';
                            textBuilder.Append(ch);
                            // If the digits are not followed by ';', pos steps back one so the
                            // loop's increment lands on the next character and processes it
                            // normally; "&#65x" therefore gives "Ax".
                            if (pos >= html.Length || html[pos] != ';')
                                pos--;
                            break;
                        }
                        break;
                    case '<':
                        //Handle all the tags.
                        int posClosingTag = html.IndexOf('>', pos);
                        // IndexOf returns -1 when no '>' follows, so an unclosed '<' is kept as
                        // text. Otherwise pos jumps to the '>' and everything in between is
                        // dropped, so "a<b>c" gives "ac".
                        if (posClosingTag > pos)
                        {
                            pos += posClosingTag - pos;
                            break;
                        }
                        textBuilder.Append(html[pos]);
                        break;
                    default:
                        textBuilder.Append(html[pos]);
                        break;
                }

            return textBuilder.ToString();
        }
        #endregion

        #region Private classes
        /// <summary>
        /// Read-only pair of an entity name and the character it stands for.
        /// </summary>
        private class Token
        {
            string _Name;
            char _Char;

            public string Name
            {
                get { return _Name; }
            }

            public char Char
            {
                get { return _Char; }
            }

            /// <summary>
            /// Used where the table gives the character directly, as for the &amp;nbsp; entry.
            /// </summary>
            public Token(string name, char c)
            {
                _Name = name;
                _Char = c;
            }

            /// <summary>
            /// Takes the code point as an int and casts it to char, which is how most table entries
            /// supply their values.
            /// </summary>
            public Token(string name, int c)
            {
                _Name = name;
                _Char = (char)c;
            }
        }
        #endregion
    }
}
