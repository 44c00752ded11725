/*
 * Holds an OAuth token and secret, either set directly or parsed from a response body by the
 * internal constructor.
 */
using System;
using System.Text.RegularExpressions;

namespace Evvelio.Net.OAuth
{
    [Serializable]
    public class OAuthToken
    {
        /// <summary>
        /// Needs oauth_token_secret before oauth_token. "oauth_token_secret=s1&amp;oauth_token=t1"
        /// yields Secret "s1" and Token "t1", while the reverse order does not match.
        /// </summary>
        private static Regex rgx = new Regex(@"(?:oauth_token_secret=(?<token_secret>(?:[^&]+))&oauth_token=(?<token>(?:[^&\r\n]+)))", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        public string Token
        {
            get;
            set;
        }

        public string Secret
        {
            get;
            set;
        }

        public OAuthToken()
        {
            this.Token = null;
            this.Secret = null;
        }

        /// <summary>
        /// Only the first match is used, and the token value stops at &amp;, CR or LF.
        /// </summary>
        internal OAuthToken(string webResponse)
        {
			Match m = rgx.Match (webResponse);
			if (!m.Success || !m.Groups ["token"].Success || !m.Groups ["token_secret"].Success) {
				throw new ArgumentException ("webResponse not valid");
			} else {
				this.Token = m.Groups  ["token"].Value;
				this.Secret = m.Groups  ["token_secret"].Value;
			}
        }
    }
}
