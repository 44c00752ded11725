' Constructs the line calculator form: the designer call builds the controls, then MyNew runs, and
' the fields below hold per-instance state for speech, text box cursor and selection, and the last
' result.
Option Strict Off
Option Explicit On
Imports Pronto.ExpressionEvaluator.Parser
Imports Pronto.ExpressionEvaluator.ParserFunctions
Imports Pronto.ExpressionEvaluator.Variables
Imports System.Threading

Partial Public Class frmLineCalculator
    Inherits System.Windows.Forms.Form


#Region "Windows Form Designer generated code "
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must stay after InitializeComponent so the controls already exist when MyNew runs.
        MyNew()


    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Passes disposing straight to the base form; nothing extra is released here.
        MyBase.Dispose(disposing)

    End Sub

#End Region

    Dim boInitForm As Boolean = False
    Dim boLoadForm As Boolean = False
    Dim boPreLoadForm As Boolean = False

    Dim intCursorPositionLineCalculatorTextBox As Integer = 0

    Dim m_boLineCalculatorSpeak As Boolean = True
    Dim m_boLineCalculatorSpeakNextString As Boolean = True
    Dim m_strSpeakString As String = ""
    Dim m_intSpeakCalulatorLineVerbalizedFlag As Integer = 0
    Dim m_intSpeakInsertReplaceVarInCalculatorLineFlag As Integer = 0

    Dim boMakeLineCalculatorTextBoxSelection As Boolean = True
    ''' <summary>
    ''' Starts at -1, below any valid text position.
    ''' </summary>
    Dim intStartPositionLineCalculatorTextBoxSelection As Integer = -1

    Dim boChangeCalculatorLineByProgramm As Boolean = False

    Dim m_strResultLast As String = ""

End Class
