using System;
using System.Runtime.InteropServices;
using System.Security;
using nsoftware.Sys.Internal.Private;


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
		public static void SetSystemTime(DateTime time) {
		if (time.Kind == DateTimeKind.Local) time = time.ToUniversalTime();
		ipw61a systemTime = new ipw61a();
		systemTime.a = (ushort)time.Year;
		systemTime.b = (ushort)time.Month;
		systemTime.c = (ushort)time.DayOfWeek;
		systemTime.d = (ushort)time.Day;
		systemTime.e = (ushort)time.Hour;
		systemTime.f = (ushort)time.Minute;
		systemTime.g = (ushort)time.Second;
		systemTime.h = (ushort)time.Millisecond;
		// Failure is reported through the platform's last error code.
		if (!SetSystemTime(ref systemTime)) {
		    throw new CSystemException(CSystem.GetLastError());
		}
		}

		#endregion Methods

	}
}
