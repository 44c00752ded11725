Imports System.Runtime.InteropServices

''' <summary>
''' Base of the driver event payloads (NativeStructures.*_EV_DATA). It adds no fields, so a payload
''' marshals exactly as its own fields.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public MustInherit Class EventData
End Class
