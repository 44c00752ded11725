Imports System.Reflection
Imports System.Windows.Forms
Imports DaldaNix
Imports Xunit

''' <summary>
''' 020_DaldaNix: the line calculator in the running program, driven through its menu items as the
''' form joins them (on the program's UI thread).
''' </summary>
<Collection("Pronto started")>
Public Class LineCalculatorTests

    ''' <summary>
    ''' Shared, so the calculator opened once serves every test instance; xUnit builds a new
    ''' instance per test, and the line, history, memory and settings carry over from one test to
    ''' the next.
    ''' </summary>
    Private Shared opened As Form

    ''' <summary>The calculator the loader created, shown through its main-menu item.</summary>
    Private ReadOnly frm As Form

    Public Sub New(ByVal start As StartFixture)
        Assert.True(start.Shown, "the main menu was not shown")
        ' Opens the form only on the first construction; later tests take the same form.
        If opened Is Nothing Then
            opened = CType(OnUi(Function() OpenFromMainMenu()), Form)
        End If
        frm = opened
    End Sub

    Private Shared Function OpenFromMainMenu() As Form
        ' Clicks each item of the first main-menu submenu whose text begins with "calculator".
        For Each mi As MenuItem In Pronto.Globals.ProntoMenu.Menu.MenuItems(0).MenuItems
            If mi.Text.StartsWith("calculator") Then mi.PerformClick()
        Next
        ' The calculator is found by type and visibility among the open forms; if none is visible
        ' the result is Nothing, which MainMenuItem_ShowsTheCalculator catches.
        For Each f As Form In Application.OpenForms
            If TypeOf f Is frmLineCalculator AndAlso f.Visible Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clicks the items in the order given, one call each, so each item acts on the line the one
    ''' before it left.
    ''' </summary>
    Private Sub Click(ByVal ParamArray names() As String)
        For Each name As String In names
            DoUi(Sub() DirectCast(M(frm, name), MenuItem).PerformClick())
        Next
    End Sub

    ''' <summary>Types the line as a user does: the caret stands at its end.</summary>
    Private Property Line As String
        Get
            Return CStr(OnUi(Function() DirectCast(M(frm, "LineCalculatorTextBox"), TextBox).Text))
        End Get
        Set(ByVal value As String)
            DoUi(Sub()
                     Dim tb As TextBox = DirectCast(M(frm, "LineCalculatorTextBox"), TextBox)
                     tb.Text = value
                     ' Puts the caret after the typed text, so items that insert at the caret
                     ' append to the line and backward deletion removes its last character.
                     tb.SelectionStart = value.Length
                 End Sub)
        End Set
    End Property

    <Fact>
    Public Sub MainMenuItem_ShowsTheCalculator()
        Assert.NotNull(frm)
    End Sub

    <Fact>
    Public Sub Execute_ShowsResultAndKeepsItInHistory()
        ' The result is appended after "=": 3*4 is taken first, giving 2+12=14.
        Line = "2+3*4"
        Click("MI_execute_calculation")
        Assert.Equal("2+3*4=14", Line)
        ' Typing "1" and then recalling the last history line brings back the whole executed line,
        ' result included.
        Line = "1"
        Click("MI_calculator_line_list_last")
        Assert.Equal("2+3*4=14", Line)
    End Sub

    <Fact>
    Public Sub Execute_ShowsTheErrorMessageInTheInfoBox()
        Line = "1/0"
        Click("MI_execute_calculation")
        Assert.Equal("division by zero", OnUi(Function() DirectCast(M(frm, "InfoTextBox"), TextBox).Text))
    End Sub

    <Fact>
    Public Sub OperationItems_InsertTheirTextAtTheCaret()
        ' Clearing first matters because the form is shared. The logarithm item brings its own
        ' opening bracket, so the sequence reads ln(e)+pi/pi.
        Click("MI_clear_calculation_line", "MI_logarithm", "MI_Euler", "MI_bracket_close", "MI_plus", "MI_pi", "MI_division", "MI_pi")
        Assert.Equal("ln(e)+pi/pi", Line)
        Click("MI_execute_calculation")
        ' ln(e) is 1 and pi/pi is 1, giving 2.
        Assert.Equal("ln(e)+pi/pi=2", Line)
    End Sub

    <Fact>
    Public Sub Conversion_CalculatesTheConvertedLine()
        Line = "212"
        ' The conversion wraps the line into its formula and executes it: (212-32)*5/9 = 180*5/9 =
        ' 100.
        Click("MI_FahrenheitInCelsius")
        Assert.Equal("(212-32)*5/9=100", Line)
    End Sub

    <Fact>
    Public Sub UserConstant_StoresTheLineAndIsInsertedAsNameOrValue()
        Line = "3+4"
        ' InsertInX stores "3+4" in x. After the clear, InsertX inserts the name "x" and
        ' InsertXEntry inserts the value 7, so the line x+7 gives 7+7=14.
        Click("MI_InsertInX", "MI_clear_calculation_line", "MI_InsertX", "MI_plus", "MI_InsertXEntry", "MI_execute_calculation")
        Assert.Equal("x+7=14", Line)
    End Sub

    <Fact>
    Public Sub ClearLineAndDeleteCharacterBackward()
        Line = "12+3"
        Click("MI_clear_character_backward")
        Assert.Equal("12+", Line)
        Click("MI_clear_calculation_line")
        Assert.Equal("", Line)
    End Sub

    <Fact>
    Public Sub HistoryList_StepsBackToTheFirstLineAndForward()
        ' The history is cleared first so that only these three lines are in it.
        Click("MI_calculator_line_list_clear")
        For Each calculation As String In {"1+1", "2+2", "3+3"}
            Line = calculation
            Click("MI_execute_calculation")
        Next
        ' Four steps back over three lines still show the first, 1+1=2; one step forward then
        ' gives the second.
        Click("MI_calculator_line_list_previous", "MI_calculator_line_list_previous", "MI_calculator_line_list_previous", "MI_calculator_line_list_previous")
        Assert.Equal("1+1=2", Line)
        Click("MI_calculator_line_list_next")
        Assert.Equal("2+2=4", Line)
    End Sub

    <Fact>
    Public Sub MemoryList_PlusMinusInsertAndClear()
        ' Trace: plus 5 gives 5, plus 2*4 gives 13, minus 6 gives 7, and the last entry inserted
        ' into the cleared line is "7".
        Click("MI_memory_list_clear")
        Line = "5"
        Click("MI_memory_plus")
        Line = "2*4"
        Click("MI_memory_plus")
        Line = "6"
        Click("MI_memory_minus", "MI_clear_calculation_line", "MI_memory_last_insert")
        Assert.Equal("7", Line)
        Line = "9"
        ' Add stores 9 as a new entry after the 7; two steps back stop at the 7.
        Click("MI_memory_add", "MI_memory_list_previous", "MI_memory_list_previous")
        Assert.Equal("7", Line)
        ' Inserts the last entry, 9, and removes it, so afterwards the last entry is 7 again.
        Click("MI_memory_last_and_clear")
        Assert.Equal("9", Line)
        Click("MI_memory_list_last")
        Assert.Equal("7", Line)
    End Sub

    <Fact>
    Public Sub CopyResult_PutsTheLastResultOnTheClipboard()
        Line = "6*7"
        Click("MI_execute_calculation", "MI_CopyResultIntoClipboard")
        ' Only the result, 42, goes to the clipboard, not the whole line.
        Assert.Equal("42", OnUi(Function() Pronto.Tools.Clipboard.GetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)))
    End Sub

    <Fact>
    Public Sub Settings_DecimalPlacesAndCommaApplyToTheResult()
        ' Kept so that the Finally block can write the earlier settings back even when an
        ' assertion fails; later tests expect a point as separator.
        Dim saved As clsLineCalculator.SETTING_LINECALCULATOR_STRUCT = clsLineCalculator.structLineCalculatorSettings
        Try
            Click("MI_settings")
            DoUi(Sub()
                     Dim dlg As Object = M(frm, "objfrmLineCalculatorSettings")
                     DirectCast(M(dlg, "PostDecimalPositionsTextBox"), TextBox).Text = "2"
                     DirectCast(M(dlg, "CommaInPlaceOfPointAsPostDecimalPositionCheckBox"), CheckBox).Checked = True
                     DirectCast(M(dlg, "OKButton"), Button).PerformClick()
                 End Sub)
            Line = "10/3"
            Click("MI_execute_calculation")
            ' 10/3 is shown with two places and a comma.
            Assert.Equal("10/3=3,33", Line)
        Finally
            Dim calc As New clsLineCalculator
            calc.WriteLineCalculatorSettings(saved)
        End Try
    End Sub

End Class

''' <summary>The calculator's engine: the precedence, the functions and the errors of Calculate.</summary>
<Collection("Pronto started")>
Public Class LineCalculatorEvaluatorTests

    <Fact>
    Public Sub SpeakString_NamesTheOperations()
        Dim calc As New clsLineCalculator
        Assert.Equal("square root of open bracket 16 close bracket minus 2 equals 2", calc.Make_SpeakStringCaclulationLine("sqrt(16)-2=2", False))
    End Sub

    <Theory>
    <InlineData("2+3*4", "14")>
    <InlineData("(2+3)*4", "20")>
    <InlineData("2 pow 3 pow 2", "512")>
    <InlineData("-2 pow 2", "-4")>
    <InlineData("7 mod 4*2", "6")>
    <InlineData("200*5%", "10")>
    Public Sub Evaluator_Precedence(ByVal expression As String, ByVal expected As String)
        Dim result As String = ""
        ' Calculate returns 0 on success and passes the result back through its second argument.
        Assert.Equal(0, New clsLineCalculator().Calculate(expression, result))
        Assert.Equal(expected, result)
    End Sub

    <Theory>
    <InlineData("sqrt(16)+sin(30)", "4.5")>
    <InlineData("cos(60)+tan(45)+sinr(pi/2)", "2.5")>
    <InlineData("asin(0.5)+acos(0)+atan(1)", "165")>
    <InlineData("ln(e)+log(100)+exp(0)", "4")>
    <InlineData("sinh(0)+cosh(0)+tanh(0)+cosr(0)+tanr(0)", "2")>
    <InlineData("1,5*2", "3")>
    Public Sub Evaluator_FunctionsAndConstants(ByVal expression As String, ByVal expected As String)
        Dim result As String = ""
        ' Sets the shared place count first, so results do not depend on what an earlier test
        ' left.
        clsLineCalculator.structLineCalculatorSettings.intPostDecimalPositions = 8
        Assert.Equal(0, New clsLineCalculator().Calculate(expression, result))
        Assert.Equal(expected, result)
    End Sub

    <Theory>
    <InlineData("2+*3", "syntax error")>
    <InlineData("", "syntax error")>
    <InlineData("1/0", "division by zero")>
    <InlineData("5 mod 0", "division by zero")>
    <InlineData("(1+2", "brackets do not match")>
    <InlineData("1+2)", "brackets do not match")>
    <InlineData("foo(2)", "unknown function or constant")>
    <InlineData("sqrt(-1)", "invalid argument or overflow")>
    <InlineData("1E+999", "invalid argument or overflow")>
    <InlineData("x+1", "the constant has no value")>
    Public Sub Evaluator_Errors(ByVal expression As String, ByVal message As String)
        Dim result As String = ""
        ' On failure the return is not 0, and the message comes back in place of the result.
        Assert.NotEqual(0, New clsLineCalculator().Calculate(expression, result))
        Assert.Equal(message, result)
    End Sub

End Class
