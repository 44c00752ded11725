' Extends the standard Windows Forms button, check box and list box with extra properties that
' forms can set and read. Each property stores its value in a private field. The only logic is in
' the list box's Cyclic getter, which checks the global UI style before returning its field.
' Nothing else here acts on these values.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Namespace Controls

    ''' <summary>
    ''' IsTitleButton is only stored here; this class does not change how the button draws or
    ''' behaves.
    ''' </summary>
    Public Class [Button]
        Inherits System.Windows.Forms.Button

        Private _IsTitleButton As Boolean
        Public Property IsTitleButton() As Boolean
            Get
                Return _IsTitleButton
            End Get
            Set(ByVal Value As Boolean)
                _IsTitleButton = Value
            End Set
        End Property

    End Class

    <DesignTimeVisible(True)> _
    Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox

        Private _UseReadingVoiceForLabel As Boolean = False
        ''' <summary>
        ''' LabelLCID returns this field as is, and its setter accepts any integer without a range
        ''' check.
        ''' </summary>
        Private _LCID As Integer = 0

        Public Property UseReadingVoiceForLabel() As Boolean
            <DefaultValue(False)> _
            Get
                Return _UseReadingVoiceForLabel
            End Get
            Set(ByVal Value As Boolean)
                _UseReadingVoiceForLabel = Value
            End Set
        End Property

        Public Property LabelLCID() As Integer
            <DefaultValue(0)> _
            Get
                Return _LCID
            End Get
            Set(ByVal value As Integer)
                _LCID = value
            End Set
        End Property

    End Class

    <DesignTimeVisible(True)> _
    Public Class ListBox
        Inherits System.Windows.Forms.ListBox

        Private _UseReadingVoiceForContent As Boolean = False
        ''' <summary>
        ''' New list boxes start in ParserControl.Normal until ParserControlData is assigned.
        ''' </summary>
        Private _parserControlData As ParserControl = ParserControl.Normal
        Private _UseReadingVoiceForLabel As Boolean = False
        Private _LCID As Integer = 0
        Private _cyclic As Boolean = False

        Public Property UseReadingVoiceForContent() As Boolean
            <DefaultValue(False)> _
            Get
                Return _UseReadingVoiceForContent
            End Get
            Set(ByVal Value As Boolean)
                _UseReadingVoiceForContent = Value
            End Set
        End Property

        Public Property ParserControlData() As ParserControl
            Get
                Return _parserControlData
            End Get
            Set(ByVal Value As ParserControl)
                _parserControlData = Value
            End Set
        End Property

        Public Property UseReadingVoiceForLabel() As Boolean
            <DefaultValue(False)> _
            Get
                Return _UseReadingVoiceForLabel
            End Get
            Set(ByVal Value As Boolean)
                _UseReadingVoiceForLabel = Value
            End Set
        End Property

        Public Property LabelLCID() As Integer
            <DefaultValue(0)> _
            Get
                Return _LCID
            End Get
            Set(ByVal Value As Integer)
                _LCID = Value
            End Set
        End Property

        Public Property Cyclic() As Boolean
            Get
                ' The screenreader UI style forces False whatever was stored. For example, after
                ' Cyclic = True, the getter returns False under screenreader style and True under
                ' any other style.
                If Pronto.Config.UI_Style = Config.enUI_Style.screenreader Then
                    Return False
                Else
                    Return _cyclic
                End If
            End Get
            Set(ByVal value As Boolean)
                ' The setter stores the value even while screenreader style is active, so the
                ' stored choice comes back once the style changes.
                _cyclic = value
            End Set
        End Property

    End Class

End Namespace
