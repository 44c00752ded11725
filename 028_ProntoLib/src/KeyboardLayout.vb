Imports System.IO

''' <summary>
''' One keyboard layout file (*.kl or *.akl); its name is the file name without extension.
''' </summary>
Public Class KeyboardLayout
    ''' <summary>
    ''' The full path as found in the folder; the layout never opens or reads the file itself.
    ''' </summary>
    Private ReadOnly _file As String

    Friend Sub New(ByVal file As String)
        _file = file
    End Sub

    ''' <summary>
    ''' Derived on each call. For example, "...\Keyboard\Example.akl" gives "Example".
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return Path.GetFileNameWithoutExtension(_file)
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return _file
        End Get
    End Property

    ''' <summary>
    ''' ToString returns Name, so list controls display the layout's name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class

''' <summary>
''' The layouts found in a folder, and the one in use.
''' </summary>
Public Class KeyboardLayoutCollection
    Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of KeyboardLayout)

    Private _current As KeyboardLayout

    ''' <summary>
    ''' Find runs before the base constructor stores the list, so the collection's contents are
    ''' fixed from then on.
    ''' </summary>
    Friend Sub New(ByVal folder As String)
        MyBase.New(Find(folder))
        ' The first file found becomes the current layout. With no layout files, CurrentLayout
        ' stays Nothing.
        If Count > 0 Then _current = Me(0)
    End Sub

    ''' <summary>
    ''' A missing folder gives an empty list rather than an exception. The order follows
    ''' Directory.GetFiles, which does not promise any sorting.
    ''' </summary>
    Private Shared Function Find(ByVal folder As String) As IList(Of KeyboardLayout)
        Dim list As New List(Of KeyboardLayout)
        If Directory.Exists(folder) Then
            For Each f As String In Directory.GetFiles(folder)
                ' The extension is lowercased, so ".KL" and ".Akl" match too.
                Dim ext As String = Path.GetExtension(f).ToLower()
                If ext = ".kl" OrElse ext = ".akl" Then list.Add(New KeyboardLayout(f))
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' The current layout is held only in memory and is not saved anywhere by this class.
    ''' </summary>
    Public Property CurrentLayout() As KeyboardLayout
        Get
            Return _current
        End Get
        Set(ByVal value As KeyboardLayout)
            ' Any value is accepted, including Nothing or a layout that is not in this collection.
            _current = value
        End Set
    End Property
End Class
