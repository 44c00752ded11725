' Reads a localized XML list of main-menu entries and creates an MMApp for each name/target pair,
' then adds a LookupWord entry in every case. ReadFile fills two parallel lists, appending to both
' together so their indexes stay aligned, and load walks them in order.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.IO
Imports Pronto
Imports ProntoUI.Screen
Imports Pronto.Strings

Public Class Loader
  Private Shared XMLFile As String = "MainMenuApps.xml"

  Public Shared Sub load()
    Dim fname As String = Pathes.Localize(-1) + "\" + XMLFile

    ' With Config.EditLocalize set, the file is opened even if it is absent; OpenOrCreate then
    ' creates it empty, which gives no apps.
    If (Config.EditLocalize Or File.Exists(fname)) Then
        Dim i As Integer
        Dim names As New List(Of String)
        Dim targets As New List(Of String)
  
        ' get all my MainMenu Apps
        ReadFile(fname, names, targets)

        ' create each MainMenu App
        For i = 0 To names.Count - 1
            ' Constructing the form registers its menu item; the variable is not used again.
            Dim app As New MMApp(names(i), targets(i))
        Next

    End If

    Dim word As New LookupWord("LookupWord")
  End Sub

  ''' <summary>
  ''' Expects root/itemN/name and root/itemN/target, e.g.
  ''' &lt;item1&gt;&lt;name&gt;A&lt;/name&gt;&lt;target&gt;B&lt;/target&gt;&lt;/item1&gt; adds A and
  ''' B; any exception stops parsing silently, keeping the pairs already added.
  ''' </summary>
  Private Shared Function ReadFile(ByVal fname As String, ByVal names As List(Of String), ByVal targets As List(Of String)) As Integer
    Try
      Dim reader As Xml.XmlTextReader = New Xml.XmlTextReader(File.Open(fname, FileMode.OpenOrCreate))
      reader.XmlResolver = Nothing
      reader.WhitespaceHandling = Xml.WhitespaceHandling.All

      Dim currentnode As String = ""
      Dim currentsubnode As String = ""
      Dim currentvalue As String = ""
      Dim name As String = ""
      Dim target As String = ""

      Try
        While (reader.Read)
             Select Case reader.NodeType
                 Case Xml.XmlNodeType.Element
                    ' A new depth-1 element clears any half-collected pair, so a name without a
                    ' target is dropped.
                    If reader.Depth = 1 Then
                        currentnode = reader.Name
                        currentsubnode = ""
                        currentvalue = ""
                        name = ""
                        target = ""
                    ElseIf reader.Depth = 2 Then
                        currentsubnode = reader.Name
                        currentvalue = ""
                    End If
                
                Case Xml.XmlNodeType.Text
                    If reader.Depth = 3 And currentnode.StartsWith("item") Then
                        If (currentsubnode = "name") Then
                            name = reader.Value
                        ElseIf (currentsubnode = "target") Then
                            target = reader.Value
                        End If

                        ' A pair is added once both parts are set, in either order, and is then
                        ' cleared.
                        If (name <> "" AndAlso target <> "") Then
                            names.Add(name)
                            targets.Add(target)
                            name = ""
                            target = ""
                        End If
                    End If
             End Select
        End While
      Catch ex As Exception
      End Try
   
      reader.Close()
    Catch ex As Exception
    End Try
  End Function

End Class
