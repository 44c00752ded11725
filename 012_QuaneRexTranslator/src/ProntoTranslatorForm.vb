Imports System.Web.Services.Protocols
Imports Pronto
Imports Pronto.Controls
Imports System.Text.RegularExpressions
Imports Pronto.StandardDialogs


''' <summary>
''' Translator window: requests the service's languages asynchronously, offers only those with a
''' braille table present, and shows results. It can be opened from the menu item or by an offered
''' string.
''' </summary>
Public Class ProntoTranslatorForm
    ''' <summary>
    ''' Matches WriteToTextBox so OnTranslationEnd can marshal the result back to the UI thread
    ''' through Invoke.
    ''' </summary>
    Public Delegate Sub SetTextDelegate(ByVal textbox As Pronto.Controls.TextBox, ByVal message As String)
    Private Delegate Sub LoadProviderListDelegate(ByVal providers As QuaneRexTranslator.EVVELIOTranslator.provider())
    Friend Shared AppStrings As New Strings()
    Private WithEvents FormReader As FormReader
    Private WithEvents AppManager As AppManager

    ''' <summary>
    ''' Filled from AppStrings in the constructor, before any provider list arrives.
    ''' LoadProviderList uses it to look up display names and skips IDs it lacks.
    ''' </summary>
    Friend Shared Langs As Dictionary(Of String, String)

    Private oTranslator As QuaneRexTranslator.EVVELIOTranslator.API

    'InfoBox = Fenster "Bitte warten"
    Private infoBox As InfoBox
    ''' <summary>
    ''' These codes are the defaults for the menu item, and also serve as the "de" and "en" keys in
    ''' AddAllBrailleTables.
    ''' </summary>
    Private Const IN_LANG As String = "de"
    Private Const OUT_LANG As String = "en"

    Private BRAILLE_PATH As String = ProntoLib.Utilities.ProntoDirectory + "\Braille"
    Private inLang As String = IN_LANG
    Private outLang As String = OUT_LANG
    ''' <summary>
    ''' Becomes True only after a provider list with at least one provider arrives. Until then,
    ''' every ShowMe with languages reloads providers instead of just selecting.
    ''' </summary>
    Private initialized As Boolean = False

    ''' <summary>
    ''' Maps a language code to the .u2b file names any one of which makes that language usable.
    ''' </summary>
    Private brailleTables As Dictionary(Of String, String())

    ''' <summary>
    ''' Language codes whose table files exist. A code appears once per matching file, so duplicates
    ''' are possible and harmless for LangAvailableOnPronto.
    ''' </summary>
    Private existingBrailleTables As List(Of String)

    Private decoder As DecodeClass

    Private trustPolicy As TrustAllCertificatePolicy

    Public Sub New()
        InitializeComponent()
        'Add to AppMenu

        Me.AppManager = New AppManager(Me)

        Me.AppManager.AddMenuItem("Pronto Translator", AppManager.MenuSection.main, 1000)
        Me.FormReader = New FormReader(Me, False)
        Me.FormReader.LocalizeControls("Translator.xml", Nothing)
        Me.FormReader.LocalizeStrings(Me.AppStrings, "Translator.xml", "")
        Me.FormReader.SetDefaultButton(Me.btnTranslate)

        ' AddAllBrailleTables must run before GetBrailleTables, which iterates the dictionary it
        ' builds.
        AddAllBrailleTables()
        Langs = Me.AppStrings.GetLangs()
        GetBrailleTables()
        Me.infoBox = New InfoBox
        Me.oTranslator = New EVVELIOTranslator.API
        Me.decoder = New DecodeClass
        Me.trustPolicy = New TrustAllCertificatePolicy()


        ' Init runs last because it writes into oTranslator and trustPolicy, which are created
        ' just above.
        Me.Init()
    End Sub

    ''' <summary>
    ''' Starts the request and returns at once. The wait box stays up until LoadProviderList hides
    ''' it, or until the catch below does if the Begin call throws synchronously.
    ''' </summary>
    Private Sub LoadProviders()
        infoBox.Show(Me.AppStrings.PLEASE_WAIT)
        Try
            oTranslator.BeginGetProviders("dummy", AddressOf OnGetProviders, Nothing)
        Catch ex As Exception
            infoBox.Hide()
            StandardDialogs.MsgBox.Show(Me.AppStrings.GET_PROVIDERS_FAIL, _
             StandardDialogs.MsgBox.enButtons.ok, _
             StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the async callback thread, not the UI thread. Any failure leaves provs as Nothing,
    ''' which LoadProviderList reports as GET_PROVIDERS_FAIL.
    ''' </summary>
    Private Sub OnGetProviders(ByVal ar As IAsyncResult)
        Dim provs As EVVELIOTranslator.provider() = Nothing
        Try
            provs = oTranslator.EndGetProviders(ar)
        Catch ex As Exception

        End Try
        ' The array is wrapped in an Object() because a provider() would otherwise be taken as
        ' BeginInvoke's whole argument list.
        Me.BeginInvoke(New LoadProviderListDelegate(AddressOf LoadProviderList), New Object() {provs})
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A null or empty list hides the form and leaves initialized False, so
    ''' the next menu click retries.
    ''' </summary>
    Private Sub LoadProviderList(ByVal provs As QuaneRexTranslator. _
                                    EVVELIOTranslator.provider())
        infoBox.Hide()
        If provs Is Nothing Then
            Me.Hide()
            StandardDialogs.MsgBox.Show(Me.AppStrings.GET_PROVIDERS_FAIL, _
                                     StandardDialogs.MsgBox.enButtons.ok, _
                                     StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        If provs.Length = 0 Then
            Me.Hide()
            StandardDialogs.MsgBox.Show(Me.AppStrings.NO_PROVIDERS_FOUND, _
                                     StandardDialogs.MsgBox.enButtons.ok, _
                                     StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        ' Set before filling the lists so later ShowMe calls only reselect. Only the first
        ' provider's languages are used.
        initialized = True

        For Each langID As String In provs(0).languages
            Dim l As New Language(langID)
            Dim index As Integer
            ' GetCultureInfo throws for names it does not know, and Langs throws for IDs missing
            ' from the dictionary. Either case skips the language.
            Try
                Dim culture As System.Globalization.CultureInfo = _
                            System.Globalization.CultureInfo.GetCultureInfo(langID)
                l.Name = Langs(langID)
            Catch
                Continue For
            End Try

            ' The same Language object goes into both lists. The input selection is left alone in
            ' automatic mode, since that list is disabled.
            If LangAvailableOnPronto(langID) Then
                index = lstInputLang.Items.Add(l)
                If Not Me.chkAutomatic.Checked AndAlso _
                String.Compare(inLang, langID, True) = 0 Then
                    lstInputLang.SelectedIndex = index
                End If
                index = lstOutputLang.Items.Add(l)
                If String.Compare(outLang, langID, True) = 0 Then
                    lstOutputLang.SelectedIndex = index
                End If
            Else
                Continue For
            End If
        Next

        Me.txtInput.Focus()
    End Sub

    Private Sub AddAllBrailleTables()
        Me.brailleTables = New Dictionary(Of String, String())

        Me.brailleTables.Add("ar", New String() {"arabic.u2b"})
        Me.brailleTables.Add("hr", New String() {"croatian.u2b"})
        ' Several languages share europa.u2b. If that single file exists, de, da, fi, fr, it, no,
        ' ro, es and sv all become available.
        Me.brailleTables.Add("da", New String() {"danish.u2b", "europa.u2b"})
        Me.brailleTables.Add("nl", New String() {"dutch.u2b"})
        Me.brailleTables.Add(OUT_LANG, New String() {"us.u2b"})
        Me.brailleTables.Add("fi", New String() {"finnish.u2b", "europa.u2b"})
        Me.brailleTables.Add("fr", New String() {"tbfr2007.u2b", "france.u2b", "europa.u2b"})
        Me.brailleTables.Add(IN_LANG, New String() {"europa.u2b"})
        Me.brailleTables.Add("el", New String() {"greek.u2b"})
        Me.brailleTables.Add("he", New String() {"hebarb.u2b", "hebarb8-p.u2b", "eurhebarab.u2b"})
        Me.brailleTables.Add("hu", New String() {"hu.u2b"})
        Me.brailleTables.Add("it", New String() {"italian.u2b", "europa.u2b"})
        Me.brailleTables.Add("no", New String() {"norwegian.u2b", "europa.u2b"})
        Me.brailleTables.Add("pl", New String() {"polish.u2b"})
        Me.brailleTables.Add("pt", New String() {"portugal.u2b"})
        Me.brailleTables.Add("ro", New String() {"europa.u2b"})
        Me.brailleTables.Add("ru", New String() {"russian.u2b"})
        Me.brailleTables.Add("es", New String() {"spain.u2b", "europa.u2b"})
        Me.brailleTables.Add("sv", New String() {"swedish.u2b", "europa.u2b"})
        Me.brailleTables.Add("tr", New String() {"turk.u2b"})
    End Sub

    ''' <summary>
    ''' DirectoryInfo.GetFiles throws if the Braille folder does not exist. Because this runs from
    ''' the constructor, that would stop construction.
    ''' </summary>
    Private Sub GetBrailleTables()
        Dim b_path As New IO.DirectoryInfo(BRAILLE_PATH)
        Dim files As IO.FileInfo() = b_path.GetFiles("*.u2b")
        Dim filename As String

        Me.existingBrailleTables = New List(Of String)

        For Each fileInfo As IO.FileInfo In files
            filename = fileInfo.Name
            For Each entry As KeyValuePair(Of String, String()) In Me.brailleTables
                ' The file name is lowercased because the stored names are lowercase and Array
                ' Contains compares exactly. For example, "Danish.U2B" becomes "danish.u2b" and
                ' adds "da".
                If entry.Value.Contains(filename.ToLower()) Then
                    Me.existingBrailleTables.Add(entry.Key)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Case-insensitive membership test against existingBrailleTables.
    ''' </summary>
    Private Function LangAvailableOnPronto(ByVal langShortName As String) As Boolean
        For Each storedLangShortName As String In Me.existingBrailleTables
            If langShortName.ToLower() = storedLangShortName.ToLower() Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Case-insensitive, so "EN" selects an item with LangID "en". If nothing matches, the previous
    ''' selection stays.
    ''' </summary>
    Private Sub SelectLang(ByVal lb As System.Windows.Forms.ListBox, ByVal lang As String)
        Dim item As Language
        For i As Integer = 0 To lb.Items.Count - 1
            item = CType(lb.Items(i), Language)
            If String.Compare(item.LangID, lang, True) = 0 Then
                lb.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    Private Sub ShowMe()
        If Not Me.Visible Then
            Me.Show()
        End If
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Only spaces are trimmed from the text, and Nothing leaves the input box unchanged.
    ''' </summary>
    Private Sub ShowMe(ByVal text As String, ByVal inLang As String, ByVal outLang As String)
        ShowMe()
        If text IsNot Nothing Then
            Me.txtInput.Text = text.Trim(" "c)
        End If
        ' Setting Checked raises CheckedChanged, which enables or disables lstInputLang. "Auto" in
        ' any case counts as automatic.
        Me.chkAutomatic.Checked = String.Compare(inLang, "auto", True) = 0
        ' Before initialization the languages are only stored, and LoadProviderList applies them
        ' once the list arrives.
        If Not initialized Then
            Me.inLang = inLang
            Me.outLang = outLang
            LoadProviders()
        Else
            If Not Me.chkAutomatic.Checked Then
                SelectLang(Me.lstInputLang, inLang)
            End If
            SelectLang(Me.lstOutputLang, outLang)
            Me.txtInput.Focus()
        End If
    End Sub

    Private Sub Init()
        ' Stops .NET from sending an Expect: 100-continue header and waiting for the server's
        ' interim reply before the body.
        System.Net.ServicePointManager.Expect100Continue = False
        Dim myCred As New Net.NetworkCredential()
        ' Both values come from the decoder and are handed to the service proxy and to trustPolicy
        ' alike.
        myCred.Password = Me.GetData("ENCRYPTED_PASSWORD_PLACEHOLDER")
        myCred.UserName = Me.GetData("ENCRYPTED_USERNAME_PLACEHOLDER")

        Me.trustPolicy.Pass = myCred.Password
        Me.trustPolicy.User = myCred.UserName

        Me.oTranslator.Credentials = myCred
    End Sub

    Private Function GetData(ByVal encData As String) As String
        Dim decdata As String = Me.decoder.Decrypt(encData)
        Return decdata
    End Function


#Region " Message handling "

    ''' <summary>
    ''' Claims an offered string only if it fits the pattern. Otherwise consumed stays False so
    ''' other handlers can take it.
    ''' </summary>
    Private Sub AppManager_On_FileOffered(ByVal SelectedFile As String, _
                                          ByVal MarkedFiles As System.Collections.ArrayList, _
                                          ByRef consumed As Boolean) _
     Handles AppManager.On_FileOffered
        ' Case-sensitive. For example, "QuaneRex_Translator:de-en:Guten Tag" yields lang_in "de",
        ' lang_out "en", text "Guten Tag". For "de-AT-en:x", lang_out rejects "AT", so the engine
        ' backtracks to lang_in "de-AT".
        Static rgx As New Regex("QuaneRex_Translator:(?<lang_in>(?:[a-z]{2,3})|(?:[a-z]{2,3}-[a-zA-Z]+)|(?:auto))-(?<lang_out>[a-z]{2,3}|(?:[a-z]{2,3}-[a-zA-Z]+)):(?<text>(?:.|\n|\r|\t)+)", RegexOptions.Compiled)
        Dim m As Match = rgx.Match(SelectedFile)
        If Not m.Success Then
            consumed = False
            Return
        End If
        'Choose action:
        Dim in_lang As String = m.Groups("lang_in").Value
        Dim out_lang As String = m.Groups("lang_out").Value
        Dim text As String = m.Groups("text").Value
        consumed = True
        ShowMe(text, in_lang, out_lang)
    End Sub

#End Region

#Region " Pronto menu focused "

    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) _
     Handles AppManager.On_MenuItemClick
        'User has selected the menu item that has been added through the 
        'AppManager. Show the windows and set it to the top!
        If Not initialized Then
            ' Uses the defaults, which also clears automatic mode because "de" is not "auto".
            ShowMe(Nothing, IN_LANG, OUT_LANG)
        Else
            ShowMe()
            Me.txtInput.Focus()
        End If
    End Sub

#End Region

    Private Sub chkAutomatic_CheckStateChanged(ByVal sender As System.Object, _
     ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        Me.lstInputLang.Enabled = Not Me.chkAutomatic.Checked
    End Sub

    ''' <summary>
    ''' Checks the input language first, and only when not automatic, then the output language. Each
    ''' check returns before the wait box appears.
    ''' </summary>
    Private Sub btnTranslate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTranslate.Click
        If Not chkAutomatic.Checked AndAlso (lstInputLang.SelectedItem Is Nothing) Then
            Pronto.StandardDialogs.MsgBox.Show(Me.AppStrings.SELECT_INPUT_LANG, _
                                      StandardDialogs.MsgBox.enButtons.ok, _
                                      StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        If lstOutputLang.SelectedItem Is Nothing Then
            Pronto.StandardDialogs.MsgBox.Show(Me.AppStrings.SELECT_OUTPUT_LANG, _
                                      StandardDialogs.MsgBox.enButtons.ok, _
                                      StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        Dim destLang As Language = CType(lstOutputLang.SelectedItem, Language)

        ' The wait box is shown inside Try so a synchronous failure of a Begin call still hides
        ' it.
        Try
            infoBox.Show(Me.AppStrings.PLEASE_WAIT)

            ' The async state tells OnTranslationEnd which End method to call: "TranslateTo" for
            ' automatic, Nothing for a fixed source.
            If chkAutomatic.Checked Then
                Me.oTranslator.BeginTranslateTo("dummy", txtInput.Text, destLang.LangID, _
                                               AddressOf OnTranslationEnd, "TranslateTo")
            Else
                Dim sourceLang As Language = CType(lstInputLang.SelectedItem, Language)
                Me.oTranslator.BeginTranslateFromTo("dummy", txtInput.Text, _
                                                   sourceLang.LangID, destLang.LangID, _
                                                   AddressOf OnTranslationEnd, Nothing)

            End If
        Catch ex As Exception
            infoBox.Hide()
            StandardDialogs.MsgBox.Show(Me.AppStrings.TRANSLATE_FAILED, _
                                      StandardDialogs.MsgBox.enButtons.ok, _
                                      StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A Nothing message means the translation failed or threw in
    ''' OnTranslationEnd.
    ''' </summary>
    Private Sub WriteToTextBox(ByVal textbox As Pronto.Controls.TextBox, ByVal message As String)
        infoBox.Hide()
        If message Is Nothing Then
            StandardDialogs.MsgBox.Show(Me.AppStrings.TRANSLATE_FAILED, _
                                      StandardDialogs.MsgBox.enButtons.ok, _
                                      StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        textbox.Text = message
        textbox.Focus()
    End Sub
    Private Sub OnTranslationEnd(ByVal ar As IAsyncResult)
        Dim result As String = Nothing
        Try
            ' Relies on the state set in btnTranslate_Click. Calling the wrong End method would
            ' throw, and that would become a failed translation.
            If ar.AsyncState Is Nothing Then
                result = Me.oTranslator.EndTranslateFromTo(ar)
            Else
                result = Me.oTranslator.EndTranslateTo(ar)
            End If
        Catch ex As Exception
        End Try

        ' Invoke blocks this callback thread until the UI thread has written the result or shown
        ' the failure box.
        Me.Invoke(New SetTextDelegate(AddressOf WriteToTextBox), New Object() {txtOutput, result})

    End Sub

End Class
