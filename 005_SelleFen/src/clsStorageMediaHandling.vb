' Tracks whether the storage card holding the mail client's data is present, new or swapped. Media
' change notices from the input library are filtered to the card containing the configured root
' directory and re-raised as StorageMediaNotify. CheckCard compares the card's description file
' with the description data held from the last CreateDescriptionData or successful CheckCard read.
Imports DirectMailClient
Imports Microsoft.WindowsCE.Forms
Imports Microsoft.VisualBasic
Imports System
Imports System.IO

Public Class clsStorageMediaHandling
    Inherits MessageWindow
    Public Enum StorageMediaState
        AVAILABLE
        HAS_CHANGED
        IS_NEW
        IS_READONLY
        UNABLE_TO_WRITE_DESCRIPTION_DATA
        UNABLE_TO_ACCESS_DESCRIPTION_DATA
    End Enum
    Public Delegate Sub StorageMediaNotifyEventHandler(ByVal path As String, ByVal inserted As Boolean)
    Event StorageMediaNotify As StorageMediaNotifyEventHandler
    Public Delegate Sub StorageMediaStatusEventHandler(ByVal status As StorageMediaState)
    Event StorageMediaStatus As StorageMediaStatusEventHandler

    Public Sub New()
        AddHandler ProntoLib.ProntoInputEx.OnMediaChanged, AddressOf Me.OnMediaChanged
    End Sub

    Private Sub OnMediaChanged(ByVal path As String, ByVal inserted As Boolean)
        If EmailClientAppSettings.Instance Is Nothing Then Return
        ' Prefix match: a notice for the card path passes when the root directory lies on that
        ' card.
        If Not EmailClientAppSettings.Instance.RootDirectoryPath.StartsWith(path) Then Return 'Not our card
        RaiseEvent StorageMediaNotify(path, inserted)
    End Sub

    Private oCurrentFoldersDescriptionData As clsMailFoldersDescriptionData

    Public Function CreateDescriptionData() As Boolean
        ' On failure this stores Nothing, so the next CheckCard reports HAS_CHANGED.
        oCurrentFoldersDescriptionData = clsMailFoldersDescriptionData.CreateAndWriteDescriptionData()
        If oCurrentFoldersDescriptionData Is Nothing Then
            Return False
        End If
        Return True
    End Function

    Public Function CheckCard() As StorageMediaState
        ' A card without a description file is treated as new, and the held data is kept.
        If Not System.IO.File.Exists(util.EMAILCLIENT_DESCRIPTION_DATA_PATH) Then
            Return StorageMediaState.IS_NEW
        End If
        Dim bSuccess As Boolean = False
        Dim oReadDescriptionData As clsMailFoldersDescriptionData
        oReadDescriptionData = clsMailFoldersDescriptionData.FromFile(util.EMAILCLIENT_DESCRIPTION_DATA_PATH)
        If oReadDescriptionData Is Nothing Then
            Return StorageMediaState.UNABLE_TO_ACCESS_DESCRIPTION_DATA
        End If
        Dim theStatus As StorageMediaState = StorageMediaState.UNABLE_TO_ACCESS_DESCRIPTION_DATA
        ' With no held data, as on the first check after construction, even the same card counts
        ' as changed.
        If oCurrentFoldersDescriptionData Is Nothing OrElse oCurrentFoldersDescriptionData.sStorageCardGUID <> oReadDescriptionData.sStorageCardGUID Then
            'Different media
            theStatus = StorageMediaState.HAS_CHANGED
        Else
            ' Same card but a different timestamp means the description file was rewritten since
            ' it was last read.
            If oCurrentFoldersDescriptionData.sTimeStamp = oReadDescriptionData.sTimeStamp Then
                theStatus = StorageMediaState.AVAILABLE
            Else
                theStatus = StorageMediaState.HAS_CHANGED
            End If
        End If
        ' Replaced after every successful read, so repeating the call returns AVAILABLE unless the
        ' file changes again.
        oCurrentFoldersDescriptionData = oReadDescriptionData
        Return theStatus
    End Function
End Class
