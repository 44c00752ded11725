' Wraps the top-level controls of a Windows Forms form in clsControl objects, keeps them in one
' ordered list for keyboard focus movement, and fills that list's text from XML localization
' files. AttachToForm must run first: it builds the list, sorts it with clsControlComparer and
' renumbers each Index to match its position. InitRichTextBox, InitFileListBox and
' LocalizeControls all rely on that Index-to-position match. The shared routines use reflection
' over public fields to localize strings and to save or restore user settings. Settings are keyed
' by a section, which defaults to the object's type name, and by the field name.
Imports ProntoLib


Partial Public Class FormReader
    ''' <summary>
    ''' Hooks the form's window events, then builds the Controls list from the form's direct
    ''' children only. Child controls inside containers are not visited. The wrapper class is chosen
    ''' by the exact runtime type name, so a subclass of TextBox has a different name and gets no
    ''' wrapper.
    ''' </summary>
    Private Sub AttachToForm(ByVal F As System.Windows.Forms.Form)
        Dim MyControl As System.Windows.Forms.Control
        Dim oC As clsControl
        Dim Ctrl As clsControl
        Dim i As Integer
        Dim MyType As String
        ' pF is kept for later use by LocalizeControls, menu lookup and the rich text box wrapper.
        pF = F
        AddHandler pF.Activated, AddressOf MyActivated
        AddHandler pF.Deactivate, AddressOf MyDeactivate
        AddHandler pF.Closed, AddressOf MyClosed
        AddHandler pF.GotFocus, AddressOf MyGotFocus
        AddHandler pF.VisibleChanged, AddressOf MyVisibleChanged

        For Each MyControl In pF.Controls
            MyType = MyControl.GetType.Name
            If MyType = "Label" Then
                Ctrl = New clsLabelControl
            ElseIf MyType = "TextBox" Then
                ' C is set before ON_NeedDescription is raised so that handlers can already see
                ' the underlying TextBox; Ctrl.Init has not run yet at that point.
                Ctrl = New clsTextBoxControl(CType(MyControl, TextBox))
                Ctrl.C = MyControl
                RaiseEvent ON_NeedDescription(Ctrl)
            ElseIf MyType = "Button" Then
                Ctrl = New clsButtonControl
            ElseIf MyType = "CheckBox" Then
                Ctrl = New clsCheckBoxControl
            ElseIf MyType = "ListBox" Then
                Ctrl = New clsListBoxControl
                Ctrl.C = MyControl
                RaiseEvent ON_NeedDescription(Ctrl)
            ElseIf MyType = "IPC" Then
                Ctrl = New IPC.clsIPCControl
            Else
                Ctrl = Nothing
            End If
            If Ctrl IsNot Nothing Then
                Ctrl.C = MyControl
                Ctrl.FormReader = Me
                ' This Index is only the insertion position; it becomes wrong once the list is
                ' sorted.
                Ctrl.Index = Controls.Count
                Controls.Add(Ctrl)
                Ctrl.Init()
            End If
        Next
        Dim aCC As New clsControlComparer
        ' After this sort the list order is the focus order used by FirstControl, PrevControl and
        ' NextControl, and the pairing order used by LocalizeControls.
        Controls.Sort(0, Controls.Count, aCC)

        ' Renumbering makes each Index equal to its list position. InitRichTextBox and
        ' InitFileListBox depend on this when they call RemoveAt and Insert with Ctrl.Index.
        i = 0
        For Each Ctrl In Controls
            Ctrl.Index = i
            i = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Replaces the wrapper of an already attached TextBox with a rich text wrapper at the same
    ''' list position, and returns the interface object shared with that wrapper. Returns Nothing
    ''' when the TextBox was not wrapped by AttachToForm.
    ''' </summary>
    Friend Function InitRichTextBox(ByVal RefTextBox As System.Windows.Forms.TextBox) As clsRichTextBoxIfc
        Dim R As New clsRichTextBoxIfc
        Dim Ctrl As clsControl
        For Each Ctrl In Controls
            If Ctrl.C Is RefTextBox Then
                'Neues Control erzeugen
                Dim aTB As clsTextBoxControl = CType(Ctrl, clsTextBoxControl)
                ' Detaches the old wrapper's handlers first so the TextBox does not feed two
                ' wrappers at once.
                aTB.RemoveHandlers()
                Dim aRTB As clsControl = New clsRichTextBoxControl(RefTextBox, pF, R)
                aRTB.C = RefTextBox
                aRTB.FormReader = Me
                aRTB.Index = Ctrl.Index
                ' LocData and SPCDescription are carried over, so localization done earlier
                ' survives the swap; LocalizeControls itself does nothing for rich text wrappers.
                aRTB.LocData = Ctrl.LocData
                aRTB.SPCDescription = Ctrl.SPCDescription
                ' The list being enumerated is changed here, so the loop must not continue; the
                ' Return below leaves it immediately.
                Controls.RemoveAt(Ctrl.Index)
                Controls.Insert(Ctrl.Index, aRTB)

                aRTB.Init()
                RaiseEvent ON_NeedDescription(aRTB) '(sonst wird description gar nicht angezeigt)
                Return R
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Does the same swap as InitRichTextBox for a ListBox, putting in a file list wrapper and
    ''' returning the clsFileListBox built around it, or Nothing when the ListBox was not wrapped.
    ''' </summary>
    Public Function InitFileListBox(ByVal RefListBox As System.Windows.Forms.ListBox) As clsFileListBox
        Dim LB As New clsFileListBox(RefListBox)
        Dim Ctrl As clsControl
        For Each Ctrl In Controls
            If Ctrl.C Is RefListBox Then
                Dim aFBC As clsControl = New clsFileListBoxControl(RefListBox, LB)
                aFBC.C = RefListBox
                aFBC.FormReader = Me
                aFBC.Index = Ctrl.Index
                aFBC.LocData = Ctrl.LocData
                aFBC.SPCDescription = Ctrl.SPCDescription
                Controls.RemoveAt(Ctrl.Index)
                Controls.Insert(Ctrl.Index, aFBC)
                aFBC.Init()
                RaiseEvent ON_NeedDescription(aFBC)
                Return LB
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lets code inside this class ask for a description of whichever control is active now.
    ''' </summary>
    Private Sub RaiseEvent_ON_NeedDescription()
        RaiseEvent ON_NeedDescription(ActiveControl)
    End Sub

    ''' <summary>
    ''' VB only lets the declaring class raise its events, so these Friend methods let the menu and
    ''' keyboard classes in this assembly raise FormReader's events.
    ''' </summary>
    Friend Sub RaiseEvent_ON_MenuClosed(ByVal manually As Boolean)
        RaiseEvent ON_MenuClosed(manually)
    End Sub
    Friend Sub RaiseEvent_ON_MenuOpened()
        RaiseEvent ON_MenuOpened()
    End Sub
    Friend Sub RaiseEvent_ON_MenuItemChanged(ByVal mi As MenuItem)
        RaiseEvent ON_MenuItemChanged(mi)
    End Sub
    Friend Sub RaiseEvent_ON_PS2Key(ByVal c As clsControl, ByVal e As Keyboard.clsPS2Keys)
        RaiseEvent ON_Key(c, e)
    End Sub

    ''' <summary>
    ''' Gives focus to the first wrapper in sorted order that reports CanFocus; if none can, focus
    ''' is left unchanged.
    ''' </summary>
    Private Sub FirstControl()

        Dim Ctrl As clsControl
        For Each Ctrl In Controls
            If Ctrl.CanFocus Then
                Ctrl.SetFocus()
                Exit For
            End If
        Next


    End Sub

    ''' <summary>
    ''' Moves focus backwards through the sorted list, wrapping to the end, and stops when it
    ''' returns to the start. Example: with 4 controls and the active one at 0, it checks 3, 2 and
    ''' 1, then reaches 0 and stops without changing focus.
    ''' </summary>
    Private Sub PrevControl()
        If Not Active Then Exit Sub
        If ActiveControl Is Nothing Then FirstControl() : Exit Sub
        Dim Start As Integer = Controls.IndexOf(ActiveControl) 'Index des Active Controls (zum Vergleich mit Loop-Ende)
        'Wenn es nicht mehr als ein Control gibt, dann brauchts nicht weitersuchen
        If Controls.Count <= 1 Then Exit Sub
        Dim Index As Integer = Start
        Dim Ctrl As clsControl
        Do
            Index -= 1
            'Am Ende angekommen -> vorne weitermachen
            If Index < 0 Then Index = Controls.Count - 1
            'Wenn index==Start dann sind wir wieder beim Anfang
            If Index = Start Then Exit Do
            Ctrl = DirectCast(Controls(Index), clsControl)
            If Ctrl.CanFocus Then
                Ctrl.SetFocus()
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Same walk as PrevControl going forwards. Example: with 3 controls and the active one at 2,
    ''' it checks 0 and 1, then stops at 2 when neither can take focus.
    ''' </summary>
    Private Sub NextControl()
        If Not Active Then Exit Sub
        If ActiveControl Is Nothing Then FirstControl() : Exit Sub
        Dim Start As Integer = Controls.IndexOf(ActiveControl) 'Index des Active Controls (zum Vergleich mit Loop-Ende)
        'Wenn es nicht mehr als ein Control gibt, dann brauchts nicht weitersuchen
        If Controls.Count <= 1 Then Exit Sub
        Dim Index As Integer = Start
        Dim Ctrl As clsControl
        Do
            Index += 1
            'Am Ende angekommen -> vorne weitermachen
            If Index >= Controls.Count Then Index = 0
            'Wenn index==Start dann sind wir wieder beim Anfang
            If Index = Start Then Exit Do
            Ctrl = DirectCast(Controls(Index), clsControl)
            'auslassen wenn nicht enabled
            If Ctrl.CanFocus Then
                Ctrl.SetFocus()
                Exit Do
            End If

        Loop
    End Sub
    ''' <summary>
    ''' Returns False rather than failing when the reader is inactive or has no menu.
    ''' </summary>
    Public Function MenuOpened() As Boolean
        If Not Active Then Return False
        If MyMenu Is Nothing Then Return False
        Return MyMenu.IsOpened
    End Function

    ''' <summary>
    ''' Opens the menu only when it is closed, so a repeated call does nothing.
    ''' </summary>
    Public Sub OpenMenu()
        If Not Active Or MyMenu Is Nothing Then Exit Sub
        If MyMenu.IsOpened Then Exit Sub
        MyMenu.open()
    End Sub
    Public Sub JumpToMenuItem(ByVal MenuItem As MenuItem)
        If Not Active Then Exit Sub
        MyMenu.SelectMenuItem(MenuItem)
    End Sub

    ''' <summary>
    ''' Toggles the menu open or closed. Returns False only when ActiveForm is Nothing, and True
    ''' after any toggle.
    ''' </summary>
    Friend Function SwitchMenu() As Boolean
        SwitchMenu = False
        If ActiveForm Is Nothing Then Exit Function


        If MyMenu.IsOpened Then
            MyMenu.close()
        Else
            MyMenu.open()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Registers obj in this reader's StringObjects, then fills its public String fields from the
    ''' localization file.
    ''' </summary>
    Public Sub LocalizeStrings(ByVal obj As Object, ByVal XmlFileName As String, Optional ByVal section As String = "")
        LocalizeStrings_Shared(obj, XmlFileName, section, Me)
    End Sub
    ''' <summary>
    ''' Without a FormReader the record goes to the shared SharedStringObjects list. Each record
    ''' holds obj, file and section, which SaveLocalizedStrings later uses to write the values back.
    ''' </summary>
    Friend Shared Sub LocalizeStrings_Shared(ByVal obj As Object, ByVal XmlFileName As String, ByVal section As String, Optional ByVal FormReaderObj As FormReader = Nothing)
        If section = "" Then
            section = obj.GetType.Name
        End If
        If FormReaderObj Is Nothing Then
            SharedStringObjects.Add(New clsStringObject(obj, XmlFileName, section))
        Else
            FormReaderObj.StringObjects.Add(New clsStringObject(obj, XmlFileName, section))
        End If

        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(XmlFileName)

        ' GetFields() with no binding flags returns only public fields, so private strings are
        ' never localized.
        Dim FI As System.Reflection.FieldInfo() = obj.GetType.GetFields()
        Dim LocalFI As System.Reflection.FieldInfo
        Dim Name As String
        Dim StrVal As String
        Dim StrArVal() As String
        Dim Text As String
        Dim i As Integer
        Dim TypeName As String
        For Each LocalFI In FI
            TypeName = LocalFI.FieldType.Name
            If TypeName = "String" Then
                Name = LocalFI.Name
                Text = CType(LocalFI.GetValue(obj), String)
                ' The field's current text is passed as the fallback, so a key that is missing
                ' from the file keeps the value written in code.
                StrVal = xCfg.GetOrInitString(section, Name, Text)
                LocalFI.SetValue(obj, StrVal)
            ElseIf TypeName = "String[]" Then
                Name = LocalFI.Name
                StrArVal = CType(LocalFI.GetValue(obj), String())
                ' Array elements get keys of the form Name_index. Example: a field Items with
                ' three elements uses Items_0, Items_1 and Items_2.
                For i = 0 To StrArVal.GetUpperBound(0)
                    StrArVal(i) = xCfg.GetOrInitString(section, Name & "_" & i.ToString, StrArVal(i))
                Next
                ' The elements were replaced inside the same array, so this sets back the same
                ' reference.
                LocalFI.SetValue(obj, StrArVal)
            End If
        Next
        ' The localization file is written to disk only in localization editing mode; otherwise
        ' changes stay in memory.
        If Config.EditLocalize Then xCfg.SaveConfigInfo()
    End Sub
    ''' <summary>
    ''' Reverses LocalizeStrings_Shared: writes the object's current public String and String()
    ''' fields to the recorded section, using the same Name and Name_index keys.
    ''' </summary>
    Friend Shared Sub SaveLocalizedStrings(ByVal o As clsStringObject)
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(o.XmlFileName)


        Dim FI As System.Reflection.FieldInfo() = o.obj.GetType.GetFields()
        Dim LocalFI As System.Reflection.FieldInfo
        Dim Name As String
        Dim StrVal As String
        Dim StrArVal() As String
        Dim Text As String
        Dim i As Integer
        Dim TypeName As String
        For Each LocalFI In FI
            TypeName = LocalFI.FieldType.Name
            If TypeName = "String" Then
                Name = LocalFI.Name
                Text = CType(LocalFI.GetValue(o.obj), String)
                xCfg.WriteConfigInfo(o.section, Name, Text)
            ElseIf TypeName = "String[]" Then
                Name = LocalFI.Name
                StrArVal = CType(LocalFI.GetValue(o.obj), String())
                For i = 0 To StrArVal.GetUpperBound(0)
                    xCfg.WriteConfigInfo(o.section, Name & "_" & i.ToString, StrArVal(i))
                Next
            End If
        Next
        If Config.EditLocalize Then xCfg.SaveConfigInfo()
    End Sub

    ''' <summary>
    ''' Saves the public String, Int32 and Boolean fields of obj to the user settings file. Fields
    ''' of any other type are ignored.
    ''' </summary>
    Public Shared Sub WriteUserData(ByVal obj As Object, ByVal XmlFileName As String, Optional ByVal section As String = "")
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(XmlFileName)
        Dim FI As System.Reflection.FieldInfo
        Dim FieldName As String
        Dim TypeName As String
        Dim StrVal As String
        Dim ByValue As Integer
        Dim BoolVal As Boolean
        If section = "" Then
            section = obj.GetType.Name
        End If

        For Each FI In obj.GetType.GetFields()
            FieldName = FI.Name
            TypeName = FI.FieldType.Name
            If TypeName = "String" Then
                StrVal = CType(FI.GetValue(obj), String)
                ' A key is written only when the value read back, with the field value as
                ' fallback, differs from the field. The file is saved afterwards in every case.
                If xCfg.GetOrInitString(section, FieldName, StrVal) <> StrVal Then
                    xCfg.WriteConfigInfo(section, FieldName, StrVal)
                End If
            ElseIf TypeName = "Int32" OrElse TypeName = "Integer" Then
                ByValue = CType(FI.GetValue(obj), Integer)
                If xCfg.GetOrInitInt32(section, FieldName, ByValue) <> ByValue Then
                    xCfg.WriteConfigInfo(section, FieldName, ByValue.ToString)
                End If
            ElseIf TypeName = "Boolean" Then
                BoolVal = CType(FI.GetValue(obj), Boolean)
                If xCfg.GetOrInitBool(section, FieldName, BoolVal) <> BoolVal Then
                    xCfg.WriteConfigInfoBool(section, FieldName, BoolVal)
                End If
            End If
        Next
        xCfg.SaveConfigInfo()
    End Sub
    ''' <summary>
    ''' Loads obj's public fields from the per-user settings file; the shared core routine below
    ''' does the work.
    ''' </summary>
    Public Shared Sub ReadUserData(ByVal obj As Object, ByVal XmlFileName As String, Optional ByVal section As String = "")
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(XmlFileName)
        ReadXMLData(obj, xCfg, section)
    End Sub

    ''' <summary>
    ''' Single-key form: writes one string value and saves the user file at once.
    ''' </summary>
    Public Shared Sub WriteUserData(ByVal XmlFileName As String, ByVal section As String, ByVal key As String, ByVal value As String)
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(XmlFileName)
        xCfg.WriteConfigInfo(section, key, value)
        xCfg.SaveConfigInfo()
    End Sub
    ''' <summary>
    ''' Returns defaultvalue when the key is not found.
    ''' </summary>
    Public Shared Function ReadUserData(ByVal XmlFileName As String, ByVal section As String, ByVal key As String, ByVal defaultvalue As String) As String
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(XmlFileName)
        Return xCfg.GetConfigInfoStr(section, key, defaultvalue)
    End Function


    ''' <summary>
    ''' Removes the keys of obj's String, Int32 and Boolean fields. Returns True if at least one
    ''' removal succeeded, and saves the file either way.
    ''' </summary>
    Public Shared Function RemoveUserData(ByVal obj As Object, ByVal XmlFileName As String, Optional ByVal section As String = "") As Boolean
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(XmlFileName)
        Dim FI As System.Reflection.FieldInfo
        Dim FieldName As String
        Dim TypeName As String
        Dim Result As Boolean = False
        If section = "" Then
            section = obj.GetType.Name
        End If

        For Each FI In obj.GetType.GetFields()
            FieldName = FI.Name
            TypeName = FI.FieldType.Name

            If TypeName = "String" OrElse TypeName = "Int32" OrElse TypeName = "Integer" OrElse TypeName = "Boolean" Then
                If xCfg.RemoveConfigInfo(section, FieldName) Then Result = True
            End If
        Next
        xCfg.SaveConfigInfo()
        Return Result
    End Function
    ''' <summary>
    ''' Drops a whole section and reports whether RemoveSection succeeded; the file is saved
    ''' regardless.
    ''' </summary>
    Public Shared Function RemoveUserDataSection(ByVal XmlFileName As String, ByVal section As String) As Boolean
        Dim Result As Boolean = False
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetUserXmlFile(XmlFileName)
        Result = xCfg.RemoveSection(section)
        xCfg.SaveConfigInfo()
        Return Result
    End Function

    ''' <summary>
    ''' Same as ReadUserData but opens the XML file by its full name through GetXmlFile instead of
    ''' the user settings location.
    ''' </summary>
    Friend Shared Sub ReadXMLData(ByVal obj As Object, ByVal XmlFileFullName As String, Optional ByVal section As String = "")
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetXmlFile(XmlFileFullName)
        ReadXMLData(obj, xCfg, section)
    End Sub
    ''' <summary>
    ''' Each field's current value is passed as the default, so missing keys leave fields unchanged,
    ''' and SetValue is called only when the value really differs.
    ''' </summary>
    Private Shared Sub ReadXMLData(ByVal obj As Object, ByVal XmlFile As clsXMLCfgFile, ByVal section As String)
        If section = "" Then
            section = obj.GetType.Name
        End If
        Dim FI As System.Reflection.FieldInfo
        Dim FieldName As String
        Dim TypeName As String
        Dim Curval As String
        Dim NewVal As String
        Dim BCurval As Boolean
        Dim ByCurValue As Integer
        Dim ByNewValue As Integer
        Dim BoNewValue As Boolean

        For Each FI In obj.GetType.GetFields()
            FieldName = FI.Name
            TypeName = FI.FieldType.Name
            If TypeName = "String" Then
                Curval = CType(FI.GetValue(obj), String)
                NewVal = XmlFile.GetConfigInfoStr(section, FieldName, Curval)
                If Curval <> NewVal Then FI.SetValue(obj, NewVal)
            ElseIf TypeName = "Int32" OrElse TypeName = "Integer" Then
                ByCurValue = CType(FI.GetValue(obj), Integer)
                Curval = ByCurValue.ToString
                NewVal = XmlFile.GetConfigInfoStr(section, FieldName, Curval)
                ' Text that Convert.ToInt32 cannot parse becomes 0. Example: a stored "abc" turns
                ' a field holding 5 into 0 instead of keeping 5.
                Try
                    ByNewValue = Convert.ToInt32(NewVal)
                Catch ex As Exception
                    ByNewValue = 0
                End Try
                If ByCurValue <> ByNewValue Then FI.SetValue(obj, ByNewValue)
            ElseIf TypeName = "Boolean" Then
                BCurval = CType(FI.GetValue(obj), Boolean)
                If BCurval Then
                    Curval = "true"
                Else
                    Curval = "false"
                End If
                NewVal = XmlFile.GetConfigInfoStr(section, FieldName, Curval)
                ' Only the exact text "true" gives True; any other stored text, such as "1", gives
                ' False.
                BoNewValue = NewVal = "true"
                If BCurval <> BoNewValue Then FI.SetValue(obj, BoNewValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Localizes the form caption, its menus and every wrapped control. Menu keys go to the section
    ''' Section_Menu and control keys to Section_Controls, where Section is SectionName or the
    ''' form's type name.
    ''' </summary>
    Public Sub LocalizeControls(ByVal XmlFileName As String, Optional ByVal SectionName As String = Nothing)
        Dim Ctrl As clsControl

        Dim MyControlName As String
        Dim MyLabel As System.Windows.Forms.Control
        Dim aMenuItem As MenuItem
        Dim MySection As String
        Dim TypeName As String

        Dim MyButtonText As String = ""
        Dim xCfg As clsXMLCfgFile = clsXMLCfgFile.GetLocalizeXmlFile(XmlFileName)

        If SectionName Is Nothing Then
            MySection = pF.GetType.Name
        Else
            MySection = SectionName
        End If
        aMenuItem = AppManager.GetMenuItem(pF)
        If aMenuItem IsNot Nothing Then

            ' The application menu item registered for this form is localized separately, with the
            ' ProntoMenu location list.
            LocalizeProntoMenu(aMenuItem, xCfg, MySection & "_" & "Menu", "ProntoMenu", Globals.ProntoMenu.GetLocMenuList)
        End If

        If pF.Menu IsNot Nothing AndAlso pF.Menu.MenuItems.Count > 0 Then
            ' LocMenuList is rebuilt on each call, and only the form's first top-level menu item
            ' is passed down.
            LocMenuList = New ArrayList

            LocalizeMenu(pF.Menu.MenuItems(0), xCfg, MySection & "_" & "Menu", "", LocMenuList)
        End If

        If SectionName Is Nothing Then
            MySection = pF.GetType.Name & "_Controls"
        Else
            MySection = SectionName & "_Controls"
        End If
        pF.Text = xCfg.GetOrInitString(MySection, "Caption", pF.Text)
        MyLabel = Nothing
        For Each Ctrl In Controls
            TypeName = Ctrl.GetType.Name
            'Ein Label kommt immer vor, bevor das dazuzuhörige Control kommt
            'MyLabel steht für das vorherige Label
            If MyLabel IsNot Nothing AndAlso _
                 (Not TypeName = "clsTextBoxControl" And _
                 Not TypeName = "clsListBoxControl" And _
                 Not TypeName = "clsFileListBoxControl") Then
                ' A pending label that is not followed by a text box or list box is localized on
                ' its own under its control name. A rich text wrapper is not in this exclusion
                ' list, so a label before one is also localized on its own.
                MyControlName = GetControlName(pF, MyLabel)
                MyLabel.Text = xCfg.GetOrInitString(MySection, MyControlName, MyLabel.Text)
                MyLabel = Nothing
            End If


            If TypeName = "clsLabelControl" Then
                MyLabel = Ctrl.C
            ElseIf TypeName = "clsButtonControl" Then
                Dim MyButton As Button = CType(Ctrl.C, Button)
                ' LocData is cleared so that the check after the Select Case can tell whether a
                ' per-control entry was created.
                Ctrl.LocData = Nothing
                ' The first matching Case wins. A text that already equals a standard button text
                ' is kept. An English keyword is replaced by the standard text; for example
                ' "Cancel" lowers to "cancel" and takes Strings.Buttons.Cancel. Any other caption
                ' gets its own key in the file.
                Select Case MyButton.Text.ToLower
                    Case Strings.Buttons.OK.ToLower, Strings.Buttons.Cancel.ToLower, Strings.Buttons.Yes.ToLower, Strings.Buttons.No.ToLower, Strings.Buttons.YesAll.ToLower, Strings.Buttons.Save.ToLower
                        MyButtonText = MyButton.Text
                    Case "ok"
                        MyButtonText = Strings.Buttons.OK
                    Case "cancel"
                        MyButtonText = Strings.Buttons.Cancel
                    Case "yes"
                        MyButtonText = Strings.Buttons.Yes
                    Case "no"
                        MyButtonText = Strings.Buttons.No
                    Case "yesall"
                        MyButtonText = Strings.Buttons.YesAll
                    Case "save"
                        MyButtonText = Strings.Buttons.Save
                    Case Else
                        MyControlName = GetControlName(pF, MyButton)
                        Ctrl.LocData = New clsLocData(Ctrl, xCfg, MySection, MyControlName, MyButton.Text)
                End Select
                ' Standard buttons get a LocData built from the text alone, so they use no
                ' per-form key.
                If Ctrl.LocData Is Nothing Then Ctrl.LocData = New clsLocData(MyButtonText)
                Ctrl.UpdateLocalisation()
            ElseIf TypeName = "clsCheckBoxControl" Then
                MyControlName = GetControlName(pF, Ctrl.C)
                Ctrl.LocData = New clsLocData(Ctrl, xCfg, MySection, MyControlName, Ctrl.C.Text)
                Ctrl.UpdateLocalisation()
            ElseIf TypeName = "clsTextBoxControl" Then
                Dim MyText As String = ""
                Dim TextBoxCtrl As clsTextBoxControl = CType(Ctrl, clsTextBoxControl)

                MyControlName = GetControlName(pF, Ctrl.C)
                ' The preceding label becomes the text box's AssociatedLabel, and its text is the
                ' default for the text box's own entry, so the label is not given a key of its
                ' own.
                TextBoxCtrl.AssociatedLabel = MyLabel
                If Not MyLabel Is Nothing Then
                    MyText = MyLabel.Text
                    MyLabel = Nothing
                End If

                Ctrl.LocData = New clsLocData(Ctrl, xCfg, MySection, MyControlName, MyText)
                Ctrl.UpdateLocalisation()
            ElseIf TypeName = "clsRichTextBoxControl" Then

            ElseIf TypeName = "clsListBoxControl" OrElse TypeName = "clsFileListBoxControl" Then
                ' File list wrappers are handled through the clsListBoxControl type in this
                ' branch.
                Dim ListBoxCtrl As clsListBoxControl = CType(Ctrl, clsListBoxControl)
                Dim MyText As String = ""
                MyControlName = GetControlName(pF, Ctrl.C)
                ListBoxCtrl.AssociatedLabel = MyLabel
                If Not MyLabel Is Nothing Then
                    MyText = MyLabel.Text
                    MyLabel = Nothing
                End If
                ' Holen der stringitems für die remarks
                Dim MyListBox As ListBox = CType(Ctrl.C, ListBox)
                Dim ItemsStr As String = ""
                ' Only plain list boxes add their items as a remark. Example: a label "Colour"
                ' with items Red and Green gives the default "Colour{rem}Red|Green". One
                ' non-string item clears the whole item text.
                If CType(Ctrl, Object).GetType.Name = "clsListBoxControl" Then
                    For Each lbi As Object In MyListBox.Items
                        If TypeOf lbi Is String Then
                            If ItemsStr <> "" Then ItemsStr &= "|"
                            ItemsStr &= CType(lbi, String)
                        Else
                            ItemsStr = "" : Exit For
                        End If
                    Next
                    If ItemsStr <> "" Then MyText &= "{rem}" & ItemsStr
                End If

                Ctrl.LocData = New clsLocData(Ctrl, xCfg, MySection, MyControlName, MyText)
                ' Pseudo-Itemscount bestimmen:
                Dim pseudocount As Boolean = Not (ItemsStr = "")
                ' When the stored remark holds a different number of items than the list now has,
                ' it is replaced with the current items. Example: a stored "Red|Green" against 3
                ' items gives 2 ≠ 3, so the remark is reset.
                If pseudocount And Not (Ctrl.LocData.remark.Split("|"c).GetLength(0) = MyListBox.Items.Count) Then
                    Ctrl.LocData.remark = ItemsStr
                End If

                Ctrl.UpdateLocalisation()
            ElseIf TypeName = "clsIPCControl" Then
                MyControlName = GetControlName(pF, Ctrl.C)
                ' IPC wrappers have no default text, so their entry starts empty.
                Ctrl.LocData = New clsLocData(Ctrl, xCfg, MySection, MyControlName, "")
                Ctrl.UpdateLocalisation()
            End If
        Next
        ' A label that is the last item in the list has no following control, so it is localized
        ' here on its own.
        If MyLabel IsNot Nothing Then
            MyControlName = GetControlName(pF, MyLabel)
            MyLabel.Text = xCfg.GetOrInitString(MySection, MyControlName, MyLabel.Text)
        End If

        If Config.EditLocalize Then xCfg.SaveConfigInfo()
    End Sub


#Region "Menu"


#End Region
End Class
