' Holds this form's shared string list and localization strings, plus one event-raising storage
' media handler per instance.
Partial Public Class frmDirectEmailClient
			Inherits System.Windows.Forms.Form

    Public Shared listofShownForms As New List(Of String)
    Friend Shared localization As New clsEmailClientStrings
    ''' <summary>
    ''' WithEvents lets this form handle the storage media handler's events with Handles clauses.
    ''' </summary>
    Private WithEvents oStorageMediaHandling As New clsStorageMediaHandling
End Class
