' Offers a list of lookup targets for a word and hands the chosen one, with the word filled in, to
' AppManager.OfferFile. Show reuses one shared form, and each call to init reloads the name/target
' pairs from an XML file in the localized path. Because of this, edits to that file take effect on
' the next Show. The names and targets lists run in parallel, so list-box index i selects
' targets(i). The dialog is non-modal and hides itself after OK or Cancel.
Imports System.Xml
Imports System.IO
Imports Pronto.Controls
Imports Pronto.StringsBrWri

Namespace StandardDialogs
Public Class LookupWord

    Private Shared MyObject As LookupWord
    Protected WithEvents FormReader As FormReader

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub

#Region "interface"
    Public Shared Sub Show(ByVal word As String)
        If MyObject Is Nothing Then MyObject = New LookupWord
        MyObject.init(word)
    End Sub
#End Region

    ''' <summary>
    ''' Filled by ReadFile in parallel with targets. Entry i is the label shown in LB_Target, and
    ''' targets(i) is the template for that label.
    ''' </summary>
    Private names As New List(Of String)
    Private targets As New List(Of String)
    Private Shared XMLFile As String = "LookupWords.xml"

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        Me.BtOK.Text = Strings.Buttons.OK
        Me.Btcancel.Text = Strings.Buttons.Cancel

        FormReader.LocalizeControls(XMLFile, Nothing)

        FormReader.SetDefaultButton(BtOK)
        FormReader.SetCancelButton(Btcancel)
    End Sub


    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Dim executed As Boolean = False
        Dim word As String = TbWord.Text.Trim()
        Dim t As Integer = LB_Target.SelectedIndex

        ' Rejects no selection (-1) and any index beyond the loaded targets. In that case an error
        ' beep sounds and nothing is offered.
        If (t >= 0 And t < targets.Count) Then
            ' Every "_WORD_" placeholder in the template is replaced by the trimmed text. For
            ' example, template "a_WORD_b" with text "cat" gives "acatb".
            word = targets(t).Replace("_WORD_", word)

            AppManager.OfferFile(word, Nothing, executed)
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If

        Me.Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
    End Sub

    Private Sub init(ByVal word As String)
        word = word.Trim()
        TbWord.Text = word

        ' Read on every Show, so the list reflects the current file contents.
        Dim xmlfname As String = Strings.Pathes.Localize(-1) + "\" + XMLFile
        ReadFile(xmlfname, names, targets)
        LB_Target.Items.Clear()

        For i As Integer = 0 To names.Count - 1
            LB_Target.Items.Add(names(i))
        Next

        ' Preselecting the first entry lets OK work without an explicit choice. Exceptions from
        ' setting the selection are ignored.
        If names.Count > 0 Then
            Try
                LB_Target.SelectedIndex = 0
            Catch ex As Exception
            End Try
        End If

        ' With an empty word, focus goes to the text box so one can be typed. Otherwise focus goes
        ' straight to the target list.
        If word = "" Then
            FormReader.SetInitialFocus(TbWord)
        Else
            FormReader.SetInitialFocus(LB_Target)
        End If
        MyBase.Show()
    End Sub

#Region "read config"
    ''' <summary>
    ''' Expects a root element whose depth-1 children have names starting with "item". Each of these
    ''' holds "name" and "target" elements whose text sits at depth 3. Other elements and text are
    ''' skipped.
    ''' </summary>
    Private Shared Function ReadFile(ByVal fname As String, ByRef names As List(Of String), ByRef targets As List(Of String)) As Integer
        Try
            Dim reader As XmlTextReader

            ' OpenOrCreate creates an empty file when it is missing. Reading that file then fails
            ' inside the inner Try and leaves the lists empty.
            reader = New XmlTextReader(File.Open(fname, FileMode.OpenOrCreate))
            reader.WhitespaceHandling = WhitespaceHandling.All
            reader.XmlResolver = Nothing

            Dim cur_name_1 As String = ""
            Dim cur_name_2 As String = ""
            Dim cur_value_2 As String = ""
            Dim cur_item_name As String = ""
            Dim cur_item_target As String = ""

            ' The lists are cleared only after the file has opened, so if opening fails they keep
            ' the pairs from the previous load.
            names.Clear()
            targets.Clear()

            Try
                Do While (reader.Read())
                    If reader.NodeType = XmlNodeType.Element Then
                        ' A new depth-1 element discards any half-collected pair from the previous
                        ' item.
                        If reader.Depth = 1 Then
                            cur_name_1 = reader.Name
                            cur_name_2 = ""
                            cur_value_2 = ""
                            cur_item_name = ""
                            cur_item_target = ""
                        ElseIf reader.Depth = 2 Then
                            cur_name_2 = reader.Name
                            cur_value_2 = ""
                        End If

                    ElseIf reader.NodeType = XmlNodeType.Text Then
                        If (reader.Depth = 3) And (cur_name_1.StartsWith("item")) Then
                            If cur_name_2 = "name" Then
                                cur_item_name = reader.Value
                            ElseIf cur_name_2 = "target" Then
                                cur_item_target = reader.Value
                            End If
                            ' A pair is recorded as soon as both texts are non-empty and is then
                            ' reset. An item missing either part therefore contributes nothing,
                            ' and the order of name and target within an item does not matter.
                            If Not (cur_item_name = "" Or cur_item_target = "") Then
                                names.Add(cur_item_name)
                                targets.Add(cur_item_target)
                                cur_item_name = ""
                                cur_item_target = ""
                            End If
                        End If
                    End If
                Loop
            Catch ex As Exception
            End Try

            ' A parse error ends the loop but keeps the pairs read so far, and the reader is still
            ' closed here.
            reader.Close()

        Catch ex As Exception
            ' Reached when the file cannot be opened or the reader cannot be created. The failure
            ' is logged together with the file name.
            err_file.write("Xml-error in file " + fname, False)
        End Try

    End Function
#End Region

End Class
End Namespace
