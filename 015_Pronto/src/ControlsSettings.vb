' Builds the braille and speech presentation templates for each kind of control: buttons, title
' buttons, checkboxes, text boxes, list boxes, file and folder list entries, and menu items. init
' creates one Presentation per control, giving the placeholders it may and must use. It then calls
' Localize with built-in default templates. Localize lets the localization file and then the user
' file refine those defaults into the Presentation's current UserSettings. UserSettings turns its
' stored strings into templates or item lists through SelectAndSortItems, and PlaceholderNames
' converts between internal "_NAME_" tokens and display forms such as "<content>".
Imports ProntoLib.Interpol
Imports ProntoLib
Imports Pronto.StandardDialogs
Friend Class ControlsSettings

    ''' <summary>
    ''' Localize reads this file for every section. The user file below has the same name but is
    ''' read separately through ReadUserData, after localization.
    ''' </summary>
    Friend Shared XML_LocFile As String = "controls.xml"
    Friend Shared XML_UserFile As String = "controls.xml"


    ''' <summary>
    ''' Each field stays Nothing until init has run. There is one Presentation per control kind,
    ''' found in the XML files by its section name.
    ''' </summary>
    Friend Shared BT_Settings As Presentation
    Friend Shared BTTitle_Settings As Presentation
    Friend Shared CB_Settings As Presentation
    Friend Shared TB_Settings As Presentation
    Friend Shared TBReadonly_Settings As Presentation
    Friend Shared LB_Settings As Presentation
    Friend Shared FLB_File_Settings As Presentation
    Friend Shared FLB_Folder_Settings As Presentation
    Friend Shared Menu_Settings As Presentation

    Friend Shared Sub init()
        ' done is set only on the last line, so a failure partway leaves it False and a later call
        ' rebuilds every field from the start. Once it is set, repeat calls return at once.
        Static done As Boolean = False
        If done Then Return

        Dim curbrl As String
        Dim curbrlshort As String
        Dim curlong As String
        Dim curshort As String

        ' This separator is placed before each segment of the default templates. For example, the
        ' button braille template is "CB", sp, accelerator, " ", sp, label, which makes three
        ' segments.
        Dim sp As String = "|s"

        'button
        BT_Settings = New Presentation("Button", _
                         "_LABEL_,_ACCELERATOR_", _
                         "_LABEL_,_ACCELERATOR_", _
                         "_LABEL_", _
                         "_LABEL_")

        ' The button gets no short forms: Localize receives "" for short speech, and BrlShort
        ' keeps its default "".
        curbrl = "CB" & sp & Placeholder._ACCELERATOR_ & " " & sp & Placeholder._LABEL_
        curlong = "button " & sp & Placeholder._LABEL_ & ". " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        BT_Settings.Localize(curbrl, curlong, "")

        'title button
        BTTitle_Settings = New Presentation("TitleButton", _
                         "_LABEL_", _
                         "_LABEL_", _
                         "_LABEL_", _
                         "_LABEL_")

        curbrl = Placeholder._LABEL_
        curlong = Placeholder._LABEL_
        BTTitle_Settings.Localize(curbrl, curlong, "")

        'checkbox
        CB_Settings = New Presentation("CheckBox", _
                               "_LABEL_,_STATUS_,_ACCELERATOR_", _
                               "_LABEL_,_STATUS_,_ACCELERATOR_", _
                                "_STATUS_", "_STATUS_")


        ' The checkbox's short speech default is only the status placeholder, which matches its
        ' mandatory speech list "_STATUS_".
        curbrl = "CHK" & sp & Placeholder._STATUS_ & " " & sp & Placeholder._ACCELERATOR_ & " " & sp & Placeholder._LABEL_
        curlong = Placeholder._LABEL_ & ". " & sp & "checkbox " & sp & Placeholder._STATUS_ & ". " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        CB_Settings.Localize(curbrl, curlong, Placeholder._STATUS_)

        'textbox
        TB_Settings = New Presentation("TextBox", _
                               "_LABEL_,_ACCELERATOR_", _
                               "_CONTENT_,_LABEL_,_ACCELERATOR_", _
                               "", "_CONTENT_")


        ' Text box braille has no mandatory placeholders ("" in the constructor), while speech
        ' must keep _CONTENT_. Only the speech allowed list includes _CONTENT_.
        curbrl = "EB" & sp & Placeholder._ACCELERATOR_ & " " & sp & Placeholder._LABEL_
        curlong = Placeholder._CONTENT_ & ". " & sp & Placeholder._LABEL_ & ". " & sp & "textbox. " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        TB_Settings.Localize(curbrl, curlong, "")


        'textbox readonly
        TBReadonly_Settings = New Presentation("TextBoxReadonly", _
                               "_LABEL_,_ACCELERATOR_", _
                               "_CONTENT_,_LABEL_,_ACCELERATOR_", _
                               "", "_CONTENT_")

        curbrl = "EB" & sp & Placeholder._ACCELERATOR_ & " " & sp & Placeholder._LABEL_
        ' This differs from the text box speech template only in the segment between label and
        ' accelerator. The braille default is identical.
        curlong = Placeholder._CONTENT_ & ". " & sp & Placeholder._LABEL_ & ". " & sp & " . " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        TBReadonly_Settings.Localize(curbrl, curlong, "")


        'listbox
        LB_Settings = New Presentation("ListBox", _
                             "_CONTENT_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_", _
                             "_CONTENT_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_", _
                             "_CONTENT_", _
                             "_CONTENT_")


        curbrl = "LI" & sp & Placeholder._CONTENT_ & " " & sp & "<" & Placeholder._LABEL_ & "> " & sp & Placeholder._ACCELERATOR_
        curlong = Placeholder._CONTENT_ & " . " & sp & "list " & sp & Placeholder._LABEL_ & ". " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        ' The list box is the only control here besides the file list entries that passes a
        ' braille short default, and here both short forms are just the content placeholder.
        LB_Settings.Localize(curbrl, curlong, Placeholder._CONTENT_, Placeholder._CONTENT_)


        'filelistbox (file)
        FLB_File_Settings = New Presentation("FileListBox_File", _
                             "_CONTENT_,_SIZE_,_DATE_,_PATH_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_,_ELEMENTTYPE_", _
                             "_CONTENT_,_STATUS_,_SIZE_,_DATE_,_PATH_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_,_ELEMENTTYPE_", _
                             "_CONTENT_", _
                             "_CONTENT_")


        ' The braille short form is the full braille template. Speech allows _STATUS_ and braille
        ' does not, so status appears only in curlong and curshort.
        curbrl = "LI" & sp & Placeholder._ELEMENTTYPE_ & " " & sp & "" & sp & Placeholder._CONTENT_ & " " & sp & Placeholder._SIZE_ & " " & sp & Placeholder._DATE_ & " " & sp & "path:" & Placeholder._PATH_ & " " & sp & "<" & Placeholder._LABEL_ & "> " & sp & Placeholder._ACCELERATOR_
        curbrlshort = curbrl
        curlong = " " & sp & Placeholder._ELEMENTTYPE_ & " " & sp & "file " & sp & Placeholder._CONTENT_ & " " & sp & Placeholder._STATUS_ & ". " & sp & Placeholder._SIZE_ & ". " & sp & "last edited: " & Placeholder._DATE_ & " . " & sp & Placeholder._LABEL_ & ". " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        curshort = "file " & sp & Placeholder._CONTENT_ & " " & sp & Placeholder._STATUS_ & ". " & sp & Placeholder._SIZE_ & ". " & sp & "last edited: " & Placeholder._DATE_
        FLB_File_Settings.Localize(curbrl, curlong, curshort, curbrlshort)


        'filelistbox (folder)
        FLB_Folder_Settings = New Presentation("FileListBox_Folder", _
                             "_CONTENT_,_SIZE_,_DATE_,_PATH_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_,_ELEMENTTYPE_", _
                             "_CONTENT_,_STATUS_,_SIZE_,_DATE_,_PATH_,_LABEL_,_ACCELERATOR_,_ELEMENTINDEX_,_ELEMENTCOUNT_,_ELEMENTTYPE_", _
                             "_CONTENT_", _
                             "_CONTENT_")


        ' The folder braille template differs from the file one by its "+" segment and leaves out
        ' size and path.
        curbrl = "LI" & sp & Placeholder._ELEMENTTYPE_ & sp & "+" & sp & Placeholder._CONTENT_ & " " & sp & Placeholder._DATE_ & " " & sp & "<" & Placeholder._LABEL_ & "> " & sp & Placeholder._ACCELERATOR_
        curbrlshort = curbrl
        curlong = " " & sp & "," & Placeholder._ELEMENTTYPE_ & " " & sp & "folder " & sp & Placeholder._CONTENT_ & " " & sp & Placeholder._STATUS_ & ". " & sp & "last edited: " & Placeholder._DATE_ & " . " & sp & Placeholder._LABEL_ & ". " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        curshort = "folder " & sp & Placeholder._CONTENT_ & " " & sp & Placeholder._STATUS_ & ". " & sp & "last edited: " & Placeholder._DATE_
        FLB_Folder_Settings.Localize(curbrl, curlong, curshort, curbrlshort)


        'menuitem 
        Menu_Settings = New Presentation("MenuItem", _
                               "_LABEL_,_MENUNAME_,_ACCELERATOR_,_STATUS_,_SHORTCUT_,_ELEMENTINDEX_,_ELEMENTCOUNT_", _
                               "_LABEL_,_MENUNAME_,_ACCELERATOR_,_STATUS_,_SHORTCUT_,_ELEMENTINDEX_,_ELEMENTCOUNT_", _
                               "_LABEL_", "_LABEL_")


        ' Menu templates place status and shortcut. _MENUNAME_, _ELEMENTINDEX_ and _ELEMENTCOUNT_
        ' are allowed but appear in neither default.
        curbrl = "MI" & sp & Placeholder._ACCELERATOR_ & " " & sp & Placeholder._LABEL_ & " " & sp & Placeholder._STATUS_ & " " & sp & Placeholder._SHORTCUT_
        curlong = Placeholder._LABEL_ & ". " & sp & Placeholder._STATUS_ & ". " & sp & Placeholder._SHORTCUT_ & ". " & sp & Strings.General.Sp_Accelerator & " " & Placeholder._ACCELERATOR_
        Menu_Settings.Localize(curbrl, curlong, "")

        done = True

    End Sub

    ''' <summary>
    ''' Pairs one control section's placeholder rules with its default templates and its active
    ''' UserSettings. The rules are allowed and mandatory names, kept separately for braille and
    ''' speech as comma-separated internal names.
    ''' </summary>
    Friend Class Presentation
        Friend SectionName As String
        Friend Sp_Allowed, Brl_Allowed As String
        Friend Sp_Mandatory, Brl_Mandatory As String

        ''' <summary>
        ''' These hold what was passed to Localize, possibly replaced from the localization file
        ''' before being copied into current.
        ''' </summary>
        Public Brl_Default, BrlShort_Default, SpLong_Default, SpShort_Default As String

        ''' <summary>
        ''' Created in the constructor, so it is never Nothing, but its strings stay Nothing until
        ''' Localize runs.
        ''' </summary>
        Friend current As UserSettings

        ''' <summary>
        ''' Holds the active templates for one section. The template properties return the converted
        ''' string. The item functions return lists checked against the parent's allowed names:
        ''' braille lists use Brl_Allowed, and speech lists use Sp_Allowed.
        ''' </summary>
        Friend Class UserSettings
            Public Braille, Braille_Short, Sp_Long, Sp_Short As String
            Private MyParent As Presentation

            Public ReadOnly Property Braille_Template As String
                Get
                    Return SelectAndSortItems.ConvertDataToTemplate(Braille)
                End Get
            End Property

            Public ReadOnly Property Braille_Short_Template As String
                Get
                    Return SelectAndSortItems.ConvertDataToTemplate(Braille_Short)
                End Get
            End Property

            Public ReadOnly Property Sp_Long_Template As String
                Get
                    Return SelectAndSortItems.ConvertDataToTemplate(Sp_Long)
                End Get
            End Property


            Public ReadOnly Property Sp_Short_Template As String
                Get
                    Return SelectAndSortItems.ConvertDataToTemplate(Sp_Short)
                End Get
            End Property

            ''' <summary>
            ''' The short braille list is checked against the braille allowed names, as the full
            ''' braille list is.
            ''' </summary>
            Friend Function Braille_Short_Items() As List(Of SelectAndSortItems.PresentationItem)
                Return SelectAndSortItems.ConvertData(Braille_Short, MyParent.Brl_Allowed)
            End Function

            Friend Function BrailleItems() As List(Of SelectAndSortItems.PresentationItem)
                Return SelectAndSortItems.ConvertData(Braille, MyParent.Brl_Allowed)
            End Function

            Friend Function Speech_Long_Items() As List(Of SelectAndSortItems.PresentationItem)
                Return SelectAndSortItems.ConvertData(Sp_Long, MyParent.Sp_Allowed)
            End Function

            Friend Function Speech_Short_Items() As List(Of SelectAndSortItems.PresentationItem)
                Return SelectAndSortItems.ConvertData(Sp_Short, MyParent.Sp_Allowed)
            End Function

            Public Sub New(ByVal Parent As Presentation)
                Me.MyParent = Parent
            End Sub
        End Class

        Friend Sub New(ByVal SectionName As String, ByVal Brl_Allowed As String, ByVal Sp_Allowed As String, ByVal Brl_Mandatory As String, ByVal Sp_Mandatory As String)
            Me.SectionName = SectionName
            Me.Brl_Allowed = Brl_Allowed
            Me.Sp_Allowed = Sp_Allowed
            Me.Brl_Mandatory = Brl_Mandatory
            Me.Sp_Mandatory = Sp_Mandatory

            Me.current = New UserSettings(Me)
        End Sub


        ''' <summary>
        ''' The order matters: defaults are stored, localization runs, the defaults are copied into
        ''' current, and user data is read into current last, so user choices override localized
        ''' defaults. BrlShort defaults to "" for controls without a short braille form.
        ''' </summary>
        Friend Sub Localize(ByVal Brl As String, ByVal SpLong As String, ByVal SpShort As String, Optional ByVal BrlShort As String = "")
            Brl_Default = Brl
            SpLong_Default = SpLong
            SpShort_Default = SpShort
            BrlShort_Default = BrlShort

            ' Receives the whole Presentation and runs before the copy below, so any defaults it
            ' sets are what current starts from.
            FormReader.LocalizeStrings_Shared(Me, XML_LocFile, SectionName, Nothing)

            current.Braille = Brl_Default
            current.Sp_Long = SpLong_Default
            current.Sp_Short = SpShort_Default
            current.Braille_Short = BrlShort_Default

            ' Reads into current, not into the defaults, so after this returns the *_Default
            ' fields still hold the values from before the user data.
            FormReader.ReadUserData(Me.current, XML_UserFile, SectionName)
        End Sub

    End Class


    ''' <summary>
    ''' Holds the display forms of the placeholders. The fields are public and writable, and both
    ''' conversions read their current values.
    ''' </summary>
    Friend Class PlaceholderNames


        Public Shared _CONTENT_ As String = "<content>"
        Public Shared _LABEL_ As String = "<label>"
        Public Shared _ACCELERATOR_ As String = "<accelerator>"
        Public Shared _STATUS_ As String = "<status>"
        Public Shared _SHORTCUT_ As String = "<shortcut>"
        Public Shared _MENUNAME_ As String = "<menuname>"
        Public Shared _PATH_ As String = "<path>"
        Public Shared _SIZE_ As String = "<size>"
        Public Shared _DATE_ As String = "<date>"
        Public Shared _CODEINDICATOR_ As String = "<codeindicator>"
        Public Shared _ELEMENTCOUNT_ As String = "<count>"
        Public Shared _ELEMENTINDEX_ As String = "<index>"
        Public Shared _ELEMENTTYPE_ As String = "<type>"


        ''' <summary>
        ''' Replaces each internal token with its display form. For example,
        ''' "_ELEMENTINDEX_/_ELEMENTCOUNT_" becomes "&lt;index&gt;/&lt;count&gt;". Tokens not
        ''' handled here, such as _AUX1_, pass through unchanged.
        ''' </summary>
        Public Shared Function ToLocalizedNames(ByVal str As String) As String
            str = str.Replace("_CONTENT_", _CONTENT_)
            str = str.Replace("_LABEL_", _LABEL_)
            str = str.Replace("_ACCELERATOR_", _ACCELERATOR_)
            str = str.Replace("_STATUS_", _STATUS_)
            str = str.Replace("_SHORTCUT_", _SHORTCUT_)
            str = str.Replace("_MENUNAME_", _MENUNAME_)
            str = str.Replace("_PATH_", _PATH_)
            str = str.Replace("_SIZE_", _SIZE_)
            str = str.Replace("_DATE_", _DATE_)
            str = str.Replace("_CODEINDICATOR_", _CODEINDICATOR_)
            str = str.Replace("_ELEMENTCOUNT_", _ELEMENTCOUNT_)
            str = str.Replace("_ELEMENTINDEX_", _ELEMENTINDEX_)
            str = str.Replace("_ELEMENTTYPE_", _ELEMENTTYPE_)

            Return str
        End Function

        ''' <summary>
        ''' Does the inverse for the same thirteen names, so "&lt;index&gt;/&lt;count&gt;" goes back
        ''' to "_ELEMENTINDEX_/_ELEMENTCOUNT_".
        ''' </summary>
        Public Shared Function ToInternalNames(ByVal str As String) As String
            str = str.Replace(_CONTENT_, "_CONTENT_")
            str = str.Replace(_LABEL_, "_LABEL_")
            str = str.Replace(_ACCELERATOR_, "_ACCELERATOR_")
            str = str.Replace(_STATUS_, "_STATUS_")
            str = str.Replace(_SHORTCUT_, "_SHORTCUT_")
            str = str.Replace(_MENUNAME_, "_MENUNAME_")
            str = str.Replace(_PATH_, "_PATH_")
            str = str.Replace(_SIZE_, "_SIZE_")
            str = str.Replace(_DATE_, "_DATE_")
            str = str.Replace(_CODEINDICATOR_, "_CODEINDICATOR_")
            str = str.Replace(_ELEMENTCOUNT_, "_ELEMENTCOUNT_")
            str = str.Replace(_ELEMENTINDEX_, "_ELEMENTINDEX_")
            str = str.Replace(_ELEMENTTYPE_, "_ELEMENTTYPE_")

            Return str
        End Function

        ''' <summary>
        ''' Returns sixteen names: the thirteen converted above plus _AUX1_ to _AUX3_, which neither
        ''' conversion maps. The list is split on commas only and contains no spaces.
        ''' </summary>
        Public Shared Function GetNames() As String()
            Return "_CONTENT_,_LABEL_,_ACCELERATOR_,_STATUS_,_SHORTCUT_,_MENUNAME_,_PATH_,_SIZE_,_DATE_,_CODEINDICATOR_,_ELEMENTCOUNT_,_ELEMENTINDEX_,_ELEMENTTYPE_,_AUX1_,_AUX2_,_AUX3_".Split(","c)
        End Function

    End Class
End Class
