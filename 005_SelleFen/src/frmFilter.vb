''' <summary>
''' Declares a class whose body defines no members, fields or behavior.
''' </summary>
Public Class frmFilter

End Class
