''' <summary>
''' Records the subject, date and UID of messages left on the server, so a later check can tell
''' whether one was already received, and loads or saves that list as XML.
''' ReturnMessagesListFromFile builds a new instance from a file, while SaveMessagesList writes the
''' instance it is called on.
''' </summary>
Public Class ListOfMessagesLeftOnServer
	Public CurrentMessagesList As Generic.List(Of DataForAMessageLeftOnServer)
	Public Sub New()
		CurrentMessagesList = New Generic.List(Of DataForAMessageLeftOnServer)
		CurrentMessagesList = New Generic.List(Of DataForAMessageLeftOnServer)
	End Sub

	''' <summary>
	''' A record matches only when subject and date are both equal; the UID is then compared unless
	''' bIgnoreID is True.
	''' </summary>
	Public Function IsEmailAlreadyReceived(ByVal sSubject As String, ByVal sDate As String, ByVal sID As String, ByVal bIgnoreID As Boolean) As Boolean
		If Me.CurrentMessagesList.Count = 0 Then Return False
		For Each oMessageData As DataForAMessageLeftOnServer In Me.CurrentMessagesList
			If oMessageData.sMessageSubject = sSubject And oMessageData.sMessageDate = sDate Then
				If bIgnoreID = True Then Return True
				If oMessageData.sMessageUID = sID Then Return True
			End If
		Next
		Return False
	End Function
	''' <summary>
	''' Returns Nothing for an empty path, an IOException on opening, or any failure while
	''' deserializing; other opening errors propagate.
	''' </summary>
	Public Shared Function ReturnMessagesListFromFile(fileNameWithPath As String) As ListOfMessagesLeftOnServer
		If String.IsNullOrEmpty(fileNameWithPath) Then Return Nothing
		Dim iStream As IO.Stream = Nothing
		Try
			' A missing file raises FileNotFoundException, an IOException, so the result is
			' Nothing. The file is opened for reading only, so a read-only file is read.
			iStream = System.IO.File.Open(fileNameWithPath, IO.FileMode.Open, IO.FileAccess.Read)
		Catch exx As IO.IOException
			If iStream IsNot Nothing Then iStream.Close()
			Return Nothing
		End Try
		Dim oMessagesList As ListOfMessagesLeftOnServer
		Try
			Dim xmlS As New System.Xml.Serialization.XmlSerializer(GetType(ListOfMessagesLeftOnServer))
			oMessagesList = TryCast(xmlS.Deserialize(iStream), ListOfMessagesLeftOnServer)
		Catch ex As Exception
			iStream.Close()
			Return Nothing
		End Try
		iStream.Close()
		Return oMessagesList
	End Function
	''' <summary>
	''' FileMode.Create replaces any existing file. A serializer exception propagates after Finally
	''' closes the stream, so True means the write finished.
	''' </summary>
	Public Function SaveMessagesList(fileNameWithPath As String) As Boolean
		If String.IsNullOrEmpty(fileNameWithPath) Then Return False
		Dim iStream As IO.Stream = Nothing
		Try
			iStream = System.IO.File.Open(fileNameWithPath, IO.FileMode.Create, IO.FileAccess.ReadWrite)
		Catch exx As IO.IOException
			If iStream IsNot Nothing Then iStream.Close()
			Return False
		End Try

		Try
			Dim xmlSerial As New System.Xml.Serialization.XmlSerializer(GetType(ListOfMessagesLeftOnServer))

			xmlSerial.Serialize(iStream, Me)
		Finally
			iStream.Close()
		End Try
		Return True
	End Function

End Class

''' <summary>
''' Fields start empty rather than Nothing, so unset records compare as empty strings.
''' </summary>
Public Class DataForAMessageLeftOnServer
	Public sMessageSubject As String = ""
	Public sMessageUID As String = ""
	Public sMessageDate As String = ""
End Class
