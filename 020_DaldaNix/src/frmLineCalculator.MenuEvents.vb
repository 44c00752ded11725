' Handles the line calculator form's menu commands. Most handlers pass a fixed code to a helper on
' the form or on objclsLineCalculator: unit conversions, X/Y/Z slot transfers, clipboard copy, the
' calculation history and the memory list. OnCalculate evaluates the current line with
' MakeCalculate and writes the line plus result into both the text box and the history. The
' handlers share form state: m_strSpeakString holds the last announced text,
' enStatusCalculationLine marks whether the line shows a calculation or a result, and
' m_boLineCalculatorSpeak gates speech. The navigation methods follow one order: set the status,
' replace the line, focus the box, set boMakeLineCalculatorTextBoxSelection, speak if allowed,
' then set the speech flag back to True.
Option Strict On
Option Explicit On 

Imports Pronto.ERP.Bll
Imports VB = Microsoft.VisualBasic


Partial Public Class frmLineCalculator
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


#Region " Mathematic Menu events "
    ''' <summary>
    ''' Each conversion handler passes one ENUM_MATHCONVERSION_TYP member to OnConversion and
    ''' differs only in that member. The empty Catch stops an exception in OnConversion from leaving
    ''' the Click event.
    ''' </summary>
    Private Sub MI_FahrenheitInCelsius_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FahrenheitInCelsius.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.FAHRENHEIT_IN_CELSIUS)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_InchInCentimetre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InchInCentimetre.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.INCH_IN_CENTIMETERE)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_CelsiusInFahrenheit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CelsiusInFahrenheit.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.CELSIUS_IN_FAHRENHEIT)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_CentimetreInInch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CentimetreInInch.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.CENTIMETERE_IN_INCH)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_FeetInMeter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FeetInMeter.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.FEET_IN_METER)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_MeterInFeet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MeterInFeet.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.METER_IN_FEET)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_OzInKg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_OzInKg.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.OZ_IN_KG)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_KgInOz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_KgInOz.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.KG_IN_OZ)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_GallonToLiter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_GallonInLiter.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.GALLON_IN_LITER)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_LiterInGallon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_LiterInGallon.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.LITER_IN_GALLON)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_RadiansInDegree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_RadiansInDegree.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.RADIANS_IN_DEGREE)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_DegreeInRadians_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_DegreeInRadians.Click
        Try
            OnConversion(clsLineCalculator.ENUM_MATHCONVERSION_TYP.DEGEREE_IN_RADIANS)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " MemoryList "

    ''' <summary>
    ''' The X, Y and Z items pass slots 1, 2 and 3 to OnInsertReplaceVarInCalculatorLine. This moves
    ''' a stored value into the calculator line.
    ''' </summary>
    Private Sub MI_InsertXEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertXEntry.Click
        Try
            OnInsertReplaceVarInCalculatorLine(1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_InsertYEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertYEntry.Click
        Try
            OnInsertReplaceVarInCalculatorLine(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_InsertZEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertZEntry.Click
        Try
            OnInsertReplaceVarInCalculatorLine(3)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This works in the opposite direction from MI_InsertXEntry: the calculator line is written
    ''' into slot 1, 2 or 3.
    ''' </summary>
    Private Sub MI_InsertInX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertInX.Click
        Try
            OnInsertCalculatorLineInReplaceVar(1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_InsertInY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertInY.Click
        Try
            OnInsertCalculatorLineInReplaceVar(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_InsertInZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertInZ.Click
        Try
            OnInsertCalculatorLineInReplaceVar(3)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Speaks the content of slot 1, 2 or 3, using the same numbering as the insert handlers above.
    ''' </summary>
    Private Sub MI_SpeakX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SpeakX.Click
        Try
            OnSpeakReplaceVar(1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_SpeakY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SpeakY.Click
        Try
            OnSpeakReplaceVar(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MI_SpeakZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SpeakZ.Click
        Try
            OnSpeakReplaceVar(3)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Clipboard "

    ''' <summary>
    ''' Delegates to OnCopyResultIntoClipboard and discards any exception it raises.
    ''' </summary>
    Private Sub MI_CopyResultIntoClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_CopyResultIntoClipboard.Click
        Try
            OnCopyResultIntoClipboard()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Gets & Sets "

    ''' <summary>
    ''' Exposes m_enStatusCalculationLine. The handlers in this file set it to RESULT after a
    ''' successful calculation or when a loaded history entry contains the equal marker. In all
    ''' other cases they set it to CALCULATION.
    ''' </summary>
    Public Property enStatusCalculationLine() As ENUM_STATUS_CALCULATIONLINE_TYP
        Get
            Return m_enStatusCalculationLine
        End Get
        Set(ByVal value As ENUM_STATUS_CALCULATIONLINE_TYP)
            m_enStatusCalculationLine = value
        End Set
    End Property

#End Region

#Region " ShowMe "

    ''' <summary>
    ''' Runs when m_AppManager raises On_MenuItemClick. A hidden form is shown first, and then the
    ''' form is always brought to the front. Unlike the other handlers, this one has no Try block.
    ''' </summary>
    Private Sub ShowMe() Handles m_AppManager.On_MenuItemClick

        If Not Me.Visible Then
            Me.Show()
        End If

        Me.BringToFront()

    End Sub

#End Region

#Region " On Calculate "
    ''' <summary>
    ''' Evaluates the current line. If the line is "3+4" followed by the equal marker and an old
    ''' result, MakeCalculate cuts it back to "3+4". On success, the history and the text box both
    ''' receive "3+4" plus the marker plus the new result. On failure, the history receives the bare
    ''' line and the info box shows strResult.
    ''' </summary>
    Private Sub OnCalculate() Handles MI_execute_calculation.Click
        Dim intRetVal As Integer
        Dim strResult As String
        Dim strTemp As String
        Dim strCalculationLine As String
        Dim strSpeak As String

        Try
            ' Clears the previous announcement and hides the info box so that an old error message
            ' does not remain visible.
            strResult = ""
            m_strSpeakString = ""
            InfoTextBox.Text = ""
            ManageInfoBoxVisible(False)
            strCalculationLine = GetCalculatorLine()
            ' Keeps the line exactly as the user left it, before MakeCalculate trims it. It is
            ' compared below with the line as displayed after the result is appended.
            strTemp = strCalculationLine

            ' All three arguments are ByRef: strCalculationLine comes back trimmed at the equal
            ' marker, and strResult and intRetVal carry the outcome.
            MakeCalculate(strCalculationLine, strResult, intRetVal)
            If intRetVal = 0 Then
                ' The history entry holds the calculation together with its result.
                ' OnGetListWithCalculationAndResultNext and
                ' OnGetListWithCalculationAndResultPrevious later split the result off again at
                ' the last marker.
                objclsLineCalculator.SetListWithCalculationAndResultLast(strCalculationLine & objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual & strResult)
                SetCalculatorLine(strCalculationLine & objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual & strResult)
                LineCalculatorTextBox.Focus()
                enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.RESULT
                m_strResultLast = strResult
                boMakeLineCalculatorTextBoxSelection = True

                ' A setting value of 0 makes the whole line be verbalized, including the result.
                ' Any other value makes only the result text be spoken.
                If clsLineCalculator.structLineCalculatorSettings.intOnCalculationSpeakResultOnly = 0 Then
                    strSpeak = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine(), False)
                Else
                    strSpeak = strResult
                End If
                If strSpeak.Length > 0 Then
                    m_strSpeakString = strSpeak
                    strCalculationLine = GetCalculatorLine()
                    ' The two strings match only when the line, before evaluation, already held
                    ' the same calculation, marker and result. An example is pressing calculate
                    ' again on a finished line. Only that case sets
                    ' m_boLineCalculatorSpeakNextString to True.
                    If String.Compare(strTemp, strCalculationLine) = 0 Then
                        m_boLineCalculatorSpeakNextString = True
                    Else
                        m_boLineCalculatorSpeakNextString = False
                    End If

                    LineCalculatorSpeechOut(strSpeak)
                End If
            Else
                ' On a non-zero return code, the line is still recorded in the history, without a
                ' result. strResult holds the text from Calculate, which is shown in the info box,
                ' and focus moves there.
                objclsLineCalculator.SetListWithCalculationAndResultLast(strCalculationLine)
                ManageInfoBoxVisible(True)
                InfoTextBox.Text = strResult
                InfoTextBox.Focus()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Cuts strCalculate at the first equal marker so that only the expression is evaluated. It
    ''' then calls Calculate, which returns 0 on success. Only a successful result is passed to
    ''' Check_OutputCommaInPlaceOfPoint. An exception outside the inner Try sets intRetVal to 1.
    ''' </summary>
    Private Sub MakeCalculate(ByRef strCalculate As String, ByRef strResult As String, ByRef intRetVal As Integer)
        Dim intPos As Integer

        Try

            Try
                ' The length check is needed because String.IndexOf with an empty search string
                ' returns 0. Substring(0, 0) would then erase the whole expression.
                If objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual.Length > 0 Then
                    ' IndexOf finds the first marker. With an old line such as "expression marker
                    ' result", everything from the marker onward is dropped before evaluation.
                    intPos = strCalculate.IndexOf(objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual)
                    If intPos >= 0 Then
                        strCalculate = strCalculate.Substring(0, intPos)
                    End If
                End If
            Catch ex As Exception
                Exit Sub
            End Try

            ' The return code decides which branch OnCalculate takes. strResult is filled by
            ' Calculate, for both a result and a failure text.
            intRetVal = objclsLineCalculator.Calculate(strCalculate, strResult)
            If intRetVal = 0 Then
                Check_OutputCommaInPlaceOfPoint(strResult)
            End If

        Catch ex As Exception
            intRetVal = 1
        End Try
    End Sub

#End Region

#Region " CleanCalculationLine "

    ''' <summary>
    ''' Resets the line through SetCalculationLineToStatusInit, gives the text box focus again and
    ''' announces the configured clear message.
    ''' </summary>
    Private Sub OnClearCalculationLine() Handles MI_clear_calculation_line.Click
        Try
            SetCalculationLineToStatusInit()
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True
            m_strSpeakString = objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageClearCalculatorLine
            LineCalculatorSpeechOut(objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageClearCalculatorLine)

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " CharasterBackward "

    ''' <summary>
    ''' Deletes the character just before the caret. For example, with the line "12+5" and the caret
    ''' at 3, the character '+' at index 2 is verbalized and spoken with the clear-character
    ''' message. The line then becomes "125" and the caret is placed at 2.
    ''' </summary>
    Private Sub OnClearCharacterBackward() Handles MI_clear_character_backward.Click
        Dim intSelectionStart As Integer
        Dim strCalculationLine As String
        Dim strTemp As String

        Try
            intSelectionStart = LineCalculatorTextBox.SelectionStart
            ' A caret at position 0 has no character before it, so nothing is removed or spoken.
            If intSelectionStart <= 0 Then
                Exit Sub
            Else
                strCalculationLine = GetCalculatorLine()
                If strCalculationLine.Length = 0 Then
                    Exit Sub
                Else
                    ' The speech text is built in its own Try block. A failure to verbalize the
                    ' character sets strTemp to empty and skips the announcement, but the deletion
                    ' below still happens.
                    Try
                        strTemp = strCalculationLine.Substring(intSelectionStart - 1, 1)
                        strTemp = objclsLineCalculator.Make_SpeakStringCaclulationLine(strTemp, False)
                        strTemp = strTemp & " " & objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageClearCharacter
                    Catch ex As Exception
                        strTemp = ""
                    End Try

                    If strTemp.Length > 0 Then
                        m_strSpeakString = strTemp
                        LineCalculatorSpeechOut(strTemp)
                    End If

                    strCalculationLine = strCalculationLine.Remove(intSelectionStart - 1, 1)
                    ' Any edit turns the line back into a calculation, even if it previously
                    ' showed a result.
                    enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION

                    SetCalculatorLine(strCalculationLine)
                    ' The caret is placed after SetCalculatorLine has replaced the text. This
                    ' keeps the caret at the position of the removed character.
                    LineCalculatorTextBox.SelectionStart = intSelectionStart - 1
                    m_boLineCalculatorSpeakNextString = False
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " SpeakCalculatorLineVerbalized "

    ''' <summary>
    ''' Speaks the whole current line in verbalized form. It sets
    ''' m_intSpeakCalulatorLineVerbalizedFlag to 1 only when there is text to speak.
    ''' </summary>
    Private Sub OnSpeakCalulatorLineVerbalized() Handles MI_speakcalculationlineverbalized.Click
        Dim strTemp As String

        Try
            strTemp = GetCalculatorLine()
            strTemp = objclsLineCalculator.Make_SpeakStringCaclulationLine(strTemp, False)
            If strTemp.Length > 0 Then
                m_strSpeakString = strTemp
                m_intSpeakCalulatorLineVerbalizedFlag = 1
                LineCalculatorSpeechOut(strTemp)
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Clear History List "

    ''' <summary>
    ''' Empties the calculation history in objclsLineCalculator. The confirmation is spoken only if
    ''' the configured message is non-empty.
    ''' </summary>
    Private Sub OnClearListWithCalculationAndResult() Handles MI_calculator_line_list_clear.Click
        Dim strTemp As String

        Try
            objclsLineCalculator.ClearListWithCalculationAndResult()
            strTemp = objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageClearListWithCalculationAndResult
            If strTemp.Length > 0 Then
                m_strSpeakString = strTemp
                LineCalculatorSpeechOut(strTemp)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Get List With Calculation And Result Previous/Next "

    ''' <summary>
    ''' m_boLineCalculatorSpeak is cleared before the line is replaced. It is set back to True at
    ''' the end and in the Catch, so an exception cannot leave speech switched off for later
    ''' handlers.
    ''' </summary>
    Private Sub OnGetListWithCalculationAndResultLast() Handles MI_calculator_line_list_last.Click
        Dim strSpeachString As String

        Try
            m_boLineCalculatorSpeak = False
            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            SetCalculatorLine(objclsLineCalculator.GetListWithCalculationAndResultLast)
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True
            If m_boLineCalculatorSpeak Then
                strSpeachString = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine(), False)
                If strSpeachString.Length > 0 Then
                    m_strSpeakString = strSpeachString
                    LineCalculatorSpeechOut(strSpeachString)
                End If
            End If

            m_boLineCalculatorSpeak = True

        Catch ex As Exception
            m_boLineCalculatorSpeak = True
        End Try

    End Sub

    ''' <summary>
    ''' The speaking variant is bound to the menu item. The SpeakNot variant below has no Handles
    ''' clause.
    ''' </summary>
    Private Sub OnGetListWithCalculationAndResultNextSpeak() Handles MI_calculator_line_list_next.Click
        OnGetListWithCalculationAndResultNext(True)
    End Sub

    Private Sub OnGetListWithCalculationAndResultNextSpeakNot()
        OnGetListWithCalculationAndResultNext(False)
    End Sub

    ''' <summary>
    ''' Shows the next history entry. If boSpeak is False, m_boLineCalculatorSpeak is cleared for
    ''' this call. Otherwise its current value is used, and each navigation method sets it back to
    ''' True on exit. If the entry contains the equal marker, its result is copied into
    ''' m_strResultLast and the status becomes RESULT.
    ''' </summary>
    Private Sub OnGetListWithCalculationAndResultNext(ByVal boSpeak As Boolean)
        Dim intPosition As Integer
        Dim strSpeachString As String
        Dim strHistoryWithCalculationAndResult As String

        Try
            If Not boSpeak Then
                m_boLineCalculatorSpeak = False
            End If
            
            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            strHistoryWithCalculationAndResult = objclsLineCalculator.GetListWithCalculationAndResultNext()
            ' LastIndexOf is used so that an entry holding more than one marker yields only the
            ' final result.
            intPosition = strHistoryWithCalculationAndResult.LastIndexOf(objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual)
            If intPosition >= 0 Then
                ' Example, if the marker were "=": the entry "2*3 = 6" gives the substring "= 6".
                ' Removing the marker leaves " 6", and removing spaces leaves "6".
                m_strResultLast = strHistoryWithCalculationAndResult.Substring(intPosition)
                m_strResultLast = m_strResultLast.Replace(objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual, "")
                m_strResultLast = m_strResultLast.Replace(" ", "")
                enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.RESULT
            End If

            SetCalculatorLine(strHistoryWithCalculationAndResult)
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True

            If m_boLineCalculatorSpeak Then
                strSpeachString = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine(), False)

                If strSpeachString.Length > 0 Then
                    m_strSpeakString = strSpeachString
                    LineCalculatorSpeechOut(strSpeachString)
                End If
            End If

            ' A silent call also clears m_boLineCalculatorSpeakNextString, so no follow-up speech
            ' is queued for the new line.
            If Not boSpeak Then
                m_boLineCalculatorSpeakNextString = False
            End If

            ' m_boLineCalculatorSpeak is set back to True on both the normal path and the
            ' exception path. This ensures a silent call affects only itself.
            m_boLineCalculatorSpeak = True

        Catch ex As Exception
            m_boLineCalculatorSpeak = True
        End Try

    End Sub

    Private Sub OnGetListWithCalculationAndResultPreviousSpeak() Handles MI_calculator_line_list_previous.Click
        OnGetListWithCalculationAndResultPrevious(True)
    End Sub

    Private Sub OnGetListWithCalculationAndResultPreviousSpeakNot()
        OnGetListWithCalculationAndResultPrevious(False)
    End Sub

    ''' <summary>
    ''' Mirrors OnGetListWithCalculationAndResultNext, but walks backwards by calling
    ''' GetListWithCalculationAndResultPrevious. The result extraction, status rule and speech
    ''' handling are the same.
    ''' </summary>
    Private Sub OnGetListWithCalculationAndResultPrevious(ByVal boSpeak As Boolean)
        Dim intPosition As Integer
        Dim strSpeachString As String
        Dim strHistoryWithCalculationAndResult As String

        Try
            If Not boSpeak Then
                m_boLineCalculatorSpeak = False
            End If

            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            strHistoryWithCalculationAndResult = objclsLineCalculator.GetListWithCalculationAndResultPrevious()
            intPosition = strHistoryWithCalculationAndResult.LastIndexOf(objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual)
            If intPosition >= 0 Then
                m_strResultLast = strHistoryWithCalculationAndResult.Substring(intPosition)
                m_strResultLast = m_strResultLast.Replace(objclsLineCalculator.Get_LineCalculator_Strings.strIDEqual, "")
                m_strResultLast = m_strResultLast.Replace(" ", "")
                enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.RESULT
            End If

            SetCalculatorLine(strHistoryWithCalculationAndResult)
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True

            If m_boLineCalculatorSpeak Then
                strSpeachString = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine(), False)

                If strSpeachString.Length > 0 Then
                    m_strSpeakString = strSpeachString
                    LineCalculatorSpeechOut(strSpeachString)
                End If
            End If

            If Not boSpeak Then
                m_boLineCalculatorSpeakNextString = False
            End If

            m_boLineCalculatorSpeak = True

        Catch ex As Exception
            m_boLineCalculatorSpeak = True
        End Try

    End Sub

#End Region

#Region " Memory List "

    ''' <summary>
    ''' Stores the current line as the newest memory entry, then speaks the insert confirmation if
    ''' one is configured.
    ''' </summary>
    Private Sub OnSetMemoryListLast() Handles MI_memory_add.Click

        Try
            objclsLineCalculator.SetMemoryListLast(GetCalculatorLine)
            If objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageInsertMemoryEntry.Length > 0 Then
                m_strSpeakString = objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageInsertMemoryEntry
                LineCalculatorSpeechOut(objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageInsertMemoryEntry)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Menu entry point that always requests speech for OnGetMemoryListLast.
    ''' </summary>
    Private Sub SCOnGetMemoryListLast() Handles MI_memory_list_last.Click
        OnGetMemoryListLast(True)
    End Sub

    ''' <summary>
    ''' Replaces the line with the newest memory entry. It follows the same pattern as the history
    ''' navigation: status CALCULATION, focus, selection flag, optional verbalized speech, then the
    ''' speech flag set back to True.
    ''' </summary>
    Private Sub OnGetMemoryListLast(ByVal boSpeak As Boolean)
        Dim strSpeachString As String

        Try
            If Not boSpeak Then
                m_boLineCalculatorSpeak = False
            End If

            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            SetCalculatorLine(objclsLineCalculator.GetMemoryListLast())
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True

            If m_boLineCalculatorSpeak Then
                strSpeachString = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine(), False)
                If strSpeachString.Length > 0 Then
                    m_strSpeakString = strSpeachString
                    LineCalculatorSpeechOut(strSpeachString)
                End If
            End If

            m_boLineCalculatorSpeak = True

        Catch ex As Exception
            m_boLineCalculatorSpeak = True
        End Try

    End Sub

    ''' <summary>
    ''' Inserts at intCursorPositionLineCalculatorTextBox, the stored caret position, rather than at
    ''' the text box's live SelectionStart.
    ''' </summary>
    Private Sub SCOnGetMemoryListLastAndInsert() Handles MI_memory_last_insert.Click
        OnGetMemoryListLastAndInsert(intCursorPositionLineCalculatorTextBox)
    End Sub

    ''' <summary>
    ''' Unlike OnGetMemoryListLast, this does not replace the line: the entry is inserted at
    ''' intPosition through InsertInCalculationLine. The entry text is spoken as it is, without
    ''' being verbalized.
    ''' </summary>
    Private Sub OnGetMemoryListLastAndInsert(ByVal intPosition As Integer)
        Dim strMemoryListLast As String

        Try
            strMemoryListLast = objclsLineCalculator.GetMemoryListLast()
            InsertInCalculationLine(strMemoryListLast, intPosition)
            If strMemoryListLast.Length > 0 Then
                m_strSpeakString = strMemoryListLast
                LineCalculatorSpeechOut(strMemoryListLast)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Announces the newest memory entry without changing the line. The raw entry text is spoken,
    ''' not the verbalized form.
    ''' </summary>
    Private Sub OnSpeakMemoryListLast() Handles MI_speak_memory_list_last.Click
        Dim strMemoryListLast As String

        Try
            strMemoryListLast = objclsLineCalculator.GetMemoryListLast()
            If strMemoryListLast.Length > 0 Then
                m_strSpeakString = strMemoryListLast
                LineCalculatorSpeechOut(strMemoryListLast)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Empties the memory list in objclsLineCalculator, then speaks the configured confirmation if
    ''' it is non-empty.
    ''' </summary>
    Private Sub OnClearMemoryList() Handles MI_memory_list_clear.Click
        Dim strTemp As String

        Try
            objclsLineCalculator.ClearMemoryList()
            strTemp = objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageClearMemoryList
            If strTemp.Length > 0 Then
                m_strSpeakString = strTemp
                LineCalculatorSpeechOut(strTemp)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The newest entry is read before GetMemoryListLastAndClear runs so that it can be named in
    ''' the announcement. If reading fails, the fallback is an empty string, and the line is still
    ''' set and the message still spoken.
    ''' </summary>
    Private Sub OnGetMemoryListLastAndClear() Handles MI_memory_last_and_clear.Click
        Dim strSpeachMessageLastMemoryEntry As String
        Dim strSpeachString As String

        Try
            strSpeachMessageLastMemoryEntry = ""
            Try
                strSpeachMessageLastMemoryEntry = objclsLineCalculator.GetMemoryListLast()
            Catch ex As Exception
            End Try

            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            SetCalculatorLine(objclsLineCalculator.GetMemoryListLastAndClear())
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True

            ' The two joining spaces make this string always non-empty, so the message is spoken
            ' even when the configured parts are empty.
            strSpeachString = objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageLastMemoryEntry & " " & strSpeachMessageLastMemoryEntry & _
                         " " & objclsLineCalculator.Get_LineCalculator_Strings.strSpeachMessageSetAndCleared
            If strSpeachString.Length > 0 Then
                m_strSpeakString = strSpeachString
                LineCalculatorSpeechOut(strSpeachString)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Menu-bound variant that requests speech for OnGetMemoryListNext. The SpeakNot variant has no
    ''' Handles clause.
    ''' </summary>
    Private Sub OnGetMemoryListNextSpeak() Handles MI_memory_list_next.Click
        OnGetMemoryListNext(True)
    End Sub

    Private Sub OnGetMemoryListNextSpeakNot()
        OnGetMemoryListNext(False)
    End Sub

    ''' <summary>
    ''' Steps forward through the memory list with GetMemoryListNext. It uses the same speech-flag
    ''' handling as the history navigation, including the restore in the Catch.
    ''' </summary>
    Private Sub OnGetMemoryListNext(ByVal boSpeak As Boolean)
        Dim strSpeachString As String

        Try
            If Not boSpeak Then
                m_boLineCalculatorSpeak = False
            End If

            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            SetCalculatorLine(objclsLineCalculator.GetMemoryListNext())
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True

            If m_boLineCalculatorSpeak Then
                strSpeachString = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine(), False)
                If strSpeachString.Length > 0 Then
                    m_strSpeakString = strSpeachString
                    LineCalculatorSpeechOut(strSpeachString)
                End If
            End If

            m_boLineCalculatorSpeak = True

        Catch ex As Exception
            m_boLineCalculatorSpeak = True
        End Try

    End Sub

    ''' <summary>
    ''' Menu-bound variant that requests speech for OnGetMemoryListPrevious.
    ''' </summary>
    Private Sub OnGetMemoryListPreviousSpeak() Handles MI_memory_list_previous.Click
        OnGetMemoryListPrevious(True)
    End Sub

    Private Sub OnGetMemoryListPreviousSpeakNot()
        OnGetMemoryListPrevious(False)
    End Sub

    ''' <summary>
    ''' Steps backward through the memory list with GetMemoryListPrevious. Otherwise it matches
    ''' OnGetMemoryListNext.
    ''' </summary>
    Private Sub OnGetMemoryListPrevious(ByVal boSpeak As Boolean)
        Dim strSpeachString As String

        Try
            If Not boSpeak Then
                m_boLineCalculatorSpeak = False
            End If

            enStatusCalculationLine = ENUM_STATUS_CALCULATIONLINE_TYP.CALCULATION
            SetCalculatorLine(objclsLineCalculator.GetMemoryListPrevious())
            LineCalculatorTextBox.Focus()
            boMakeLineCalculatorTextBoxSelection = True


            If m_boLineCalculatorSpeak Then
                strSpeachString = objclsLineCalculator.Make_SpeakStringCaclulationLine(GetCalculatorLine, False)
                If strSpeachString.Length > 0 Then
                    m_strSpeakString = strSpeachString
                    LineCalculatorSpeechOut(strSpeachString)
                End If
            End If

            m_boLineCalculatorSpeak = True

        Catch ex As Exception
            m_boLineCalculatorSpeak = True
        End Try

    End Sub

#End Region

#Region " ManageInfoBoxVisible "

    ''' <summary>
    ''' Changes Visible and Enabled together on both the label and the text box, so a hidden info
    ''' box cannot take focus. OnCalculate hides the box at the start of each run and shows it only
    ''' when a calculation fails.
    ''' </summary>
    Private Sub ManageInfoBoxVisible(ByVal boVisible As Boolean)
        Try
            InfoLabel.Visible = boVisible
            InfoLabel.Enabled = boVisible
            InfoTextBox.Visible = boVisible
            InfoTextBox.Enabled = boVisible
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
