Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' What the tests of the running program (collection "Pronto started") share: work on the program's
''' UI thread, members of any visibility, the main menu, the message box FormReader presents and the
''' OS message window with its reply queues.
''' </summary>
Friend Module ProntoUi

    Friend Function OnUi(ByVal f As Func(Of Object)) As Object
        Return Pronto.Globals.ProntoMenu.Invoke(f)
    End Function

    Friend Sub DoUi(ByVal a As Action)
        Pronto.Globals.ProntoMenu.Invoke(a)
    End Sub

    ''' <summary>
    ''' A field or property of any visibility, or a method without arguments, read on the UI thread;
    ''' obj may be a Type for its static members.
    ''' </summary>
    Friend Function M(ByVal obj As Object, ByVal name As String) As Object
        Dim target As Object = If(TypeOf obj Is Type, Nothing, obj)
        Dim type As Type = If(TypeOf obj Is Type, CType(obj, Type), obj.GetType)
        Return OnUi(Function()
                        Const all As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
                        Dim t As Type = type
                        Do While t IsNot Nothing
                            Dim p As PropertyInfo = t.GetProperty(name, all)
                            If p IsNot Nothing Then Return p.GetValue(target)
                            Dim f As FieldInfo = t.GetField(name, all)
                            If f IsNot Nothing Then Return f.GetValue(target)
                            Dim mi As MethodInfo = t.GetMethod(name, all, Nothing, Type.EmptyTypes, Nothing)
                            If mi IsNot Nothing Then Return mi.Invoke(target, Nothing)
                            t = t.BaseType
                        Loop
                        Throw New MissingMemberException(type.Name, name)
                    End Function)
    End Function

    Friend Function Ctl(ByVal form As Object, ByVal name As String) As Control
        Return CType(M(form, name), Control)
    End Function

    ''' <summary>Clicks each named menu item or button of form.</summary>
    Friend Sub Click(ByVal form As Object, ByVal ParamArray names() As String)
        For Each name As String In names
            Dim c As Object = M(form, name)
            DoUi(Sub()
                     If TypeOf c Is MenuItem Then CType(c, MenuItem).PerformClick() Else CType(c, Button).PerformClick()
                 End Sub)
        Next
    End Sub

    ''' <summary>Polls cond on the UI thread until it holds or the time is up.</summary>
    Friend Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do
            If CBool(OnUi(Function() cond())) Then Return True
            Threading.Thread.Sleep(100)
        Loop While Date.Now < deadline
        Return False
    End Function

    ''' <summary>Picks the main menu's item with this text, as the user does.</summary>
    Friend Sub ClickMainMenu(ByVal text As String)
        DoUi(Sub()
                 For Each mi As MenuItem In Pronto.Globals.ProntoMenu.Menu.MenuItems(0).MenuItems
                     If mi.Text = text Then mi.PerformClick()
                 Next
             End Sub)
    End Sub

    ''' <summary>
    ''' Brings the main menu back, as after S3: messages left open are cancelled (D4) and the menu is
    ''' brought to the front over the screens of other tests.
    ''' </summary>
    Friend Sub BackToMainMenu(ByVal start As StartFixture)
        Assert.True(start.Shown, "the main menu was not shown")
        For i As Integer = 1 To 5
            If Shown() = "" Then Exit For
            ProntoDevice.DeviceKeys.RunLine("D4")
            WaitFor(Function() Shown() = "", 2)
        Next
        DoUi(Sub() Pronto.Globals.ProntoMenu.Activate())
        WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is Pronto.Globals.ProntoMenu, 5)
    End Sub

    ''' <summary>The text of the message box FormReader presents, or "".</summary>
    Friend Function Shown() As String
        Dim f As Pronto.FormReader = Pronto.FormReader.ActiveForm
        If f Is Nothing OrElse Not TypeOf f.pF Is Pronto.StandardDialogs.MsgBox Then Return ""
        Return CType(M(f.pF, "TbMessage"), TextBox).Text
    End Function

    ''' <summary>The control FormReader presents in the active form.</summary>
    Friend Function Focused() As Control
        Dim f As Pronto.FormReader = Pronto.FormReader.ActiveForm
        If f Is Nothing OrElse f.ActiveControl Is Nothing Then Return Nothing
        Return f.ActiveControl.C
    End Function

    ''' <summary>The length of the device log: where what comes next begins.</summary>
    Friend Function LogLength() As Long
        Return New IO.FileInfo(ProntoDevice.DeviceLog.Path).Length
    End Function

    ''' <summary>What the device log (speech, braille, sounds) got from the given length on.</summary>
    Friend Function LoggedSince(ByVal start As Long) As String
        Using s As New IO.FileStream(ProntoDevice.DeviceLog.Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            s.Position = Math.Min(start, s.Length)
            Return New IO.StreamReader(s).ReadToEnd
        End Using
    End Function

    ''' <summary>The texts of the device log's SPEECH lines from the given length on.</summary>
    Friend Function SpokenSince(ByVal start As Long) As List(Of String)
        Return LoggedSince(start).Split(ChrW(10)).Where(Function(l) l.Contains(" SPEECH ")).
            Select(Function(l) l.Substring(l.IndexOf(" SPEECH ") + 8).Trim).ToList
    End Function

    Friend Structure MsgQueueOptions
        Public dwSize, dwFlags, dwMaxMessages, cbMaxMessage, bReadAccess As Integer
    End Structure
    Friend Declare Function CreateMsgQueue Lib "coredll" (ByVal name As String, ByRef options As MsgQueueOptions) As IntPtr
    Friend Declare Function ReadMsgQueue Lib "coredll" (ByVal q As IntPtr, ByVal buffer() As Byte, ByVal size As Integer, ByRef read As Integer, ByVal timeout As Integer, ByRef flags As Integer) As Boolean

    ''' <summary>Sends each text to the OS message window "ProntoOSMsgWnd" as its new window text.</summary>
    Friend Sub SendToOSMsgWnd(ByVal ParamArray texts() As String)
        Dim wnd As IntPtr = Microsoft.WindowsCE.Forms.MessageWindow.FindWindow("ProntoOSMsgWnd")
        Assert.NotEqual(IntPtr.Zero, wnd)
        For Each text As String In texts
            Dim p As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalUni(text)
            Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(Microsoft.WindowsCE.Forms.Message.Create(wnd, Pronto.OSUI.OSMsgWnd.WM_SETTEXT, IntPtr.Zero, p))
            Runtime.InteropServices.Marshal.FreeHGlobal(p)
        Next
    End Sub

End Module
