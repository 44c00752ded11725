Imports System.Runtime.InteropServices

Namespace DaisyReader.Player
    ''' <summary>
    ''' These values, 0 to 3, do not follow the field order of SpeedData (minimum, normal, maximum).
    ''' SPD_MAX is 1, while nMaxSpd is the third field.
    ''' </summary>
    Public Enum SpeedParam
        SPD_MIN = 0
        SPD_MAX
        SPD_NORM
        SPD_CRT
    End Enum

    ''' <summary>
    ''' The speed scale UM_SPEED_GET and UM_SPEED_SET name in wParam; the server has one.
    ''' </summary>
    Public Enum ScaleType
        SPEED_SCALE_DEFAULT = 0
    End Enum

    ''' <summary>
    ''' With sequential layout, the field order is the memory layout when passed to native code.
    ''' Reordering the fields changes what each slot receives.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SpeedData
        Public nMinSpd As Integer
        Public nNrmSpd As Integer
        Public nMaxSpd As Integer
    End Structure
End Namespace
