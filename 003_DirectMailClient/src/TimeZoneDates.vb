Imports System.Runtime.CompilerServices

''' <summary>
''' The two transition dates of a Windows CE time zone that util's daylight-saving check reads:
''' StandardDate and DaylightDate, the SYSTEMTIMEs at bytes 68 and 152 of the zone's 172-byte
''' TIME_ZONE_INFORMATION block.
''' </summary>
Friend Module TimeZoneDates

    <Extension()>
    Friend Function StandardDate(ByVal tz As ProntoLib.TimeZoneInformation) As ProntoLib.NativeStructures.SYSTIME
        Return New ProntoLib.NativeStructures.SYSTIME(tz.ToByteArray(), 68)
    End Function

    <Extension()>
    Friend Function DaylightDate(ByVal tz As ProntoLib.TimeZoneInformation) As ProntoLib.NativeStructures.SYSTIME
        Return New ProntoLib.NativeStructures.SYSTIME(tz.ToByteArray(), 152)
    End Function

End Module
