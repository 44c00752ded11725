Imports System.Globalization

''' <summary>
''' Culture helpers for language ids (LCIDs).
''' </summary>
Friend Class CultureTools
    ''' <summary>
    ''' The LCID of the neutral culture of lcid (1033 en-US gives 9 en); a neutral or unknown lcid
    ''' comes back unchanged.
    ''' </summary>
    Friend Shared Function NeutralCulture(ByVal lcid As Integer) As Integer
        Try
            Dim ci As New CultureInfo(lcid)
            If Not ci.IsNeutralCulture Then Return ci.Parent.LCID
        Catch ex As ArgumentException
        End Try
        Return lcid
    End Function
End Class
