''' <summary>
''' Dialog that asks whether an action applies to one element or to the whole series. Show stores a
''' callback and a caller-supplied cookie. Each of the three buttons passes its choice and that
''' cookie to the callback, then hides the form. Show with a callback therefore has to come before
''' any button click.
''' </summary>
Public Class DeleteElementOrSeries

    Public Enum DlgResult
        ThisElement
        WholeSeries
        Cancel
    End Enum
    Public Delegate Sub DlgDone(ByVal result As DlgResult, ByVal cookie As Object)

    Private WithEvents FormReader As Pronto.FormReader


    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_ThisElement)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    ''' <summary>
    ''' Both values stay until the next Show overwrites them. The cookie goes back unchanged, so the
    ''' caller can tell which item the answer belongs to.
    ''' </summary>
    Private mycallback As DlgDone
    Private mycookie As Object


    Public Overloads Sub Show(ByVal callback As DlgDone, ByVal cookie As Object)
        mycallback = callback
        mycookie = cookie
        BT_ThisElement.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub


    Private Sub Bt_ThisElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_ThisElement.Click
        mycallback.Invoke(DlgResult.ThisElement, mycookie)
        Me.Hide()
    End Sub

    Private Sub Bt_WholeSeries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_WholeSeries.Click
        mycallback.Invoke(DlgResult.WholeSeries, mycookie)
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        mycallback.Invoke(DlgResult.Cancel, mycookie)
        Me.Hide()
    End Sub

End Class
