' Dialog that asks for the destination folder of a copy, move or move-all email operation.
' RequestDestinationFolderForEmailOperation stores the operation and source folder, lists the
' candidate folders, selects the first and shows the form. OK hides the form and raises
' PerformAFolderOperation with the chosen destination and the stored source. Cancel only hides it.
Imports Pronto
Imports DirectMailClient
Imports Pronto.StandardDialogs

<CLSCompliant(False)> _
Public Class frmFolders
    ''' <summary>
    ''' Set by the Activated and Deactivate handlers so other code can tell whether this dialog has
    ''' focus.
    ''' </summary>
    Public bFormActive As Boolean = False
    Private oSourceFolder As DirectMailClient.FolderNameInfo = Nothing
    'each email operation typically requires a destination folder name. An email operation is typically and ultimately a move operation
    'The only distinctions are what source folder is being used and what the destination folder is.

    Public Enum eEmailOperationType
        None
        Copy
        Move
        MoveAll
    End Enum

    Public Event PerformAFolderOperation(ByVal folderOperation As eEmailOperationType, ByVal destinationFolder As DirectMailClient.FolderNameInfo, ByVal sourceFolder As DirectMailClient.FolderNameInfo)

    ''' <summary>
    ''' Kept from the request until OK, so each request replaces the operation that will be
    ''' reported.
    ''' </summary>
    Private EmailOperation As eEmailOperationType = eEmailOperationType.None
    Private WithEvents oFR As Pronto.FormReader

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyNew("EmailClientLoc.xml")
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub MyNew(ByVal sLocFile As String)
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub

    ''' <summary>
    ''' The list is only read, and it should contain at least one folder because index 0 is
    ''' selected.
    ''' </summary>
    Public Sub RequestDestinationFolderForEmailOperation(ByVal emailOperationType As eEmailOperationType, ByRef listOfFolders As List(Of DirectMailClient.FolderNameInfo), ByVal sourceFolder As DirectMailClient.FolderNameInfo)
        lstDestinationFolders.Items.Clear()
        EmailOperation = emailOperationType
        oSourceFolder = sourceFolder
        For Each oFolder As DirectMailClient.FolderNameInfo In listOfFolders
            lstDestinationFolders.Items.Add(oFolder)
        Next
        'select the first
        lstDestinationFolders.SelectedIndex = 0
        lstDestinationFolders.Focus()
        ShowMe()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        HideMe()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        HideMe()
        ' Hides before raising, as frmFolder does; the destination is Nothing if no item is a
        ' selected FolderNameInfo.
        RaiseEvent PerformAFolderOperation(EmailOperation, TryCast(lstDestinationFolders.SelectedItem, DirectMailClient.FolderNameInfo), oSourceFolder)
    End Sub

#Region "Common Form functions"
    ''' <summary>
    ''' Clears earlier entries for this form's Name before adding it, so listofShownForms holds one
    ''' entry for it after each show.
    ''' </summary>
    Public Sub ShowMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()
    End Sub

    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        Me.Hide()
    End Sub
#End Region

    Private Sub frmFolders_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.bFormActive = True
    End Sub

    Private Sub frmFolders_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.bFormActive = False
    End Sub
End Class
