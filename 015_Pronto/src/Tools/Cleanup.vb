Imports System
Imports System.Threading
Imports Microsoft.WindowsCE.Forms

Namespace Tools
Friend Class Cleanup

    Friend Shared Sub WM_Hibernate()
        '--------------------------------------------------------------------------------------
        debugsci.write("SendMessage(WM_HIBERNATE)")
        '--------------------------------------------------------------------------------------

        '--------------------------------------------------------------------------------------
        ' Sendet die WM_HIBERNATE-Message. Vor allen möglichen Prozedur-Aufrufen, die in
        ' die Hibernate-Prozedur schreibende Log-Aktivitäten durchführen könnten (z.B. von
        ' Notetaker.Save im Timer aufgerufen), muß diese Message gesendet werden!
        '--------------------------------------------------------------------------------------
        Dim m As Message = New Message()
        ' The message goes to the handle of the menu window, so Globals.ProntoMenu must already
        ' exist.
        m.HWnd = Globals.ProntoMenu.Handle
        m.Msg = &H3FF ' WM_HIBERNATE
        m.WParam = IntPtr.Zero
        m.LParam = IntPtr.Zero
        ' SendMessage is synchronous, so the menu window has handled WM_HIBERNATE before this
        ' returns and before any later logging.
        MessageWindow.SendMessage(m)
        '--------------------------------------------------------------------------------------
    End Sub

End Class
End Namespace
