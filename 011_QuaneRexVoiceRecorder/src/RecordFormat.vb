' Shows a list of recording formats and reports the user's choice through OnDialogResult. The
' constructor stores the strings before Init runs, because Init fills the list with the four mono
' labels from them. Each Show call then adds or removes the four stereo labels, so indexes 0 to 3
' are mono and 4 to 7 are stereo. OK raises the event with the selected index and the stereo flag,
' then hides the form; Cancel only hides it.
Imports Pronto
Public Class RecordFormat

#Region "Declarations"
    Private WithEvents oFR As Pronto.FormReader
    Public Event OnDialogResult(ByVal dialogResult As System.Windows.Forms.DialogResult, ByVal value As Integer, ByVal isStereo As Boolean)
    Private str As Voice_Strings

    ''' <summary>
    ''' Set by each Show call and passed back unchanged when OK is clicked.
    ''' </summary>
    Private stereo As Boolean
#End Region

#Region "Constructors"
    Public Sub New(ByVal strings As Voice_Strings)
        MyBase.New()

        ' Make the required call to the Windows Forms Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        str = strings
        Init()
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the local language strings for form's elements and fills the format list
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init()
        oFR = New Pronto.FormReader(Me, False)

        'Localize texts
        oFR.LocalizeControls("Voice.xml", Nothing)

        'SetCancelButton and set DefaultButton
        oFR.SetDefaultButton(btnOk)
        oFR.SetCancelButton(btnCancel)

        lstFormats.Items.Add(str.Record_Format_WAV)
        lstFormats.Items.Add(str.Record_Format_MP3_96Kbs)
        lstFormats.Items.Add(str.Record_Format_MP3_128Kbs)
        lstFormats.Items.Add(str.Record_Format_MP3_192Kbs)
    End Sub

    Public Overloads Sub Show(ByVal crtLstIndex As Integer, Optional ByVal showStereo As Boolean = False)
        stereo = showStereo
        populateListFormats()

        lstFormats.Focus()
        ' An index past the last item is ignored and SelectedIndex is left as it is, e.g. 5 when
        ' only the four mono items are listed.
        If crtLstIndex <= lstFormats.Items.Count - 1 Then
            lstFormats.SelectedIndex = crtLstIndex
        End If
        MyBase.Show()
    End Sub

    Private Sub populateListFormats()

        If stereo Then
            ' Count is 4 after Init and 8 once the stereo labels are in, so these checks make
            ' repeated Show calls add or remove the stereo set only once.
            If lstFormats.Items.Count < 5 Then
                lstFormats.Items.Add(str.Record_Format_WAV_Stereo)
                lstFormats.Items.Add(str.Record_Format_MP3_96Kbs_Stereo)
                lstFormats.Items.Add(str.Record_Format_MP3_128Kbs_Stereo)
                lstFormats.Items.Add(str.Record_Format_MP3_192Kbs_Stereo)
            End If

        Else
            If lstFormats.Items.Count > 5 Then
                lstFormats.Items.Remove(str.Record_Format_WAV_Stereo)
                lstFormats.Items.Remove(str.Record_Format_MP3_96Kbs_Stereo)
                lstFormats.Items.Remove(str.Record_Format_MP3_128Kbs_Stereo)
                lstFormats.Items.Remove(str.Record_Format_MP3_192Kbs_Stereo)
            End If


        End If

    End Sub

#End Region

#Region "Event Handlers"
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        RaiseEvent OnDialogResult(Windows.Forms.DialogResult.OK, lstFormats.SelectedIndex, stereo)
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub
#End Region

End Class
