' Keeps the player's speed settings and the bookshelf folder for one user data file named at
' construction. The constructor loads them at once through LoadData, and SaveData writes the same
' values back under the same keys.
Imports Pronto.FormReader
Imports Pronto.Strings

Namespace DaisyReader
Public Class Options
    Private oSpdData As SpeedValues
    Private sLocFile As String
    Private bookMedium As String = Pathes.StorageCard
    Public ReadOnly Property SpeedValues() As SpeedValues
        Get
            Return Me.oSpdData
        End Get
    End Property
    Public Property Bookshelf() As String
        Get
            Return bookMedium
        End Get
        Set(ByVal value As String)
            bookMedium = value
        End Set
    End Property
    Public Sub New(ByVal sLocFile As String)
        Me.sLocFile = sLocFile

        Me.oSpdData = New SpeedValues
		' These defaults are set before LoadData runs, so the SpeedValues object holds known
		' values before ReadUserData fills it from the file.
		Me.oSpdData.bRemSpeed = False
		Me.oSpdData.nSpeed = 0
		Me.LoadData()
    End Sub
	Public Sub LoadData()
        ReadUserData(Me.oSpdData, Me.sLocFile, "")
        ' Pathes.StorageCard, the field's starting value, is passed as the default for the
        ' Booklist/BookSource entry.
        bookMedium = ReadUserData(Me.sLocFile, "Booklist", "BookSource", Pathes.StorageCard)
	End Sub
	Public Sub SaveData()
		' Uses the same file and the same section and key names as LoadData, so saved values are
		' read back on the next load.
		WriteUserData(Me.oSpdData, Me.sLocFile, "")
        WriteUserData(Me.sLocFile, "Booklist", "BookSource", bookMedium)
    End Sub

End Class

Public Class SpeedValues
	Public bRemSpeed As Boolean
	Public nSpeed As Integer


End Class
End Namespace
