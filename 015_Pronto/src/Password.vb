''' <summary>
''' Dialog that edits two Boolean flags in a shared PasswordSettings object. The object is created
''' and loaded from "Pronto.xml" in the constructor and shown as check boxes on each Show. OK copies
''' the check boxes back and writes the object. Cancel hides the form and leaves the settings
''' unchanged.
''' </summary>
Friend Class Password 'Pronto 4

#Region " FormReader support"
    Private WithEvents FormReader As FormReader

#End Region
    ''' <summary>
    ''' Shared across instances, but each new form replaces it with a freshly read object.
    ''' </summary>
    Friend Shared Settings As PasswordSettings

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        Me.FormReader = New FormReader(Me, True)
        Me.FormReader.LocalizeControls("MainMenu.xml", Nothing)

        Me.FormReader.SetDefaultButton(Me.BT_OK)
        Me.FormReader.SetCancelButton(Me.BT_Cancel)
        Settings = New PasswordSettings
        Settings.ReadSettings()
    End Sub

    ''' <summary>
    ''' Refreshes the check boxes from the settings so that edits cancelled earlier do not remain.
    ''' </summary>
    Public Overloads Sub Show()
        Me.CB_ShowPW.Checked = Settings.ShowPassword
        Me.CB_SpeakPW.Checked = Settings.SpeakPassword

        Me.FormReader.SetInitialFocus(Me.CB_ShowPW)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        Password.Settings.ShowPassword = Me.CB_ShowPW.Checked
        Password.Settings.SpeakPassword = Me.CB_SpeakPW.Checked
        Password.Settings.SaveSettings()
        MyBase.Hide()
    End Sub
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Both flags start as False, and ReadSettings and SaveSettings pass this object with
    ''' "Pronto.xml" to FormReader.
    ''' </summary>
    Friend Class PasswordSettings
        Public ShowPassword As Boolean
        Public SpeakPassword As Boolean

        Public Sub New()
            Me.ShowPassword = False
            Me.SpeakPassword = False
        End Sub
        Friend Sub ReadSettings()
            Pronto.FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub
        Friend Sub SaveSettings()
            Pronto.FormReader.WriteUserData(Me, "Pronto.xml", "")
        End Sub
    End Class

End Class
