using System;

namespace nsoftware.core.j2cs{
    /// <summary>
    /// Splits a string into tokens separated by any of a set of delimiter chars, optionally
    /// returning each delimiter as a one-char token of its own.
    /// </summary>
    class ipw61a : ipw61f {
        //Fields

        //A pointer into theString from which to parse the first token
        private int     iposFirstToken;

        //A pointer into theString from which to parse the next token
        private int     iposNextToken;

        //Marks the end of theString for parsing
        private int     iposEndOfString;
    
        //String to be tokenized
        private ipw61s sTheString;
    
        //Characters to count as delimiters
        private ipw61s sTheDelimiters;
    
        //True if delimiter chars are to yield tokens
        private bool    yieldDelimiters;
    
        //True if the delimiters have changed and the start of the next token must be recalculated
        private bool    calculatedNextMoreTokensPosition;
    
        //Value of highest char in sTheDelimiters String
        private char    cHighestDelimiter;
    
        //Internal private method to determine the highest-value char in
        //  sTheDelimiters, used to avoid a delimiter lookup for chars above it.
        private void computeHighestDelimiter() {
            // Starting from '\0' means an empty delimiter set gives 0, so every char except '\0'
            // is taken as a token char without a lookup.
            char cHighest = '\0';
      
            if (sTheDelimiters == null) {
                cHighestDelimiter = '\0';
            } else {
                for (int i = 0; i < sTheDelimiters.s(); i++) {
                    if (cHighest < sTheDelimiters.p(i)) {
                        cHighest = sTheDelimiters.p(i);
                    }
                }
                cHighestDelimiter = cHighest;
            }
        }
    
        //Internal private method to remove characters that exist in sTheDelimiters
        //  from the front of sTheString, beginning at the starting point specified
    
        private int skipLeadingDelimiters(int startingPoint) {
      
            int position = startingPoint;
      
            // A null delimiter set is rejected here, even when yieldDelimiters would skip the loop
            // and never read it.
            if (sTheDelimiters == null) {
                throw new System.NullReferenceException();
            }
      
            //Start at startingPoint
            //Traverse string until a character is encountered that is not in the delimiter chars
      
            while (!yieldDelimiters && position < iposEndOfString) {
                char ch = sTheString.p(position);
                  
                //If the character is greater than the highest char in the sTheDelimiters
                //  String, or is not found in sTheDelimiters String, then it
                //  is a legitimate token char, and no further delimiter-skipping is needed
                  
                if (ch > cHighestDelimiter || sTheDelimiters.x(ch) < 0) {
                    break;
                }
                position++;
            }
      
            return position;
        }
    
        /// <summary>
        /// Returns the index just past the current token; when delimiters are yielded and the token
        /// starts on a delimiter, that one char is the whole token.
        /// </summary>
        private int indexOfFirstDelimiter(int startingPoint) {
            int position = startingPoint;
      
            //Start at startingPoint
            //Traverse string until a character is encountered that is in the
            // delimiter chars
      
            while (position < iposEndOfString) {
                char ch = sTheString.p(position);
                //If the character is less than or equal to the highest char in the
                //  sTheDelimiters String AND is found in the sTheDelimiters
                //  String, it is a delimiter char, and the traversal is halted.
                if (ch <= cHighestDelimiter && sTheDelimiters.x(ch) >= 0) {
                    break;
                }
                position++;
            }
      
            //If yielding delimiters and the token starts with a delimiter,
            //  that delimiter alone is the token:
            if (yieldDelimiters && startingPoint == position) {
                char ch = sTheString.p(position);
                  
                if (ch <= cHighestDelimiter && sTheDelimiters.x(ch) >= 0) {
                    position = position + 1;
                }
            }

            return position;
        }
    
        /// <summary>
        /// The string length is captured once here, so later changes to the string are not seen by
        /// this tokenizer.
        /// </summary>
        internal ipw61a(ipw61s str, ipw61s delim, bool returnTokens) {
            iposFirstToken  = 0;
            // -1 means no token start is cached from hasMoreTokens; nextToken then skips
            // delimiters itself.
            iposNextToken   = -1;
            calculatedNextMoreTokensPosition = false;
      
            //Prepare the internal variables for the scanning
            sTheString     = str;
            iposEndOfString    = sTheString.s();
            sTheDelimiters       = delim;
            yieldDelimiters = returnTokens;
      
            computeHighestDelimiter();
        }
        internal ipw61a(ipw61s str, ipw61s delim) : this(str, delim, false) {}
        /// <summary>
        /// The default delimiters are space, tab, newline, carriage return and form feed, and
        /// delimiters are not returned as tokens.
        /// </summary>
        internal ipw61a(ipw61s str) : this(str, ipw61s.e(" \t\n\r\f"),false) {}
    
        /// <summary>
        /// Caches the start of the next token so a following nextToken need not skip delimiters
        /// again; calling it never moves the current position.
        /// </summary>
        internal bool g() {
            iposNextToken = skipLeadingDelimiters(iposFirstToken);
      
            bool   bResult = iposNextToken < iposEndOfString;
            return bResult;
        }
    
        internal ipw61s e() {
            //  If hasMoreTokens has been called immediately prior to this call
            //  and the delimiters have not changed since, we already know the
            //  starting point of the next token, so start traversal from there.
            iposFirstToken    = (iposNextToken >= 0) && (!calculatedNextMoreTokensPosition) ? iposNextToken : skipLeadingDelimiters(iposFirstToken);
            calculatedNextMoreTokensPosition = false;
            iposNextToken = -1;
      
            // Running past the end throws a plain Exception rather than returning null.
            if (iposFirstToken >= iposEndOfString) {
                throw new System.Exception();
            }
      
            int originalFirstToken = iposFirstToken;
            iposFirstToken = indexOfFirstDelimiter(iposFirstToken);
      
            // For "a,b" with delimiter ',' the first call takes chars 0 to 1 and gives "a",
            // leaving the position at the comma.
            ipw61s str = ipw61s.e(sTheString.d(originalFirstToken, iposFirstToken));
    
            return str;
        }
    
        /// <summary>
        /// The new delimiters stay in force for every later call, not just this one.
        /// </summary>
        internal ipw61s e(ipw61s _delim) {
            sTheDelimiters         = _delim;
            calculatedNextMoreTokensPosition = true;
            computeHighestDelimiter();
            ipw61s       str = e();

            return str;
        }
    
        public override bool a5() {
            bool bResult = g();
            return bResult;
        }
        
        public override object a4() {
            object sResult = e();
            return sResult;
        }
        
        /// <summary>
        /// Counts from the current position without moving it, so the result is the number of
        /// tokens nextToken can still return.
        /// </summary>
        internal int countTokens() {
            int     count   = 0;
            int     currpos = iposFirstToken;
      
            while (currpos < iposEndOfString) {
                currpos = skipLeadingDelimiters(currpos);
                if (currpos >= iposEndOfString) {
                    break;
                }
                currpos = indexOfFirstDelimiter(currpos);
                count++;
            }

            int     result   = count;
            return result;
        }
    }
}
