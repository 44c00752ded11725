''' <summary>
''' Declares a class with an empty body, adding no state or methods.
''' </summary>
Public Class frmFiltersList

End Class
