Partial Public Class frmLineCalculator

#Region " Calculation line "

    Private Function GetCalculatorLine() As String
        Return LineCalculatorTextBox.Text
    End Function

    ''' <summary>Replaces the line; the caret goes to its end.</summary>
    Private Sub SetCalculatorLine(ByVal strLine As String)
        LineCalculatorTextBox.Text = strLine
        ' The caret goes to the end, and the stored insert position is set to match because
        ' LineCalculatorTimer_Tick refreshes it only while the text box has focus. strLine must
        ' not be Nothing, as its Length is read.
        LineCalculatorTextBox.SelectionStart = strLine.Length
        intCursorPositionLineCalculatorTextBox = strLine.Length
    End Sub

    ''' <summary>
    ''' Empties the line and marks it INIT, as opposed to the CALCULATION status that
    ''' InsertInCalculationLine sets.
    ''' </summary>
    Private Sub SetCalculationLineToStatusInit()
        SetCalculatorLine("")
        enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.INIT
    End Sub

    ''' <summary>Inserts the text at the position; the caret goes behind it.</summary>
    Private Sub InsertInCalculationLine(ByVal strInsert As String, ByVal intPosition As Integer)
        Dim strLine As String = GetCalculatorLine()
        ' The stored position can be stale after the line got shorter, and String.Insert throws
        ' beyond the length, so it is clamped to 0..Length: with "12+3" a position of 9 becomes 4
        ' (append) and -1 becomes 0.
        intPosition = Math.Max(0, Math.Min(intPosition, strLine.Length))
        SetCalculatorLine(strLine.Insert(intPosition, strInsert))
        ' SetCalculatorLine left the caret at the end; this moves it back behind the inserted
        ' text, e.g. "sqrt(" inserted at 3 in "12+3" gives "12+sqrt(3" with the caret at 8.
        LineCalculatorTextBox.SelectionStart = intPosition + strInsert.Length
        intCursorPositionLineCalculatorTextBox = intPosition + strInsert.Length
        enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
        LineCalculatorTextBox.Focus()
    End Sub

    Private Sub LineCalculatorSpeechOut(ByVal strSpeak As String)
        m_FormReader.SpeechOut(strSpeak)
    End Sub

    Private Sub Check_OutputCommaInPlaceOfPoint(ByRef strResult As String)
        ' Only the value 1 turns this on; every point is replaced, so "3.5" becomes "3,5" in the
        ' caller's variable.
        If clsLineCalculator.structLineCalculatorSettings.intOutputCommaInPlaceOfPoint = 1 Then
            strResult = strResult.Replace(".", ",")
        End If
    End Sub

    Private Sub ShowCalculationError(ByVal strMessage As String)
        ' The info box is made visible and takes the focus, so the message is read there; the
        ' calculation line is left as it was.
        ManageInfoBoxVisible(True)
        InfoTextBox.Text = strMessage
        InfoTextBox.Focus()
    End Sub

    ''' <summary>Keeps the insert position while the line has the focus.</summary>
    Private Sub LineCalculatorTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineCalculatorTimer.Tick
        Try
            ' The position is sampled only while the line has focus, so while a menu or the info
            ' box is active the last caret position survives for menu inserts; errors are ignored.
            If LineCalculatorTextBox.Focused Then
                intCursorPositionLineCalculatorTextBox = LineCalculatorTextBox.SelectionStart
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnMyDeactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Hooked to Deactivate in MyNew, so the caret is also saved when the form loses
            ' activation between timer ticks.
            intCursorPositionLineCalculatorTextBox = LineCalculatorTextBox.SelectionStart
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Operations, functions and constants "

    ''' <summary>Each operation, function and constant item inserts its text at the caret.</summary>
    Private Sub MI_Operation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        MI_plus.Click, MI_minus.Click, MI_multiplication.Click, MI_division.Click, _
        MI_percent.Click, MI_square_root.Click, MI_power.Click, MI_exp.Click, MI_logarithm.Click, _
        MI_Base10_logarithm.Click, MI_modulo.Click, _
        MI_sine_degree.Click, MI_sine_radians.Click, MI_sine_hyperbolic_degree.Click, MI_sine_arcus_degree.Click, _
        MI_cosine_degree.Click, MI_cosine_radians.Click, MI_cosine_hyperbolic_degree.Click, MI_cosine_arcus_degree.Click, _
        MI_tangent_degree.Click, MI_tangent_radians.Click, MI_tangent_hyperbolic_degree.Click, MI_tangent_arcus_degree.Click, _
        MI_pi.Click, MI_Euler.Click, MI_bracket_open.Click, MI_bracket_close.Click, _
        MI_InsertX.Click, MI_InsertY.Click, MI_InsertZ.Click
        ' Stays empty for an unknown sender, so nothing is inserted then; pow and mod carry spaces
        ' to stay apart from their operands, and function tokens bring only the opening bracket,
        ' which the user closes.
        Dim strOperation As String = ""
        Dim strSpeak As String
        Try
            Select Case True
                Case sender Is MI_plus : strOperation = "+"
                Case sender Is MI_minus : strOperation = "-"
                Case sender Is MI_multiplication : strOperation = "*"
                Case sender Is MI_division : strOperation = "/"
                Case sender Is MI_percent : strOperation = "%"
                Case sender Is MI_square_root : strOperation = "sqrt("
                Case sender Is MI_power : strOperation = " pow "
                Case sender Is MI_exp : strOperation = "exp("
                Case sender Is MI_logarithm : strOperation = "ln("
                Case sender Is MI_Base10_logarithm : strOperation = "log("
                Case sender Is MI_modulo : strOperation = " mod "
                Case sender Is MI_sine_degree : strOperation = "sin("
                Case sender Is MI_sine_radians : strOperation = "sinr("
                Case sender Is MI_sine_hyperbolic_degree : strOperation = "sinh("
                Case sender Is MI_sine_arcus_degree : strOperation = "asin("
                Case sender Is MI_cosine_degree : strOperation = "cos("
                Case sender Is MI_cosine_radians : strOperation = "cosr("
                Case sender Is MI_cosine_hyperbolic_degree : strOperation = "cosh("
                Case sender Is MI_cosine_arcus_degree : strOperation = "acos("
                Case sender Is MI_tangent_degree : strOperation = "tan("
                Case sender Is MI_tangent_radians : strOperation = "tanr("
                Case sender Is MI_tangent_hyperbolic_degree : strOperation = "tanh("
                Case sender Is MI_tangent_arcus_degree : strOperation = "atan("
                Case sender Is MI_pi : strOperation = "pi"
                Case sender Is MI_Euler : strOperation = "e"
                Case sender Is MI_bracket_open : strOperation = "("
                Case sender Is MI_bracket_close : strOperation = ")"
                Case sender Is MI_InsertX : strOperation = "x"
                Case sender Is MI_InsertY : strOperation = "y"
                Case sender Is MI_InsertZ : strOperation = "z"
            End Select
            ' Inserts at the saved position rather than at SelectionStart, then speaks the token
            ' as built by clsLineCalculator; m_strSpeakString keeps the last spoken text, and any
            ' error is swallowed.
            InsertInCalculationLine(strOperation, intCursorPositionLineCalculatorTextBox)
            strSpeak = objclsLineCalculator.Make_SpeakStringCaclulationLine(strOperation, False)
            m_strSpeakString = strSpeak
            LineCalculatorSpeechOut(strSpeak)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Conversion, memory M+ M-, user constants, clipboard, settings "

    ''' <summary>The expression of the line (without its result) is converted and calculated.</summary>
    Private Sub OnConversion(ByVal enConversion As clsLineCalculator.ENUM_MATHCONVERSION_TYP)
        Dim strLine As String = GetCalculatorLine()
        Dim strEqual As String = objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual
        ' The Length check matters because IndexOf with an empty string returns 0, which would cut
        ' away the whole line; otherwise only the text before the first marker is kept and
        ' converted.
        If strEqual.Length > 0 AndAlso strLine.IndexOf(strEqual) >= 0 Then
            strLine = strLine.Substring(0, strLine.IndexOf(strEqual))
        End If
        ' The converted expression replaces the line and OnCalculate evaluates it at once.
        SetCalculatorLine(objclsLineCalculator.GetConversionLine(enConversion, strLine))
        OnCalculate()
    End Sub

    Private Sub MI_memory_plus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_memory_plus.Click, MI_memory_minus.Click
        Dim strLine As String = GetCalculatorLine()
        Dim strValue As String = ""
        Dim strMemory As String = ""
        Dim intRetVal As Integer
        Try
            ' M+ and M- add the value of the line to the last memory value (0 when the list is
            ' empty) or subtract it; the sum replaces the last memory entry.
            MakeCalculate(strLine, strValue, intRetVal)
            ' MakeCalculate returns 0 on success with the value in its second argument, otherwise
            ' the message in it; when the memory value fails, its message is moved into strValue
            ' so the error path below shows it.
            If intRetVal = 0 Then
                strLine = objclsLineCalculator.GetMemoryListLast()
                If strLine.Length = 0 Then strLine = "0"
                MakeCalculate(strLine, strMemory, intRetVal)
                If intRetVal <> 0 Then strValue = strMemory
            End If
            If intRetVal = 0 Then
                ' Both sides are bracketed so signs survive: line "2*3" with last memory 10 and M-
                ' gives "(10)-(6)" = 4, and memory -2 with M- of -3 gives "(-2)-(-3)".
                strLine = "(" & strMemory & ")" & If(sender Is MI_memory_minus, "-", "+") & "(" & strValue & ")"
                MakeCalculate(strLine, strValue, intRetVal)
            End If
            If intRetVal <> 0 Then
                ShowCalculationError(strValue)
                Exit Sub
            End If
            ' The last entry is removed first (its returned value is discarded) and the new sum
            ' stored after it; the spoken text is a localized prefix plus the sum.
            objclsLineCalculator.GetMemoryListLastAndClear()
            objclsLineCalculator.SetMemoryListLast(strValue)
            m_strSpeakString = objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageLastMemoryEntry & " " & strValue
            LineCalculatorSpeechOut(m_strSpeakString)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnInsertReplaceVarInCalculatorLine(ByVal intNumber As Integer)
        ' intNumber selects x, y or z; the value is inserted even when empty, which still sets
        ' CALCULATION status and focus, but speech is skipped then.
        Dim strValue As String = objclsLineCalculator.GetReplaceVar(intNumber)
        InsertInCalculationLine(strValue, intCursorPositionLineCalculatorTextBox)
        If strValue.Length > 0 Then
            m_strSpeakString = strValue
            LineCalculatorSpeechOut(strValue)
        End If
    End Sub

    ''' <summary>The value of the line is stored in x, y or z.</summary>
    Private Sub OnInsertCalculatorLineInReplaceVar(ByVal intNumber As Integer)
        Dim strLine As String = GetCalculatorLine()
        Dim strResult As String = ""
        Dim intRetVal As Integer
        ' The line is evaluated first and nothing is stored if that fails; the error text goes to
        ' the info box instead.
        MakeCalculate(strLine, strResult, intRetVal)
        If intRetVal <> 0 Then
            ShowCalculationError(strResult)
            Exit Sub
        End If
        objclsLineCalculator.SetReplaceVar(intNumber, strResult)
        With objclsLineCalculator.Get_LineCalculator_Strings
            ' Variable numbers are 1-based while strReplaceVarNames is 0-based, so number 2 reads
            ' index 1.
            m_strSpeakString = strResult & " " & .strSpeachMessageInsertInReplaceVar & " " & .strReplaceVarNames(intNumber - 1)
        End With
        LineCalculatorSpeechOut(m_strSpeakString)
    End Sub

    Private Sub OnSpeakReplaceVar(ByVal intNumber As Integer)
        Dim strValue As String = objclsLineCalculator.GetReplaceVar(intNumber)
        With objclsLineCalculator.Get_LineCalculator_Strings
            ' An empty variable is announced with the localized empty message; the stored value
            ' stays empty.
            If strValue.Length = 0 Then strValue = .strSpeachMessageEmpty
            m_strSpeakString = .strReplaceVarNames(intNumber - 1) & " " & strValue
        End With
        LineCalculatorSpeechOut(m_strSpeakString)
    End Sub

    Private Sub OnCopyResultIntoClipboard()
        ' Nothing is copied or spoken until a result exists; the result goes to the clipboard as
        ' Unicode text.
        If m_strResultLast.Length = 0 Then Exit Sub
        Pronto.Tools.Clipboard.SetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, m_strResultLast)
        m_strSpeakString = m_strResultLast & " " & objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageCopyResultIntoClipboard
        LineCalculatorSpeechOut(m_strSpeakString)
    End Sub

    Private Sub MI_settings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_settings.Click
        Try
            ' The settings form is shown before it is filled from the shared settings structure;
            ' changes come back through Event_Setting_ValueChanged, handled by
            ' WriteLineCalculatorSettings.
            objfrmLineCalculatorSettings.Show()
            objfrmLineCalculatorSettings.Init_frmLineCalculatorSettings(clsLineCalculator.structLineCalculatorSettings)
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
