' Declares the fields of the line calculator form: label and text box controls, a main menu with
' arithmetic, trigonometric, constant and unit conversion items, a Windows Forms timer, and string
' constants naming an XML settings file and its sections. Every control and menu item is declared
' WithEvents, so handlers can bind to them through Handles clauses. Assigning a new object to such
' a field unhooks those handlers from the old object and hooks them to the new one. The Friend
' constants and fields can be reached from any class in the same assembly, while the Private ones
' stay inside this form.
Imports Pronto
Imports System.Timers
Imports System.Threading

Partial Public Class frmLineCalculator
    Inherits System.Windows.Forms.Form

#Region " FIELDS "
    Friend WithEvents LineCalculatorLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The text boxes use the Pronto control type rather than the standard Windows Forms TextBox,
    ''' so any code that casts them must expect Pronto.Controls.TextBox.
    ''' </summary>
    Friend WithEvents LineCalculatorTextBox As Pronto.Controls.TextBox
    Friend WithEvents LineCalculatorMainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents InfoTextBox As Pronto.Controls.TextBox
#End Region 'FIELDS

#Region " FIELDS NOT INITIALIZED AUTOMATICALLY "
    ''' <summary>
    ''' These three fields are not created along with the controls. They stay Nothing until
    ''' something assigns them, and until then their WithEvents handlers receive no events.
    ''' </summary>
    Private WithEvents m_FormReader As Pronto.FormReader
    Private WithEvents m_AppManager As Pronto.AppManager
    Private WithEvents objfrmLineCalculatorSettings As frmLineCalculatorSettings
#End Region 'FIELDS

#Region " PRIVATE FIELDS "
    ''' <summary>
    ''' Private working state of the form. Until it is assigned, the enum field holds the underlying
    ''' value 0 of its enum type.
    ''' </summary>
    Private objclsLineCalculator As clsLineCalculator
    Private m_enStatusCalculationLine As ENUM_STATUS_CALCULATIONLINE_TYP
#End Region 'FIELDS

#Region " FIELDS SETTING SECTIONS "
    ''' <summary>
    ''' Const values are fixed at compile time. The Friend ones can be read by other classes in the
    ''' assembly without an instance of this form, while the Private section names are visible only
    ''' here.
    ''' </summary>
    Friend Const C_SETTINGFILE_LINECALCULATOR As String = "APPLINECALCULATOR_SETTING.XML"
    Private Const C_SECTION_APP_LINECALCULATOR As String = "APP_LINECALCULATOR"
    Private Const C_SECTION_FORM_LINECALCULATOR_COMPONENT As String = "FORM_LINECALCULATOR_COMPONENT"
    Private Const C_SECTION_FORM_LINECALCULATOR_MENU As String = "FORM_LINECALCULATOR_MENU"
    Private Const C_SECTION_FORM_LINECALCULATOR_SHORTCUT As String = "FORM_LINECALCULATOR_SHORTCUT"
    Friend Const C_SECTION_LINECALCULATOR_ERROR_MESSAGES As String = "LINECALCULATOR_ERROR_MESSAGES"
    Friend Const C_SECTION_LINECALCULATOR_SPEECHMESSAGES As String = "LINECALCULATOR_SPEECH_MESSAGES"
    Friend Const C_SECTION_LINECALCULATOR_OPERATIONS As String = "LINECALCULATOR_OPERATIONS"
    Friend Const C_SECTION_LINECALCULATOR_OPERATION_SPEAKING As String = "LINECALCULATOR_OPERATIONS_SPEAKING"
    Private Const C_SECTION_FORM_LINECALCULATORSETTINGS_COMPONENT As String = "FORM_LINECALCULATORSETTINGS_COMPONENT"
    Private Const C_SECTION_FORM_LINECALCULATORSETTINGS_MENU As String = "FORM_LINECALCULATORSETTINGS_MENU"
#End Region 'FIELDS SETTING SECTIONS

#Region " CONVERSION MENUITEM "
    ''' <summary>
    ''' Eight conversion items. Feet and meter, ounce and kilogram, and gallon and liter each appear
    ''' in both directions, while Celsius and centimetre appear in one direction only.
    ''' </summary>
    Friend WithEvents MI_CelsiusInFahrenheit As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CentimetreInInch As System.Windows.Forms.MenuItem
    Friend WithEvents MI_FeetInMeter As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MeterInFeet As System.Windows.Forms.MenuItem
    Friend WithEvents MI_OzInKg As System.Windows.Forms.MenuItem
    Friend WithEvents MI_KgInOz As System.Windows.Forms.MenuItem
    Friend WithEvents MI_GallonInLiter As System.Windows.Forms.MenuItem
    Friend WithEvents MI_LiterInGallon As System.Windows.Forms.MenuItem
#End Region 'CONVERSION

#Region "Settings Files related"
    ''' <summary>
    ''' A Friend section name kept apart from the other section constants. Like them, it is a plain
    ''' string with no link to the file's contents.
    ''' </summary>
    Friend Const C_SECTION_LINECALCULATORSETTINGS_SETTINGS As String = "SETTINGS"
#End Region 'Settings Files related

#Region " TIMER FOR POLLING AURAL FEEDBACK "
    ''' <summary>
    ''' The timer is declared with its full System.Windows.Forms name because System.Timers,
    ''' imported above, also defines a Timer type. The Windows Forms timer raises Tick on the UI
    ''' thread, so its handler can use the form's controls directly.
    ''' </summary>
    Friend WithEvents LineCalculatorTimer As System.Windows.Forms.Timer
#End Region 'TIMER FOR POLLING AURAL FEEDBACK

#Region " MENUITEM "
    ''' <summary>
    ''' Menu items for operations, functions, constants, brackets and user values. Because each one
    ''' is WithEvents, every item's Click can be handled by its own method.
    ''' </summary>
    Friend WithEvents MI_math_functions As System.Windows.Forms.MenuItem
    Friend WithEvents MI_fundamental_operations As System.Windows.Forms.MenuItem
    Friend WithEvents MI_plus As System.Windows.Forms.MenuItem
    Friend WithEvents MI_minus As System.Windows.Forms.MenuItem
    Friend WithEvents MI_multiplication As System.Windows.Forms.MenuItem
    Friend WithEvents MI_division As System.Windows.Forms.MenuItem
    Friend WithEvents MI_extended As System.Windows.Forms.MenuItem
    Friend WithEvents MI_percent As System.Windows.Forms.MenuItem
    Friend WithEvents MI_square_root As System.Windows.Forms.MenuItem
    Friend WithEvents MI_power As System.Windows.Forms.MenuItem
    Friend WithEvents MI_exp As System.Windows.Forms.MenuItem
    Friend WithEvents MI_logarithm As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Base10_logarithm As System.Windows.Forms.MenuItem
    Friend WithEvents MI_modulo As System.Windows.Forms.MenuItem
    Friend WithEvents MI_main_sine As System.Windows.Forms.MenuItem
    Friend WithEvents MI_sine_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_sine_radians As System.Windows.Forms.MenuItem
    Friend WithEvents MI_sine_hyperbolic_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_sine_arcus_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_main_cosine As System.Windows.Forms.MenuItem
    Friend WithEvents MI_cosine_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_cosine_radians As System.Windows.Forms.MenuItem
    Friend WithEvents MI_cosine_hyperbolic_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_cosine_arcus_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_main_tangent As System.Windows.Forms.MenuItem
    Friend WithEvents MI_tangent_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_tangent_radians As System.Windows.Forms.MenuItem
    Friend WithEvents MI_tangent_hyperbolic_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_tangent_arcus_degree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_expressions As System.Windows.Forms.MenuItem
    Friend WithEvents MI_pi As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Euler As System.Windows.Forms.MenuItem
    Friend WithEvents MI_bracket_open As System.Windows.Forms.MenuItem
    Friend WithEvents MI_bracket_close As System.Windows.Forms.MenuItem
    Friend WithEvents MI_execute_calculation As System.Windows.Forms.MenuItem
    Friend WithEvents MI_UserConstant As System.Windows.Forms.MenuItem
    Friend WithEvents MI_UserConstantX As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertX As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertXEntry As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertInX As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SpeakX As System.Windows.Forms.MenuItem
    Friend WithEvents MI_UserConstantY As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertY As System.Windows.Forms.MenuItem
#End Region 'MENUITEM

End Class 'frmLineCalculator
