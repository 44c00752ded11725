Namespace Global.ProntoLib

    ''' <summary>
    ''' HTML entity decoding for message text (DecodingAndEncodingHelper), handed on to
    ''' System.Net.WebUtility.
    ''' </summary>
    Friend NotInheritable Class WebUtility

        Friend Shared Function HtmlDecode(ByVal value As String) As String
            Return System.Net.WebUtility.HtmlDecode(value)
        End Function

    End Class

End Namespace
