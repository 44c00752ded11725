Imports Pronto

Public Class InfoBox
    Dim fr As FormReader

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        fr = New FormReader(Me, False)
        With fr
            .LocalizeControls("Translator.xml", Nothing)
            .LocalizeStrings(ProntoTranslatorForm.AppStrings, "Translator.xml", "")
        End With
    End Sub

    Public Overloads Sub Show(ByVal info As String)
        Me.tbInfo.Text = info
        MyBase.Show()
        Me.BringToFront()
        Me.tbInfo.Focus()
    End Sub

End Class
