using System;
using Pronto;
using ProntoLib;
using System.IO;
using System.Text;
using static ProntoLib.WLAN;
using System.Resources;
using Microsoft.Win32;
using DateTime = System.DateTime;

namespace QuaneRexWireless
{
	public static class Util
	{
		/// <summary>
		/// Values without a case fall through to the empty string instead of throwing, so callers
		/// can show a blank field.
		/// </summary>
		public static string ReturnSignalQualityString(StrengthType sQuality)
		{
			string result = String.Empty;

			switch (sQuality)
			{
				case StrengthType.VeryLow:
					result = ProntoWirelessForm.appStrings.SQ_VERY_LOW;
					break;
				case StrengthType.Low:
					result = ProntoWirelessForm.appStrings.SQ_LOW;
					break;
				case StrengthType.Good:
					result = ProntoWirelessForm.appStrings.SQ_GOOD;
					break;
				case StrengthType.VeryGood:
					result = ProntoWirelessForm.appStrings.SQ_VERY_GOOD;
					break;
				case StrengthType.Excellent:
					result = ProntoWirelessForm.appStrings.SQ_EXCELENT;
					break;
				case StrengthType.NoSignal:
					result = ProntoWirelessForm.appStrings.SQ_NO_SIGNAL;
					break;
			}

			return result;
		}

		public static string ReturnAuthorizationModeString(AuthenticationMode AM)
		{
			string result = String.Empty;

			switch (AM)
			{
				case AuthenticationMode.Unknown:
					result = ProntoWirelessForm.appStrings.AM_UNKNOWN;
					break;
				case AuthenticationMode.Open:
					result = ProntoWirelessForm.appStrings.AM_OPEN;
					break;
				case AuthenticationMode.Shared:
					result = ProntoWirelessForm.appStrings.AM_SHARED;
					break;
				case AuthenticationMode.Auto:
					result = ProntoWirelessForm.appStrings.AM_AUTO_SWITCH;
					break;
				case AuthenticationMode.WPA:
					result = ProntoWirelessForm.appStrings.AM_WPA;
					break;
				case AuthenticationMode.WPAPSK:
					result = ProntoWirelessForm.appStrings.AM_WPAPSK;
					break;
				// WPA_NONE maps to no text and yields an empty string, the same as a value not
				// listed here.
				case AuthenticationMode.WPANone:
					break;
				case AuthenticationMode.WPA2:
					result = ProntoWirelessForm.appStrings.AM_WPA2;
					break;
				case AuthenticationMode.WPA2PSK:
					result = ProntoWirelessForm.appStrings.AM_WPA2PSK;
					break;
			}

			return result;
		}

		public static string ReturnPrivacyString(EncryptionMode PM)
		{
			string result = String.Empty;

			switch (PM)
			{
				case EncryptionMode.Unknown:
					result = ProntoWirelessForm.appStrings.PM_UNKNOWN;
					break;
				case EncryptionMode.WEPEnabled:
					result = ProntoWirelessForm.appStrings.PM_WEPENABLED;
					break;
				case EncryptionMode.WEPDisabled:
					result = ProntoWirelessForm.appStrings.PM_WEPDISABLED;
					break;
				case EncryptionMode.WEPKeyAbsent:
					result = ProntoWirelessForm.appStrings.PM_WEPKEYABSENT;
					break;
				case EncryptionMode.WEPNotSupported:
					result = ProntoWirelessForm.appStrings.PM_WEPNOTSUPPORTED;
					break;
				case EncryptionMode.TKIPEnabled:
					result = ProntoWirelessForm.appStrings.PM_TKIPENABLED;
					break;
				case EncryptionMode.TKIPKeyAbsent:
					result = ProntoWirelessForm.appStrings.PM_TKIPKEYABSENT;
					break;
				case EncryptionMode.AESEnabled:
					result = ProntoWirelessForm.appStrings.PM_AESENABLED;
					break;
				case EncryptionMode.AESKeyAbsent:
					result = ProntoWirelessForm.appStrings.PM_AESKEYABSENT;
					break;
			}

			return result;
		}

		public static bool ValidSSID(string ssid, ref char invalidChar)
		{
			// Reset first so that a null or empty name, which has no offending character, leaves
			// '\0' rather than a stale value from an earlier call.
			invalidChar = '\0';
			if (string.IsNullOrEmpty(ssid))
			{
				return false;
			}

			int index = -1;
			// Any one of these punctuation characters makes the name invalid, including '.', ','
			// and both quote marks; space, '-', '_' and '+' are still accepted.
			index = ssid.IndexOfAny(new char[] { '~', '!', '@', '#', '$', '%', '^', '&', '*', '(', ')', '=', '{', '}', '[', ']', '|', '\'', '\\', '"', ':', ';', '?', '/', '.', ',', '<', '>' });
			if (index != -1)
			{
				// IndexOfAny finds the leftmost match, so "a.b!" reports '.' and not '!'.
				invalidChar = ssid[index];
				return false;
			}

			return true;
		}
	}

	class MyLogger
	{
		const string FILE_NAME = "WirelessLog.txt";
		public MyLogger() { }

		public void WriteLine(string data)
		{
			if (!LogSettings.Instance().allowLogging)
				return;

			try
			{
				// The relative path resolves against the current working directory, and append
				// mode creates the file on first use.
				using (StreamWriter sw = new StreamWriter(FILE_NAME, true, Encoding.Default))
				{
					sw.WriteLine(GetTimestamp(DateTime.Now) + ": " + data);
				}
			}
			catch { }
		}

		public static string GetTimestamp(DateTime value)
		{
			// A fixed format with dashes throughout has no culture-dependent separators, so it
			// sorts as text, e.g. 2024-03-05-14-07-09.
			return value.ToString("yyyy-MM-dd-HH-mm-ss");
		}
	}
}
