using System;
using System.Runtime.InteropServices;
using System.Security;
using nsoftware.Sys.Internal.Private;
using ItemDataType = System.Int32;


namespace nsoftware.Sys.Internal.Private {
    public sealed class CSystemTime
	{
		[DllImport("coredll.dll", EntryPoint="SetSystemTime")]
		internal static extern bool SetSystemTime(ref ipw61a systemTime);

		#region Methods

		/// <summary>
		/// A local DateTime is converted to UTC before its fields are passed to SetSystemTime;
		/// a UTC or Unspecified value is taken as UTC already.
		/// </summary>
		public static void SetSystemTime(DateTime local) {
		if (local.Kind == DateTimeKind.Local) local = local.ToUniversalTime();
		ipw61a systemTime = new ipw61a();
		systemTime.a = (ushort)local.Year;
		systemTime.b = (ushort)local.Month;
		systemTime.c = (ushort)(ItemDataType)local.DayOfWeek;
		systemTime.d = (ushort)local.Day;
		systemTime.e = (ushort)local.Hour;
		systemTime.f = (ushort)local.Minute;
		systemTime.g = (ushort)local.Second;
		systemTime.h = (ushort)local.Millisecond;
		// Failure is reported through the platform's last error code.
		if (!SetSystemTime(ref systemTime)) {
		    throw new CSystemException(CSystem.GetLastError());
		}
		}

		#endregion Methods

	}
}
