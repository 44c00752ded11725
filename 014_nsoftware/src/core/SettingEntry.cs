using System;
using nsoftware.core;
using nsoftware.core.j2cs;
using Microsoft.WindowsCE.Forms;
using System.Windows.Forms;


namespace nsoftware.core {
	internal class SettingEntry {
		private ipw61s name, value;
		private bool hasNoValue;
		/// <summary>
		/// -1 means the name carried no [index].
		/// </summary>
		private int index = -1;

		public SettingEntry(ipw61s A_0) {
			// Null or empty input leaves every field at its default.
			if ((A_0 == null) || (A_0.s() == 0)) {
				return;
			}
			int i = A_0.j("=");
			hasNoValue = i == -1;
			if (hasNoValue) {
				name = A_0.r();
			}
			else {
				name = ipw61s.e(A_0.d(0, i).Trim());
				value = ipw61s.e(i < (A_0.s() - 1) ? A_0.o((i + 1)).Trim() : "");
				// The +1 turns a not-found -1 into 0, so an unquoted value is kept from its start.
				int j = value.j("\"") + 1;
				int k = value.h("\"");
				// An opening quote with no closing one keeps the text up to the end.
				if ((j > 0) && (k < j)) {
					k = value.s();
				}
				if (j < 0) {
					j = 0;
				}
				if (k < 0) {
					k = value.s();
				}
				value = ipw61s.e(value.d(j, k));
			}
			i = name.j("[");
			if (i != -1) {
				int l = name.n("]", i);
				if (l < 0) {
					l = name.s();
				}
				if (l != i) {
					// The text between the brackets must be a number; anything else makes
					// int.Parse throw.
					index = int.Parse(name.d(i + 1, l));
				}
				// The bracketed part is dropped from the name, so "Port[2]" leaves the name "Port"
				// with index 2.
				name = ipw61s.e(name.d(0, i) + (l == name.s() ? "" : name.o(l + 1)));
			}
		}

		/// <summary>
		/// The value of the IDX of the attribute name  
		/// </summary>
		internal int GetIndex() {
			int i = index;
			return i;
		}

		/// <summary>
		/// Was just an attribute without a value
		/// </summary>
		internal bool IsWithoutValue() {
			bool i = hasNoValue;
			return i;
		}


		/// <summary>
		/// Is a tag name?
		/// </summary>
		internal bool IsName(ipw61s A_0) {
			bool i = name.i(ipw61s.c(A_0));
			return i;
		}

		/// <summary>
		/// The raw value of the key=value pair (sans double quotes)
		/// </summary>
		internal ipw61s GetValue() {
			ipw61s i = value;
			return i;
		}

		/// <summary>
		/// The key=value pair's raw value (sans double quotes)
		/// </summary>
		internal ipw61s GetRawValue() {
			ipw61s i = value;
			return i;
		}

		/// <summary>
		/// The key=value pair's boolean value (sans double quotes)
		/// </summary>
		internal bool GetBool() {
			bool i;
			if (value.g("1") || value.i("yes") || value.i("true")) {
				i = true;
			}
			else if (value.g("0") || value.i("no") || value.i("false")) {
				i = false;
			}
			else {
				throw new ipw61bn(202, ipw61s.l(ipw61s.l(ipw61s.e("Error parsing boolean value ["), value), ipw61s.e("]")));
			}
			return i;
		}

		/// <summary>
		/// The key=value pair's int value (sans double quotes)
		/// </summary>
		internal int GetInt() {
			ipw61s i = value.r();
			try {
				// Decimal text is parsed as a long and then cast, so values outside the int range
				// wrap instead of failing.
				return ((i.k("0x") || i.k("0X")) ? ((int) (ipw61b2.ap(i.o(2)))) : ((int) (long.Parse(ipw61s.c(i)))));
			}
			catch (Exception ) {
				// Any parse failure is reported as error 202, with the text shown in brackets.
				throw new ipw61bn(202, ipw61s.l(ipw61s.l(ipw61s.e("Error parsing integer value ["), i), ipw61s.e("]")));
			}
		}

		/// <summary>
		/// The key=value pair's long value (sans double quotes)
		/// </summary>
		internal long GetLong() {
			try {
				return long.Parse(ipw61s.c(value.r()));
			}
			catch (Exception ) {
				throw new ipw61bn(202, ipw61s.l(ipw61s.l(ipw61s.e("Error parsing long value ["), value), ipw61s.e("]")));
			}
		}
	}
}
