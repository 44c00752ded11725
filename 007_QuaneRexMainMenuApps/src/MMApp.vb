' Adds one main-menu item, localized from MainMenuApps.xml under its name, that passes its stored
' target to AppManager.OfferFile when clicked; Loader creates one per entry in the file.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Pronto
Imports ProntoUI.Screen
Imports Pronto.Strings

Public Class MMApp
Inherits System.Windows.Forms.Form

  #Region " Windows Form Designer generated code "
      Dim WithEvents AppManager As AppManager
      Dim FormReader As Pronto.FormReader
      Dim target As String = ""

  #End Region

  Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
   Dim Cancel As Boolean = False

   ' Cancel starts as False on every click, and its value after the call is not used.
   Pronto.AppManager.OfferFile(target, Nothing, Cancel)
  End Sub

  Sub New(ByVal name As String, ByVal target As String)
    Me.target = target
    AppManager = New AppManager(Me)

    AppManager.AddMenuItem(name, AppManager.MenuSection.main, 1000)

    ' read app strings from xml
    FormReader = New Pronto.FormReader(Me, False)
    FormReader.LocalizeControls("MainMenuApps.xml", name)
  End Sub

End Class
