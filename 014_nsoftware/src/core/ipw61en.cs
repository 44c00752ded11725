using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
    /// <summary>
    /// One Config() setting string, "Name" to read a setting or "Name=Value" to write it, as the
    /// components' c9 overrides take it apart.
    /// </summary>
    internal class ipw61en {
        private string name;
        private readonly string value;
        private int index = -1;

        internal ipw61en(ipw61s setting) {
            string text = ipw61s.getString(setting) ?? "";
            int eq = text.IndexOf('=');
            if (eq < 0) {
                name = text.Trim();
                value = null;
            } else {
                name = text.Substring(0, eq).Trim();
                value = text.Substring(eq + 1);
            }
            // "Name[index]" addresses one entry of an indexed setting.
            int open = name.IndexOf('[');
            if (open > 0 && name.EndsWith("]")) {
                int.TryParse(name.Substring(open + 1, name.Length - open - 2), out index);
                name = name.Substring(0, open).Trim();
            }
        }

        /// <summary>True when the setting has this name (case-insensitive).</summary>
        internal bool a(ipw61s settingName) {
            return string.Compare(name, ipw61s.getString(settingName), true) == 0;
        }

        /// <summary>True when the setting is only read (no "=Value" given).</summary>
        internal bool b() {
            return value == null;
        }

        internal int c() {
            try {
                return int.Parse(value.Trim());
            } catch (Exception) {
                throw new ipw61bn(ipw61s.e("Invalid value for " + name + ": " + value));
            }
        }

        /// <summary>The value exactly as given.</summary>
        internal ipw61s d() {
            return ipw61s.e(value ?? "");
        }

        internal bool e() {
            string v = (value ?? "").Trim();
            return string.Compare(v, "true", true) == 0 || v == "1" || string.Compare(v, "yes", true) == 0 || string.Compare(v, "on", true) == 0;
        }

        internal long f() {
            try {
                return long.Parse(value.Trim());
            } catch (Exception) {
                throw new ipw61bn(ipw61s.e("Invalid value for " + name + ": " + value));
            }
        }

        /// <summary>The value with surrounding blanks removed.</summary>
        internal ipw61s g() {
            return ipw61s.e((value ?? "").Trim());
        }

        /// <summary>The index of "Name[index]", or -1.</summary>
        internal int h() {
            return index;
        }
    }
}
