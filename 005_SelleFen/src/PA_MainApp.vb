Imports System.Reflection.Assembly

Imports System.IO
Imports Microsoft.VisualBasic

''' <summary>
''' Description of Loader.
''' </summary>
Public Class Loader
    Public Shared Sub load()
        ' The mail form is created only when EmailClientLoc.xml is present in the localization
        ' folder; otherwise load does nothing.
        If File.Exists(Pronto.Strings.Pathes.Localize(-1) + "\EmailClientLoc.xml") = True Then 'Âčęëţ÷ŕĺě RU or EN ňîëüęî ďđč íŕëč÷čč ôŕéëŕ ëîęŕëčçŕöčč
            Dim frmMail As New frmDirectEmailClient
        End If
    End Sub
End Class

Namespace My.Resources
    ''' <summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' Created on first access and then cached. The base name must match the embedded
                ' resource name, or string lookups fail.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SelleFen.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' This is Nothing until it is set. A ResourceManager given a Nothing culture falls
                ' back to the current thread's UI culture.
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace
