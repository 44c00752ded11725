Imports Pronto.StandardDialogs

''' <summary>
''' Edits the four templates of one control type (braille, short braille, long speech, short
''' speech) with SelectAndSortItems. Each template is stored in the user's controls.xml under the
''' control type's section as soon as its editor is closed with OK.
''' </summary>
Friend Class ControlsPresentation

    Private WithEvents FormReader As FormReader
    Private SortItems As SelectAndSortItems
    Private Sett As ControlsSettings.Presentation

    Private Enum enTemplate
        Braille
        BrailleShort
        SpeechLong
        SpeechShort
    End Enum
    Private EditedTemplate As enTemplate

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        ' The templates are built once; the FormReader's control presentation reads them.
        ControlsSettings.init()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetCancelButton(BT_Cancel)
        End With
        SortItems = New SelectAndSortItems("MainMenu.xml")
    End Sub

    ''' <summary>
    ''' Shows the templates of one control type, e.g. ControlsSettings.LB_Settings for list boxes.
    ''' </summary>
    Friend Overloads Sub Show(ByVal sett As ControlsSettings.Presentation)
        Me.Sett = sett
        MyBase.Show()
        FormReader.SetInitialFocus(BT_Braille)
    End Sub

    Private Sub EditTemplate(ByVal template As enTemplate)
        EditedTemplate = template
        With Sett
            Select Case template
                Case enTemplate.Braille
                    SortItems.Show(.Brl_Allowed, .Brl_Mandatory, .current.Braille, .Brl_Default, AddressOf SortItems_Done)
                Case enTemplate.BrailleShort
                    SortItems.Show(.Brl_Allowed, .Brl_Mandatory, .current.Braille_Short, .BrlShort_Default, AddressOf SortItems_Done)
                Case enTemplate.SpeechLong
                    SortItems.Show(.Sp_Allowed, .Sp_Mandatory, .current.Sp_Long, .SpLong_Default, AddressOf SortItems_Done)
                Case enTemplate.SpeechShort
                    SortItems.Show(.Sp_Allowed, .Sp_Mandatory, .current.Sp_Short, .SpShort_Default, AddressOf SortItems_Done)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Cancel leaves the template as it was; OK stores the edited one and saves it.
    ''' </summary>
    Private Sub SortItems_Done(ByVal result As DialogResult, ByVal CurrentItems As String)
        If result <> DialogResult.OK Then Exit Sub
        With Sett.current
            Select Case EditedTemplate
                Case enTemplate.Braille : .Braille = CurrentItems
                Case enTemplate.BrailleShort : .Braille_Short = CurrentItems
                Case enTemplate.SpeechLong : .Sp_Long = CurrentItems
                Case enTemplate.SpeechShort : .Sp_Short = CurrentItems
            End Select
        End With
        Pronto.FormReader.WriteUserData(Sett.current, ControlsSettings.XML_UserFile, Sett.SectionName)
    End Sub

    Private Sub BT_Braille_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Braille.Click
        EditTemplate(enTemplate.Braille)
    End Sub

    Private Sub BT_BrailleShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_BrailleShort.Click
        EditTemplate(enTemplate.BrailleShort)
    End Sub

    Private Sub BT_SpeechLong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_SpeechLong.Click
        EditTemplate(enTemplate.SpeechLong)
    End Sub

    Private Sub BT_SpeechShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_SpeechShort.Click
        EditTemplate(enTemplate.SpeechShort)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

End Class
