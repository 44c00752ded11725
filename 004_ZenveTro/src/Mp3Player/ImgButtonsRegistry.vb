' Holds per-button settings for an image button bar as parallel arrays, where index i in every
' array describes the same button. The constructor sizes all arrays to the requested count and
' then zeroes the main-form coordinates, so callers fill the remaining entries by index
' afterwards.
Namespace Mp3Player

Public Class ImgButtonsRegistry

    Public HightMainHor() As Integer
    Public WidthMainVer() As Integer
    Public GetsDoubleClick() As Boolean
    Public InitialState() As Boolean
    Public ImageList() As Bitmap
    Public ImageListRes() As Bitmap
    Public ImageResourceName() As String
    Public ButtonDisabled() As Boolean
    Public ButtonMethod() As System.EventHandler
    Public ButtonRepeat() As Boolean
    Public ButtonRepeatDelay() As Integer
    Public ButtonManualRepeat() As Boolean
    Public ButtonMouseDown() As MouseEventHandler
    Public CoordsOnMainVer() As Point
    Public CoordsOnMainHor() As Point
    Public NumOfImageImList() As Integer
    Public MethodOnMouseMove() As MouseEventHandler
    Public MethodOnMouseEnter() As System.EventHandler
    Public MethodOnMouseLeave() As System.EventHandler

    ''' <summary>
    ''' A butnum of 3 yields indices 0 to 2 in each array; ReDim Preserve on the still-empty arrays
    ''' simply allocates them, and a butnum of 0 gives empty arrays.
    ''' </summary>
    Sub New(ByVal butnum As Integer)
        ReDim Preserve ButtonDisabled(butnum - 1)
        ReDim Preserve ButtonMethod(butnum - 1)
        ReDim Preserve ButtonRepeat(butnum - 1)
        ReDim Preserve ButtonRepeatDelay(butnum - 1)
        ReDim Preserve ButtonMouseDown(butnum - 1)
        ReDim Preserve CoordsOnMainVer(butnum - 1)
        ReDim Preserve CoordsOnMainHor(butnum - 1)
        ReDim Preserve HightMainHor(butnum - 1)
        ReDim Preserve WidthMainVer(butnum - 1)
        ReDim Preserve GetsDoubleClick(butnum - 1)
        ReDim Preserve InitialState(butnum - 1)
        ReDim Preserve NumOfImageImList(butnum - 1)
        ReDim Preserve ImageList(butnum - 1)
        ReDim Preserve ImageListRes(butnum - 1)
        ReDim Preserve ImageResourceName(butnum - 1)
        ReDim Preserve MethodOnMouseMove(butnum - 1)
        ReDim Preserve MethodOnMouseEnter(butnum - 1)
        ReDim Preserve MethodOnMouseLeave(butnum - 1)
        InitVariables()
    End Sub

    ''' <summary>
    ''' Uses ButtonDisabled as the length reference, which holds because the constructor gives all
    ''' arrays the same size.
    ''' </summary>
    Sub InitVariables()
        Dim i As Integer
        For i = 0 To ButtonDisabled.Length - 1
            CoordsOnMainVer(i) = New Point(0, 0)
            CoordsOnMainHor(i) = New Point(0, 0)
        Next
    End Sub

End Class

End Namespace
