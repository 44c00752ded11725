''' <summary>
''' Shows the current cursor position in a form and lets the user pick a new target as an absolute
''' position, a percentage ending in "%", or a page, line and column. Show keeps the passed
''' PositionData as the baseline and fills the text boxes from it, so Show must run before OK is
''' clicked. OK builds a fresh PositionData and works out which kind of target was entered. Both
''' buttons set Editor.SuppressEditorMessage, hide the form and raise done; Cancel passes Nothing
''' for both arguments.
''' </summary>
Public Class Position
    Public Class PositionData
        Public pos, percent, page, line, column As Int32
    End Class

    ''' <summary>
    ''' ChangedPar tells the handler which fields of data hold the requested target.
    ''' </summary>
    Public Delegate Sub doneEventHandler(ByVal ChangedPar As enChangedPar, ByVal data As PositionData)
    Public Event done As doneEventHandler

    Private WithEvents FormReader As FormReader
#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub
#End Region

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
        End With
    End Sub

    ''' <summary>
    ''' Baseline from Show; ReadData compares the new input against it.
    ''' </summary>
    Private data As PositionData
    Public Overloads Sub Show(ByVal data As PositionData)
        Me.data = data
        Dim txt As String
        With data
            txt = Editor.str.MBBrlCurpos.Replace("_PERCENT_", data.percent.ToString).Replace("_POSITION_", .pos.ToString)
            TB_CurrPosition.Text = txt
            TB_NewPos.Text = data.pos.ToString
            TB_Page.Text = .page.ToString
            TB_Line.Text = .line.ToString
            TB_Column.Text = .column.ToString
        End With
        Me.Focus()
        TB_CurrPosition.Focus()
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        DoJumpClick()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click

        DoCancelClick()
    End Sub

    Private Sub DoCancelClick()
        Editor.SuppressEditorMessage = True
        Me.Hide()
        ' In VB, Nothing for the enum argument arrives as none (0).
        RaiseEvent done(Nothing, Nothing)
    End Sub

    Private Sub DoJumpClick()
        Dim data As New PositionData, ChangedPar As enChangedPar
        ReadData(data, ChangedPar)
        Editor.SuppressEditorMessage = True
        Me.Hide()
        RaiseEvent done(ChangedPar, data)
    End Sub

    ''' <summary>
    ''' Checks in a fixed priority order and stops at the first match: percent, then position, then
    ''' page, line and column. For example, "50%" gives percent 50, and an unchanged position falls
    ''' through to the page check.
    ''' </summary>
    Private Sub ReadData(ByRef d As PositionData, ByRef ChangedPar As enChangedPar)
        ChangedPar = enChangedPar.none
        Dim i As Int32 = TB_NewPos.Text.IndexOf(CChar("%"))
        ' A "%" at index 0, as in "%" alone, is not taken as a percentage.
        If i > 0 Then
            d.percent = ReadInt(TB_NewPos.Text.Substring(0, i))
            If d.percent >= 0 And d.percent <= 100 Then
                ChangedPar = enChangedPar.percent
                Exit Sub
            End If
        End If

        d.pos = ReadInt(TB_NewPos.Text)
        If d.pos >= 0 And d.pos <> Me.data.pos Then
            ChangedPar = enChangedPar.position
            Exit Sub
        End If

        d.page = ReadInt(TB_Page.Text)
        d.line = ReadInt(TB_Line.Text)
        d.column = ReadInt(TB_Column.Text)
        ' A zero becomes 1, but a failed parse (-1) stays negative and blocks the change.
        If d.page = 0 Then d.page = 1
        If d.line = 0 Then d.line = 1
        If d.column = 0 Then d.column = 1

        If d.page > 0 And d.line > 0 And d.column > 0 AndAlso _
           (d.page <> Me.data.page Or d.line <> Me.data.line Or d.column <> Me.data.column) Then
            ChangedPar = enChangedPar.PageLineColumn
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 on any parse failure, including empty text or overflow.
    ''' </summary>
    Private Function ReadInt(ByVal txt As String) As Int32
        Try
            Return Int32.Parse(txt)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Enum enChangedPar
        none = 0
        percent = 1
        position = 2
        PageLineColumn = 3
    End Enum
End Class
