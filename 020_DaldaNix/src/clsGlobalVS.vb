' Shared string and numeric constants, XML configuration file names, a control-type enumeration
' and a helper that strips ampersands from text for certain control types.
Imports System.Math

Public Class clsGlobalVS

#Region "Shared (Const) variables"

  ' *** Konstanten and shared objects ***
  Public Const C_EMPTY As String = ""
  Public Const C_SPACE As String = " "
  Public Const C_COMMA As String = ","
  Public Const C_POINT As String = "."
  Public Const C_SEMICOLON As String = ";"
  Public Const C_PERCENT As String = "%"
  Public Const C_NULL As String = "0"
  Public Const C_NULLNULL As String = "00"

  Public Const C_BTPHONE_PIN_DEFAULT As String = "1111"

  Public Const C_VALUE_OUTOFRANGE_MAX As Integer = 65536
  Public Const C_ACTUALCENTURY As Integer = 2000

  '*** Config-file names

  Public Const C_LINECALCULATOR_XML As String = "LineCalculator.XML"
  Public Const C_PHONECONNECTIONCONFIG_XML As String = "PhoneConnectionConfig.XML"
  Public Const C_BLUETOOTH_XML As String = "Bluetooth.XML"

#End Region

#Region "Enumerations"

  ' *** Enumerations ***
  Public Enum ENUM_CONTROL_TYP
    LABEL = 0
    TEXTBOX = 1
    CHECKBOX = 2
    LISTBOX = 3
    BUTTON = 4
    MENU = 5
    LAST = 6

  End Enum

  ''' <summary>
  ''' Removes every "&amp;" from strVal when enControlTyp is CHECKBOX, LISTBOX, LABEL or TEXTBOX, so
  ''' "&amp;Open" becomes "Open"; for BUTTON, MENU and LAST the Select has no matching case and the
  ''' text comes back as given.
  ''' </summary>
  Public Shared Function ArrangeString(ByVal strVal As String, _
                                       ByVal enControlTyp As ENUM_CONTROL_TYP) As String

    ' Calling Replace on a Nothing strVal throws, and the handler then returns that same Nothing,
    ' so callers get no exception from this method.
    Try
      Select Case enControlTyp
        Case ENUM_CONTROL_TYP.CHECKBOX
          strVal = strVal.Replace("&", C_EMPTY)

        Case ENUM_CONTROL_TYP.LISTBOX
          strVal = strVal.Replace("&", C_EMPTY)

        Case ENUM_CONTROL_TYP.LABEL
          strVal = strVal.Replace("&", C_EMPTY)

        Case ENUM_CONTROL_TYP.TEXTBOX
          strVal = strVal.Replace("&", C_EMPTY)

      End Select

      Return (strVal)

    Catch ex As Exception
      ' e.g. in case of Nothing-Parameter
      Return (strVal)
    End Try
  End Function

#End Region

End Class
