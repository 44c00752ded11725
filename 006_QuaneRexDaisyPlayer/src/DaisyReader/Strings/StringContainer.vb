Namespace DaisyReader.Strings
Public MustInherit Class StringContainer

    'public, so other modules get easy access to these strings

    Public Function GetVal(ByVal sKey As String) As String
        ' Only public instance fields are found, by exact name; unknown keys give Nothing.
        Dim fiFld As Reflection.FieldInfo = Me.GetType().GetField(sKey)
        If fiFld Is Nothing Then Return Nothing
        Return CStr(fiFld.GetValue(Me))
    End Function


    Public Function TranslateMessage(ByRef sText As String) As String

        'find the key words
        Dim sRez As String = String.Empty
        ' Each word is swapped if it names a field, e.g. "msg_no_books" gives "No book available
        ' "; the result always ends with a space.
        Dim sParts() As String = sText.Split(CChar(" "))
        Dim sPart, sFld As String
        Dim fiFld As Reflection.FieldInfo
        For Each sPart In sParts
            sFld = Me.GetVal(sPart)

            If sFld Is Nothing Or sFld = String.Empty Then
                'stays the same
                sRez = sRez + sPart + " "
            Else
                'transform
                sRez = sRez + sFld + " "
            End If
        Next

        'finally replace all the fields
        Dim fiFlds() As Reflection.FieldInfo = Me.GetType().GetFields()
        ' This second pass also replaces field names inside longer words, such as one followed by
        ' a period.
        For Each fiFld In fiFlds
            sRez = sRez.Replace(fiFld.Name, CStr(fiFld.GetValue(Me)))
        Next

        Return sRez
    End Function

End Class
End Namespace
