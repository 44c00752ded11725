/*
 * Wraps wireless library values for display and picks networks for automatic connection.
 * PrivacyWrapper and AuthorizationWrapper each hold an encryption or authentication mode and turn
 * it into text through Util. NetworkAndInfo builds a one-line status text from a Network's
 * connected, preferred and range flags, using strings from ProntoWirelessForm.appStrings.
 * AutoConnectStack filters a network list down to preferred, in-range entries and stacks them so
 * the strongest signal comes out first. Loader creates the main form once.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using static ProntoLib.WLAN;

namespace QuaneRexWireless
{
    #region class PrivacyWrapper
    /// <summary>
    /// Holds an encryption mode; ToString yields the Util text, so the object can be shown wherever
    /// its string form is displayed.
    /// </summary>
    class PrivacyWrapper
    {
        ProntoLib.WLAN.EncryptionMode privacy;

        public PrivacyWrapper(ProntoLib.WLAN.EncryptionMode privacy)
        {
            this.privacy = privacy;
        }

        public ProntoLib.WLAN.EncryptionMode Privacy {
            get { return privacy; }
        }

        public override string ToString()
        {
            return Util.ReturnPrivacyString(privacy);
        }
    }
    #endregion

    #region Class AutoConnectStack
    class AutoConnectStack
    {

        Stack<Network> ntwStack;

        public AutoConnectStack()
        {
            ntwStack = new Stack<Network>();
        }

        public AutoConnectStack(List<Network> ntwList)
        {
            ntwStack = new Stack<Network>();
            SetNetworks(ntwList);
        }

        /// <summary>
        /// Unlike Stack.Pop, returns null instead of throwing when empty, so callers can loop until
        /// they get null.
        /// </summary>
        public Network Pop()
        {
            if (ntwStack.Count > 0)
            {
                return ntwStack.Pop();
            }
            return null;
        }

        public Network Peek()
        {
            if (ntwStack.Count > 0)
            {
                return ntwStack.Peek();
            }
            return null;
        }

        public int Count()
        {
            return ntwStack.Count;
        }

        public void Clear()
        {
            ntwStack.Clear();
        }

        /// <summary>
        /// Clears first, so each call replaces the stack rather than adding to it. Only networks
        /// that are both preferred and in range are kept. They are sorted ascending by
        /// SignalStrength and pushed in that order, which leaves the largest value on top. Example:
        /// strengths -80, -60, -70 sort to -80, -70, -60, so Pop returns -60, then -70, then -80.
        /// </summary>
        public void SetNetworks(IEnumerable<Network> ntwList)
        {
            this.ntwStack.Clear();

            List<Network> lNtw = new List<Network>();
            foreach(var n in ntwList)
            {
                if(n.Preferred && n.InRange)
                    lNtw.Add(n);
            }

            lNtw.Sort(delegate(Network l, Network r)
            {
                if(!l.InRange && !r.InRange)
                {
                    return 0;
                }
                if(!l.InRange)
                {
                    return -1;
                }
                if(!r.InRange)
                {
                    return 1;
                }
                else
                {
                    return l.SignalStrength.CompareTo(r.SignalStrength);
                }
            });


            foreach(var n in lNtw)
            {
                ntwStack.Push(n);
            }
        }
    }
    #endregion

    #region class AuthorizationWrapper
    class AuthorizationWrapper
    {
        ProntoLib.WLAN.AuthenticationMode authMode;

        public AuthorizationWrapper(ProntoLib.WLAN.AuthenticationMode authMode)
        {
            this.authMode = authMode;
        }

        public ProntoLib.WLAN.AuthenticationMode AuthMode {
            get { return authMode; }
        }

        public override string ToString()
        {
            return Util.ReturnAuthorizationModeString(authMode);
        }
    }

    #endregion

    class NetworkAndInfo
    {
        ProntoLib.WLAN.Network network;

        public ProntoLib.WLAN.Network NetworkData {
            get { return network; }
        }


        public NetworkAndInfo(ProntoLib.WLAN.Network net)
        {
            this.network = net;
        }

        /// <summary>
        /// Connected networks start with NM_CONNECTED; others start with a bare space. Preferred is
        /// shown only for unconnected networks, and signal quality only when in range, giving
        /// "&lt;NM_CONNECTED&gt; &lt;SSID&gt;, &lt;quality&gt;, &lt;NM_IN_RANGE&gt;" or "
        /// &lt;SSID&gt;, &lt;NM_PREFERRED&gt;, &lt;NM_NOT_IN_RANGE&gt;".
        /// </summary>
        public override string ToString()
        {
            if(network == null)
            {
                return string.Empty;
            }

            StringBuilder sb = new StringBuilder();

            if(network.Connected)
                sb.Append(ProntoWirelessForm.appStrings.NM_CONNECTED);
            
            sb.Append(" ");
            sb.Append(network.SSID);

            if (!network.Connected && network.Preferred)
            {
                sb.Append(", ");
                sb.Append(ProntoWirelessForm.appStrings.NM_PREFERRED);
            }

            if(network.InRange)
            {
                sb.Append(", ");
                sb.Append(Util.ReturnSignalQualityString(network.SignalQuality));

                sb.Append(", ");
                sb.Append(ProntoWirelessForm.appStrings.NM_IN_RANGE);
            }
            else
            {
                sb.Append(", ");
                sb.Append(ProntoWirelessForm.appStrings.NM_NOT_IN_RANGE);
            }
            return sb.ToString();
        }
    }

    public class Loader
    {
        static ProntoWirelessForm prontoWireless;
        /// <summary>
        /// Creates the form on the first call only; later calls find the static field already set
        /// and do nothing.
        /// </summary>
        public static void load()
        {
            if(prontoWireless == null)
                prontoWireless = new ProntoWirelessForm();
        }
    }
}
