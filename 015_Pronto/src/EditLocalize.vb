''' <summary>
''' Dialog for editing one FormReader.clsLocData record. init stores the record, the string object
''' list and a callback, fills the text boxes, and chooses whether the remark box, the two help-link
''' boxes or the list-elements box is shown. OK copies only user-changed boxes back into the same
''' record, passes it to the callback and hides the form. Cancel reports Cancel with Nothing and
''' leaves the record as it was. init must run before any button is used, because the handlers read
''' LD, StringObj and callback.
''' </summary>
Friend Class EditLocalize

#Region " Windows form related stuff"

  Public Sub New()
    MyBase.New()
    'Deze aanroep is vereist door Windows Form Designer.
    InitializeComponent()
    ' MyNew runs after InitializeComponent because it uses Bt_OK and Bt_cancel, which exist only
    ' once the designer code has built them.
    MyNew()
  End Sub

#End Region

#Region " Formreader integration "
  Private WithEvents FormReader As FormReader

  Private Sub MyNew()
    FormReader = New FormReader(Me, False)
    FormReader.LocalizeControls("MainMenu.xml", Nothing)
    FormReader.SetDefaultButton(Bt_OK)
    FormReader.SetCancelButton(Bt_cancel)
    '
    LocStrings = New LocalizeStrings
  End Sub

#End Region


  Private LD As FormReader.clsLocData
  Private StringObj As List(Of FormReader.clsStringObject)
  Friend Delegate Sub EditLocalizeDone(ByVal DlgResult As System.Windows.Forms.DialogResult, ByVal LocData As FormReader.clsLocData)

  Private callback As EditLocalizeDone

  Dim LocStrings As LocalizeStrings

  ''' <summary>
  ''' LocData and StringObjects must not be Nothing, since their members and Count are read
  ''' directly.
  ''' </summary>
  Friend Sub init(ByVal LocData As FormReader.clsLocData, ByVal StringObjects As List(Of FormReader.clsStringObject), _
                  ByVal callbackFn As EditLocalizeDone)
    callback = callbackFn
    LD = LocData
    StringObj = StringObjects
    TB_braille.Text = LD.braille
    TB_speech.Text = LD.speech
    TB_wave.Text = LD.wave
    TB_shortcut.Text = LD.shortcut
    TB_help.Text = LD.help
    TB_AutoSpeech.Text = LD.AutoSpeech
    TB_AutoWave.Text = LD.AutoWave
    TB_remark.Text = LD.remark

    ' Localisation of the shortcut is only allowed
    ' when it is a Menu or MenuItem.
    If LocData.IsMenuItem Then
      TB_shortcut.Enabled = True
    Else
      TB_shortcut.Enabled = False
    End If

    ' String editing is only possible when there any strings.
    If StringObj.Count > 0 Then
      BT_Strings.Enabled = True
    Else
      BT_Strings.Enabled = False
    End If

    Dim IsRemark as boolean = True
    Dim IsLink as boolean = false
    Dim IsListElements As Boolean = False

    ' The endpoint test comes first, so a record that is both a help-menu endpoint and a
    ' localisable list box gets the link boxes. A plain list box record instead sets
    ' IsListElements to True and hides the remark and link boxes.
    If LD.HelpMenu_IsEndpoint Then
      TB_LinkP18.Text = LD.HelpMenu_GetLink(ProntoLib.DeviceInfo.ProntoDeviceTypes.PRONTO_18)
      TB_LinkQS.Text = LD.HelpMenu_GetLink(ProntoLib.DeviceInfo.ProntoDeviceTypes.DbPlayer)
      IsRemark = False
      IsLink = True
      IsListElements = False
    ElseIf LD.IsLocalisableListBox Then
      TB_ListElements.Text = LD.remark
      IsRemark = False
      IsLink = False
      IsListElements = True
    End If

    L_remark.Enabled = IsRemark
    L_LinkP18.Enabled = IsLink
    L_LinkQS.Enabled = IsLink
    L_ListElements.Enabled = IsListElements
    '
    L_remark.Visible = IsRemark
    L_LinkP18.Visible = IsLink
    L_LinkQS.Visible = IsLink
    L_ListElements.Visible = IsListElements
    '
    TB_remark.Enabled = IsRemark
    TB_LinkP18.Enabled = IsLink
    TB_LinkQS.Enabled = IsLink
    TB_ListElements.Enabled = IsListElements
    '
    TB_remark.Visible = IsRemark
    TB_LinkP18.Visible = IsLink
    TB_LinkQS.Visible = IsLink
    TB_ListElements.Visible = IsListElements

    TB_braille.Focus()
  End Sub 'init

  Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_OK.Click

    ' Set localisation data.
    If TB_braille.Modified Then LD.braille = TB_braille.Text
    ' Setting Text in init clears Modified, so only the user's edits are written back into LD.
    If TB_speech.Modified Then LD.speech = TB_speech.Text
    If TB_wave.Modified Then LD.wave = TB_wave.Text
    If TB_shortcut.Modified Then LD.shortcut = TB_shortcut.Text
    If TB_help.Modified Then LD.help = TB_help.Text
    If TB_AutoSpeech.Modified Then LD.AutoSpeech = TB_AutoSpeech.Text
    If TB_AutoWave.Modified Then LD.AutoWave = TB_AutoWave.Text
    ' Only the first changed box among remark, links and list elements is applied. Normally only
    ' the visible one can change.
    If TB_remark.Modified Then
      LD.remark = TB_remark.Text
    ElseIf (TB_LinkP18.Modified Or TB_LinkQS.Modified) Then
      ' Both links are written together, even when only one box was edited.
      LD.HelpMenu_SetLinks(TB_LinkP18.Text, TB_LinkQS.Text)
    ElseIf TB_ListElements.Modified Then
      LD.remark = TB_ListElements.Text
    End If
    '
    ' Callback
    If Not callback Is Nothing Then callback.Invoke(DialogResult.OK, LD)
    '
    Me.Hide()
  End Sub

  ''' <summary>
  ''' Cancel passes Nothing, so the callback must handle a null LocData.
  ''' </summary>
  Private Sub Bt_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_cancel.Click
    ' Callback
    If Not callback Is Nothing Then callback.Invoke(DialogResult.Cancel, Nothing)
    '
    Me.Hide()
  End Sub

  Private Sub BT_Strings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Strings.Click
    ' The list given to init is handed to the LocalizeStrings window, which was created once in
    ' MyNew.
    Me.LocStrings.Show(StringObj)
  End Sub

End Class
