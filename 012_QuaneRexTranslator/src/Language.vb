''' <summary>
''' Holds a fixed language identifier and an editable display name that starts out equal to the
''' identifier; ToString returns the name, so list controls show it.
''' </summary>
Public Class Language
    Private lngID As String
    Public ReadOnly Property LangID() As String
        Get
            Return Me.lngID
        End Get
    End Property
    Private lngName As String
    Public Property Name() As String
        Get
            Return Me.lngName
        End Get
        Set(ByVal value As String)
            Me.lngName = value
        End Set
    End Property

    Public Sub New(ByVal id As String)
        Me.lngID = id
        Me.lngName = id
    End Sub
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function
End Class
