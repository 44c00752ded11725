' A modeless dialog that asks whether a change applies to one element or to the whole series. Show
' stores a callback and a caller cookie, and each button passes its choice and that same cookie
' back to the callback, then hides the form so the instance can be shown again.
Partial Public Class EditElementOrSeries

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub

    Private WithEvents FormReader As Pronto.FormReader

    Private Sub MyNew()
        Me.FormReader = New Pronto.FormReader(Me, False)
        With Me.FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(Me.BT_ThisElement)
            .SetCancelButton(Me.BT_Cancel)
        End With
    End Sub

    Public Enum DlgResult
        ThisElement
        WholeSeries
        Cancel
    End Enum
    Public Delegate Sub DlgDone(ByVal result As DlgResult, ByVal cookie As Object)
    Private mycallback As DlgDone
    ''' <summary>
    ''' Opaque caller data that is never inspected, only returned with the result.
    ''' </summary>
    Private mycookie As Object
    ''' <summary>
    ''' The handlers call mycallback without checking it, so this overload, not the base Show, must
    ''' open the dialog.
    ''' </summary>
    Public Overloads Sub Show(ByVal callback As DlgDone, ByVal cookie As Object)
        Me.mycallback = callback
        Me.mycookie = cookie
        Me.BT_ThisElement.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Private Sub Bt_ThisElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_ThisElement.Click
        ' The callback runs before Hide, so the dialog is still visible while the caller reacts.
        Me.mycallback(DlgResult.ThisElement, Me.mycookie)
        Me.Hide()
    End Sub

    Private Sub Bt_WholeSeries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_WholeSeries.Click
        Me.mycallback(DlgResult.WholeSeries, Me.mycookie)
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.mycallback(DlgResult.Cancel, Me.mycookie)
        Me.Hide()
    End Sub

End Class
