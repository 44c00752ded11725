/*
 * Splits IMAP response text into tokens, one per read() call, by advancing the cursor pos through
 * data. The first character of a token picks its form: a {n} literal, a quoted string, a
 * parenthesized list returned as one token, or an atom that ends at a space. A single space after
 * a token is skipped. any() reports whether text remains.
 */
using System;
using nsoftware.core.j2cs;

#pragma warning disable 162
#pragma warning disable 219

namespace nsoftware.core {

    internal class ImapResponseReader {

        private ipw61s data;
        private int length;
        private int pos = 0;

        internal ImapResponseReader(ipw61s text) {
            data = text;
            length = text.s();
        }

        internal ImapResponseReader(ipw61s text, bool stripOuter) : this(ipw61s.e(text.d(1, text.s() - 1))) {
        }

        internal ipw61s read() {
            ipw61s returnv__ = read(true);
            return returnv__;
        }

        internal ipw61s read(bool autoParse) {
            try {
                int start = pos;
                char ch = data.p(pos++);
                int endName;
                if (ch == '{') {
                    endName = data.b('}', pos);

                    int lenValue = ipw61z.w(ipw61s.e(data.d(start + 1, endName)));

                    // Skips the closing brace, the EOL after it and lenValue content characters;
                    // for example, endName 2, EOL.s() 2 and lenValue 5 give pos 10, where the
                    // returned value ends.
                    pos = endName + 1 + EOL.s() + lenValue;
                    int endValue = pos;

                    if (pos < length && data.p(pos) == ' ') pos++;
                    return ipw61s.e(data.d(endName + 1 + EOL.s(), endValue));
                }
                else if (ch == '\"') {
                    j2cs.ipw61r buf = new j2cs.ipw61r();
                    // parseQuoted starts just past the opening quote and returns the closing
                    // quote's index; adding 2 steps past that quote and the separating space.
                    pos = ImapResponseReader.parseQuoted(data, pos, buf) + 2;
                    return buf.g();
                }
                else if (ch == '(') {
                /* list */
                    int cnt = 1; /* 1 open */

                    // cnt is the nesting depth, so the scan stops when the parenthesis that
                    // matches the first one brings it to 0.
                    while (pos < length) {
                    char cx = data.p(pos++);
                        switch (cx) {
                        case '\"':
                            // Quoted text is skipped whole so that parentheses inside it are not
                            // counted; a quote preceded by a backslash is escaped, so the search
                            // goes on past it.
                            pos = data.b('\"', pos);
                            while (data.p(pos - 1) == '\\') pos = data.b('\"', pos + 1);
                            pos++;
                            break;
                        case '{':
                            endName = data.b('}', pos);

                            int lenValue = ipw61z.w(ipw61s.e(data.d(pos, endName)));

                            pos = endName + 1 + EOL.s() + lenValue;
                            break;
                        case '(':
                            cnt++;
                            break;
                        case ')':
                            cnt--;
                            break;
                        default:
                            break;
                        }
                        if (cnt == 0) break;
                    }
                    endName = pos;
                    if (pos < length && data.p(pos) == ' ') pos++;
                    return ipw61s.e(data.d(start, endName));
                }
                else {
                    // If data.b(' ', pos) returns -1, pos becomes 0; it is then set to length + 1
                    // so that the token runs to the end of the text and any() turns false.
                    pos = data.b(' ', pos) + 1;
                    if (pos == 0) pos = length + 1;
                    return ipw61s.e(data.d(start, pos - 1));
                }
            }
            catch (Exception) {
                // Any exception while scanning ends the reader: pos jumps to length, so any()
                // returns false.
                pos = length;
                return ipw61s.e("");
            }
        }

        /// <summary>
        /// Takes the text between the quotes at end and start, moving start back while a backslash
        /// precedes it, so an escaped quote is not taken as the opening one.
        /// </summary>
        internal ipw61s readQuoted() {
            try {
                int end = data.w('\"');
                int start = data.a('\"', end - 1);

                while (data.p(start - 1) == '\\') start = data.a('\"', start - 1);
                return ipw61s.e(data.d(start + 1, end));
            }
            catch (Exception) {
                return ipw61s.e("");
            }
        }

        /// <summary>
        /// Copies characters into buffer until an unescaped quote and returns that quote's index,
        /// or the text length if there is none. \" gives a quote and \\ gives one backslash, while
        /// any other escape keeps both characters, so a\"b\\c\d becomes a"b\c\d.
        /// </summary>
        internal static int parseQuoted(ipw61s text, int index, j2cs.ipw61r buffer) {
            char ch;
            for (; index < text.s(); index++) {
                ch = text.p(index);
                if (ch == '\"') break;
                if (ch == '\\') {
                    index++;
                    char next = index < text.s() ? text.p(index) : '\\';
                    switch (next) {
                    case '\"':
                        ch = next;
                        break;
                    case '\\':
                        break;
                    default:
                        buffer.a(ch);
                        ch = next;
                        break;
                    }
                }
                buffer.a(ch);
            }
            int returnv__ = index;
            return returnv__;
        }

        /// <summary>
        /// Reverses parseQuoted by putting a backslash before each backslash and double quote and
        /// wrapping the result in quotes, so a"b becomes "a\"b".
        /// </summary>
        internal static ipw61s quote(ipw61s value) {
            j2cs.ipw61r buf = new j2cs.ipw61r();
            for (int i = 0; i < value.s(); i++) {
                char ch =value.p(i);
                if (ch == '\\' || ch == '\"') {
                    buf.a('\\');
                }
                buf.a(ch);
            }
            ipw61s returnv__ = ipw61s.e('\"' + ipw61s.c(buf.g()) + '\"');
            return returnv__;
        }

        internal bool any() {
            bool returnv__ = pos < length;
            return returnv__;
        }

        public static ipw61s EOL = ipw61s.e("\r\n");

    }

}
