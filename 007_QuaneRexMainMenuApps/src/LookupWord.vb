' Adds a main-menu item, with its text localized from MainMenuApps.xml under the given name, that
' opens the standard word-lookup dialog when clicked.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Pronto
Imports ProntoUI.Screen
Imports Pronto.Strings

Public Class LookupWord
Inherits System.Windows.Forms.Form

 #Region " Windows Form Designer generated code "
      Dim WithEvents AppManager As AppManager
      Dim FormReader As Pronto.FormReader

 #End Region

 Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
  StandardDialogs.LookupWord.Show("")
 End Sub

 Sub New(ByVal name As String)
  AppManager = New AppManager(Me)

  ' The AppManager is created first because its click event is what the handler above listens to.
  AppManager.AddMenuItem(name, AppManager.MenuSection.main, 1000)

  ' read app strings from xml
  FormReader = New Pronto.FormReader(Me, False)
  FormReader.LocalizeControls("MainMenuApps.xml", name)
 End Sub

End Class
