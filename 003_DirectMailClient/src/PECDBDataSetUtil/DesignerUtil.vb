Option Strict Off
Option Explicit On

Namespace PECDBDataSetUtil
''' <summary>
''' Tells designer and device apart by the public key token that ends the full name of the assembly
''' holding Int32. Both checks can be false at once.
''' </summary>
Public Class DesignerUtil

    Public Shared Function IsDesignTime() As Boolean
        Dim typeAssembly As System.Reflection.Assembly = GetType(System.Int32).Assembly
        ' FullName is upper-cased so the suffix match ignores the case of the token.
        If (Not typeAssembly Is Nothing) AndAlso typeAssembly.FullName.ToUpper.EndsWith("B77A5C561934E089") Then
            'the microsoft assembles that match the above token. mscorlib is the one always loaded but the desktop one is loaded at design time
            'this will be false at runtime
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsRunTime() As Boolean
        Dim typeAssembly As System.Reflection.Assembly = GetType(System.Int32).Assembly
        If (Not typeAssembly Is Nothing) AndAlso typeAssembly.FullName.ToUpper.EndsWith("969DB8053D3322AC") Then
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
