''' <summary>
''' Shows a given text in tbInfo and routes it through a Pronto.FormReader, which localizes controls
''' from IRadio.xml and removes tbInfo's label from speech and braille output.
''' </summary>
Public Class FrmInfoBox
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        fr = New Pronto.FormReader(Me, False)
        fr.LocalizeControls("IRadio.xml", Nothing)
        fr.SetInitialFocus(tbInfo)
    End Sub
    Public Overloads Sub Show(ByVal info As String)
        ' The text is set before the form is shown, so the box already holds it when it takes
        ' focus.
        tbInfo.Text = info

        MyBase.Show()

        Me.BringToFront()
        tbInfo.Focus()
    End Sub


    Private WithEvents fr As Pronto.FormReader
    Private Sub fr_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles fr.ON_SpeechOut
        If C.C Is tbInfo Then
            ' The label is spoken only for focused-element messages.
            If Pronto.FormReader.IsFocusedElementMessage = False Then label = ""
        End If
    End Sub

    Private Sub fr_ON_BrailleOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String) Handles fr.ON_BrailleOut
        If C.C Is tbInfo Then
            label = ""
        End If
    End Sub
End Class
