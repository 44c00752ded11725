' Dialog for editing an Equalizer. It lists the bands, lets menu items step the selected band up
' or down, and toggles the enabled flag with a checkbox. Each band change rewrites that list row
' and resends all ten gain values through OnEqChanged. OK saves to MediaPlayer.xml; Cancel reloads
' from that file, discarding unsaved edits.
Option Explicit On 

Namespace Mp3Player
    Public Class EqDlg
        Public Event OnEqStatusChange(ByVal bEnabled As Boolean)
        Public Event OnEqChanged(ByVal arBands() As Integer)

        Private WithEvents oEq As Equalizer

        Private WithEvents oFR As Pronto.FormReader

        Public Sub New()
            MyBase.New()

            InitializeComponent()
            Init()
        End Sub

        Public Sub Init()
            ' The FormReader is built for this form and localizes its controls from the Equalizer
            ' section of MediaPlayer.xml, the same file that holds the equalizer data.
            oFR = New Pronto.FormReader(Me, False)
            oFR.LocalizeControls("MediaPlayer.xml", "Equalizer")
            oFR.SetDefaultButton(btOk)
            oFR.SetCancelButton(btCancel)
            oEq = New Equalizer
        End Sub

        Private Sub oEq_OnEqChanged(ByVal nBandIndex As Integer, _
                            ByVal sBand As String) Handles oEq.OnEqChanged
            ' Replaces the row with the band's "name:index" text and reselects it, so repeated
            ' increment or decrement keeps acting on the same band; then all band values are sent
            ' again.
            lsBands.Items(nBandIndex) = sBand
            lsBands.SelectedIndex = nBandIndex
            SendSetBands()
        End Sub

        Public Sub LoadFromFile()
            Dim oEnum As IEnumerator
            Dim oEqBand As EqBand

            oEq.Load("MediaPlayer.xml", oFR)
            oEnum = oEq.Bands.GetEnumerator
            lsBands.Items.Clear()
            While oEnum.MoveNext
                oEqBand = CType(oEnum.Current, EqBand)
                lsBands.Items.Add(oEqBand)
            End While
            ' If this changes the checkbox, its CheckedChanged handler already raises
            ' OnEqStatusChange, so listeners can get the status twice. The explicit raise below
            ' covers the unchanged case.
            cbEnableEq.Checked = oEq.Enabled
            SendSetBands()
            RaiseEvent OnEqStatusChange(cbEnableEq.Checked)
        End Sub

        Private Sub SendSetBands()
            ' Ten slots, 0 to 9, one per band Equalizer creates; each holds the band's mapped
            ' gain, not its step index.
            Dim arBands(9) As Integer
            Dim n As Integer = 0

            For n = 0 To 9
                arBands(n) = oEq.Band(n).Value
            Next n
            RaiseEvent OnEqChanged(arBands)
        End Sub

        Private Sub miEqIncrCrtBand_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles miEqIncrCrtBand.Click
            If lsBands.SelectedIndex >= 0 Then
                Dim oBand As EqBand = oEq.Band(lsBands.SelectedIndex)

                ' Past step 8 (or below 0 in the handler below) EqBand clamps without an event, so
                ' the list and listeners see nothing at the ends.
                oBand.BandIndex = oBand.BandIndex + 1
            End If
        End Sub

        Private Sub miEqDecrCrtBand_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles miEqDecrCrtBand.Click
            If lsBands.SelectedIndex >= 0 Then
                Dim oBand As EqBand = oEq.Band(lsBands.SelectedIndex)

                oBand.BandIndex = oBand.BandIndex - 1
            End If
        End Sub

        Private Sub btOk_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btOk.Click
            oEq.Save("MediaPlayer.xml", oFR)
            Hide()
        End Sub

        Private Sub btCancel_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles btCancel.Click
            ' Reloading every band and the enabled flag from the file throws away changes made
            ' since the last OK.
            LoadFromFile()
            Hide()
        End Sub

        Private Sub cbEnableEq_CheckStateChanged(ByVal sender As Object, _
                              ByVal e As System.EventArgs) Handles cbEnableEq.CheckedChanged
            oEq.Enabled = cbEnableEq.Checked
            RaiseEvent OnEqStatusChange(oEq.Enabled)
        End Sub

        Private Sub EqDlg_Activated(ByVal sender As Object, _
                              ByVal e As System.EventArgs) Handles MyBase.Activated
            cbEnableEq.Focus()
        End Sub

    End Class
End Namespace
