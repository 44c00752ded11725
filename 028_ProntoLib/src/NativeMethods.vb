''' <summary>
''' The operating system and driver calls of ProntoLib (coredll, btdrt, the PTO1: driver). Windows CE
''' and the device are not here: the calls go to their stand-in, ProntoDevice.CoreDll (stubs/ProntoDevice).
''' </summary>
Friend NotInheritable Class NativeMethods
    Inherits Global.ProntoDevice.CoreDll

    Private Sub New()
    End Sub

End Class
