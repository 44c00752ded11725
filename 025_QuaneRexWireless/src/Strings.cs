/*
 * Holds the English user-facing texts of the wireless configurator as public instance fields, read
 * through an instance such as ProntoWirelessForm.appStrings. Because they are fields rather than
 * constants, an instance's values can be reassigned, so one object can carry a different set of
 * texts. Entries with {0} or {1} are composite format templates that a caller must fill, for
 * example with string.Format, before display; shown raw, the braces appear. Prefixes group related
 * texts: SQ for signal quality, AM for authentication modes, PM for privacy modes, NM for network
 * list entries and CD for missing-data prompts.
 */
using System.Windows.Forms;
using System.Net.NetworkInformation;

namespace QuaneRexWireless
{
    public class Strings
    {
        public string APP_NAME = "Wireless configurator";

        public string STARTING_WIFI = "Starting wireless.";
        public string STOPPING_WIFI = "Stopping wireless.";
        public string WIFI_NOT_ENABLED = "Wireless is not enabled.";

        public string WAITING_FOR_NETWORKS = "Waiting for networks...";
        public string ERR_STARTING = "Error starting wireless.";
        public string ERR_STOPPING = "Error stoppping wireless.";

        /// <summary>
        /// Templates from here on take the network name or SSID as {0}; filling them through
        /// string.Format with too few arguments throws FormatException.
        /// </summary>
        public string CONNECTING = "Connecting to network {0}.";
        public string OBTAINING_IP_FOR_NETWORK = "Obtaining IP for network {0}.";
        public string DISCONNECTING = "Disconnecting...";
        public string FORGETING = "Forgetting network {0}";

        public string INVALID_CHARACTERS_IN_SSID = "Cannot connect to network. Invalid characters in SSID {0}.";
        /// <summary>
        /// Needs two arguments: {0} for the network and {1} for the offending character.
        /// </summary>
        public string INVALID_CHARACTERS_NAME_IN_SSID = "Cannot connect to network {0}. The invalid character is {1}.";
        public string AUTHENTICATION_FAILED_FOR_NETWORK = "Authetication failed for network {0}.";
        public string AUTHENTICATION_ERROR_FOR_NETWORK = "Authetication error for network {0}.";
        public string AUTHENTICATION_MODE_FAILED_FOR_NETWORK = "Authentication mode failed for network {0}";
        public string BAD_ENCRYPTION_KEY_FOR_NETWORK = "Bad encryption key for network {0}";
        public string COULD_NOT_SET_SSID_FOR_NETWORK = "Could not set SSID for network {0}";
        public string ENCRYPTION_FAILED_FOR_NETWORK = "Encryption failed for network {0}";
        public string INFRASTRUCTURE_MODE_FAILED_FOR_NETWORK = "Infrastructure mode failed for network {0}";
        public string ASOCIATION_FAILED_FOR_NETWORK = "Asociation failed for network {0}.";
        public string FORGET_ERROR = "Forget error for network {0}.";

        /// <summary>
        /// Begins with a space so it reads correctly when appended to another message that ends in
        /// a period.
        /// </summary>
        public string RETRY_CONNECTING = " Do you want to retry to connect?";



        public string UNKNOWN = "Unknown network";

        /// <summary>
        /// SQ_MESSAGE labels signal quality; the entries after it name levels from no signal up to
        /// the best.
        /// </summary>
        public string SQ_MESSAGE = "Signal quality";
        public string SQ_NOT_AVAILABLE = "not available";
        public string SQ_NO_SIGNAL = "no signal";
        public string SQ_VERY_LOW = "very low";
        public string SQ_LOW = "low";
        public string SQ_GOOD = "good";
        public string SQ_VERY_GOOD = "very good";
        public string SQ_EXCELENT = "excellent";


        public string AM_UNKNOWN = "Unknown";
        public string AM_OPEN = "Open";
        public string AM_SHARED = "Shared";
        public string AM_AUTO_SWITCH = "AutoSwitch";
        public string AM_WPA = "WPA";
        public string AM_WPAPSK = "WPAPSK";
        public string AM_WPAADHOC = "WPAAdHoc";
        public string AM_WPA2 = "WPA2";
        public string AM_WPA2PSK = "WPA2PSK";

        public string PM_UNKNOWN = "Unknown";       
        public string PM_WEPENABLED = "WEPEnabled";
        public string PM_WEPDISABLED = "WEPDisabled";
        public string PM_WEPKEYABSENT = "WEPKeyAbsent";
        public string PM_WEPNOTSUPPORTED = "WEPNotSupported";
        public string PM_TKIPENABLED = "TKIPEnabled";
        public string PM_TKIPKEYABSENT = "TKIPKeyAbsent";
        public string PM_AESENABLED = "AESEnabled";
        public string PM_AESKEYABSENT = "AESKeyAbsent";

        /// <summary>
        /// NetworkAndInfo.ToString joins these NM texts into each network's entry: NM_CONNECTED
        /// leads the line, the range text ends it, and NM_PREFERRED appears only for unconnected
        /// networks.
        /// </summary>
        public string NM_IN_RANGE = "in range";
        public string NM_NOT_IN_RANGE = "not in range";
        public string NM_PREFERRED = "prefered";
        public string NM_CONNECTED = "Connected";

        public string ENTER_SECURIY_KEY = "Please enter the security key for network {0}.";
        public string DISCONNECT_ERROR = "Disconnect error.";
        public string CONNECTION_TO_NETWORK_WAS_LOST = "Connection to network {0} was lost.";

        public string NETWORK_X_IS_NOT_LONGER_AVAILABLE = "Network {0} is no longer available.";
        public string NETWORK_IS_NOT_LONGER_AVAILABLE = "Network is no longer available.";

        public string NO_NETWORK_AVAILABLE = "No network available";

        public string SECURITY_KEY_FOR_NETWORK = "Security key for {0}";

        /// <summary>
        /// Short labels without placeholders, suited to prefixing a value such as an address or
        /// channel number.
        /// </summary>
        public string IP = "IP:";
        public string DB = "dB";
        public string CHANNEL = "channel:";
        public string AUTH = "auth:";
        public string PRIVACY = "privacy";

        public string NO_INFO_AVAILABLE = "No info availabled";

        public string ENTER_DATA_MANUALLY = "Enter data manually below";

        /// <summary>
        /// CD texts are complete sentences with no format items, so they can be shown as they are.
        /// </summary>
        public string CD_MISSING_SSID = "SSID is missing. Please insert the SSID.";
        public string CD_MISSING_AUTH_MODE = "Authentication mode mode missing. Please select the authentication mode.";
        public string CD_MISSING_KEY = "The key is missing. Please insert the key.";
        public string CD_MISSING_KEY_INDEX = "The key index is missing. Please insert the key index.";
        public string CD_MISSING_PRIVACY = "Privacy mode mode missing. Please select the privacy mode.";

        public string NET_CONNECTED = "{0} connected.";
        public string NET_DISCONNECTED = "{0} disconnected.";


    }
}
