' Holds the braille display state and a device description, and renders each as a one-object JSON
' string. The properties simply store into backing fields with no validation. The two JSON methods
' read them through String.Format templates, and only the braille text passes through JsonEscape
' first. Every value, numbers included, ends up as a quoted JSON string.
Imports System.Text

''' <summary>
''' Contains data to be displayed on a connected web-browser
''' </summary>
''' <remarks></remarks>
Public Class DeviceData

#Region "Constants"
    ''' <summary>
    ''' Doubled braces become literal braces and doubled quotes become literal quotes, so with
    ''' DeviceType X and CellsNumber 40 the result is {"DeviceInfo": {"DeviceType":"X",
    ''' "CellNumber":"40" }}.
    ''' </summary>
    Private Const DEVICE_INFO_FORMAT As String = _
        "{{""{0}"": {{""{1}"":""{2}"", ""{3}"":""{4}"" }}}}"
    Private Const BRAILLE_DATA_FORMAT As String = _
        "{{""{0}"": {{""{1}"":""{2}"", ""{3}"":""{4}"", ""{5}"":""{6}"", ""{7}"":""{8}"" }}}}"
#End Region

#Region "Fields"
    Private brText As String
    Private curPos As Integer
    Private selStart As Integer
    Private selLength As Integer
    Private devType As String
    Private cellNr As Integer
#End Region

#Region "Props"

    Public Property BrailleText() As String
        Get
            Return brText
        End Get
        Set(ByVal value As String)
            brText = value
        End Set
    End Property

    Public Property CursorPosition() As Integer
        Get
            Return curPos
        End Get
        Set(ByVal value As Integer)
            curPos = value
        End Set
    End Property

    Public Property SelectionStart() As Integer
        Get
            Return selStart
        End Get
        Set(ByVal value As Integer)
            selStart = value
        End Set
    End Property

    Public Property SelectionLength() As Integer
        Get
            Return selLength
        End Get
        Set(ByVal value As Integer)
            selLength = value
        End Set
    End Property

    Public Property DeviceType() As String
        Get
            Return devType
        End Get
        Set(ByVal value As String)
            devType = value
        End Set
    End Property


    Public Property CellsNumber() As Integer
        Get
            Return cellNr
        End Get
        Set(ByVal value As Integer)
            cellNr = value
        End Set
    End Property

#End Region


#Region "Methods"

    Private Shared Function JsonEscape(ByVal s As String) As String
        If s Is Nothing Then Return String.Empty
        Dim sb As New StringBuilder
        For Each c As Char In s
            Select Case c
                Case """"c : sb.Append("\""")
                Case "\"c : sb.Append("\\")
                Case ControlChars.Lf : sb.Append("\n")
                Case ControlChars.Cr : sb.Append("\r")
                Case ControlChars.Tab : sb.Append("\t")
                Case Else
                    If AscW(c) < 32 Then
                        sb.Append("\u" & AscW(c).ToString("x4"))
                    Else
                        sb.Append(c)
                    End If
            End Select
        Next
        Return sb.ToString
    End Function

    Public Function JSONGetBrailleData() As String
        Dim stb As New StringBuilder
        ' Only BrailleText is escaped because the three integers cannot contain quotes; a cursor
        ' of 2, a start of 0 and a length of 1 come out as "2", "0" and "1".
        stb.Append(String.Format(BRAILLE_DATA_FORMAT, _
                                 "BrailleData", "BrailleText", JsonEscape(BrailleText), "CursorPosition", CursorPosition, _
                                 "SelectionStart", SelectionStart, "SelectionLength", SelectionLength))
        Return stb.ToString
    End Function

    Public Function JSONGetDeviceInfo() As String
        Dim stb As New StringBuilder
        stb.Append(String.Format(DEVICE_INFO_FORMAT, _
                                 "DeviceInfo", "DeviceType", DeviceType, "CellNumber", CellsNumber))
        Return stb.ToString
    End Function

#End Region


End Class
