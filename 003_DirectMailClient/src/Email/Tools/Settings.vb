Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Namespace Email.Tools

<CLSCompliant(False)> Public Class Settings
    Dim WithEvents oAccounts As New Accounts

    
    ''' <summary>
    ''' Reading this property can write the file. Any account with a blank AccountUID gets a new
    ''' 32-digit hex GUID, and then everything is saved to sSettingsXMLFile.
    ''' </summary>
    Public Property Accounts() As Accounts

        Get
            'Check account whether AccountUID is blank. If so, populate the accountUID
            Dim bSaveDefaultSettings As Boolean = False
            If oAccounts IsNot Nothing AndAlso oAccounts.Items.Count > 0 Then
                Dim oAcc As Account
                For Each oAcc In oAccounts.Items
                    If oAcc.sAccountUID = "" Then
                        oAcc.sAccountUID = System.Guid.NewGuid.ToString("N")
                        bSaveDefaultSettings = True
                    End If
                Next
            End If

            If bSaveDefaultSettings Then
                ' All blanks are filled before saving, so when Save serializes and reads this
                ' property again, there is nothing left to save.
                Save(sSettingsXMLFile)
            End If

            Return oAccounts
        End Get

        Set(ByVal value As Accounts)
            ' The field is WithEvents, so assigning a new Accounts moves the SaveAccounts handler
            ' to the new object.
            oAccounts = value
        End Set

    End Property

    ''' <summary>
    ''' This is a public field, so XmlSerializer writes the path into the file too.
    ''' </summary>
    Public sSettingsXMLFile As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Saves account to the specified location. In our case, it is settings sXmlFile present in the product folder.
    ''' In case there is a need to override the settings sXmlFle, Sender must extend this class and ask user for the 
    ''' settings file and then apply Save method.
    ''' </summary>
    Public Function Save(ByVal sXmlFile As String) As Boolean
        ' Save settings to the file
        Dim stream As Stream = Nothing
        Try
            ' FileMode.Create overwrites any existing file. Only an IOException on open returns
            ' False; serialization errors propagate.
            stream = File.Open(sXmlFile, FileMode.Create, FileAccess.ReadWrite)
        Catch e As IOException
            Return False
        End Try
        Dim xml As XmlSerializer = New XmlSerializer(GetType(Settings))
        Try
            xml.Serialize(stream, Me)
        Finally
            stream.Close()
        End Try
        Return True
    End Function

    Public Sub SetXMLFile(ByVal sXmlFile As String)
        sSettingsXMLFile = sXmlFile
    End Sub

    Public Shared Function FromFile(ByVal sXmlFile As String) As Settings
        ' Read settings from the file if exists
        Dim settings As New Settings

        Dim stream As Stream = Nothing
        Try
            ' A missing or locked file, or one that fails to deserialize, yields default Settings.
            stream = File.Open(sXmlFile, FileMode.Open, FileAccess.Read)

        Catch e As IOException
            Return settings

        End Try

        Try
            Dim xml As XmlSerializer = New XmlSerializer(GetType(Settings))
            settings = TryCast(xml.Deserialize(stream), Settings)
        Catch e As Exception
            stream.Close()
            Return settings
        End Try

        stream.Close()
        Return settings
    End Function

    Private Sub oAccounts_SaveAccounts() Handles oAccounts.SaveAccounts
        ' Save changes to the file. In this case also save other setting if any in the future
        Save(sSettingsXMLFile)
    End Sub


End Class
End Namespace
