' Lists Short command IDs that match the MsgID type used by IPComm. The values run from 0
' (BringToFront) to 28 (SetCharFormat) in declaration order, so inserting or reordering members
' changes IDs that both sides must agree on.
#Region "Options"

Option Explicit On
Option Strict On

#End Region

#Region "Namespaces"

#End Region

Namespace Applications

Partial Class RichEd

    Public Enum enMsgID As Short
        BringToFront
        CreateRichWindow
        DestroyRichWindow
        SetSel
        GetSel
        GetTextLength
        ClearSelText
        CutSelText
        CopySelText
        Paste
        ReplaceSelText
        Find
        SaveFile
        SaveFileEx
        ReadFile
        ReadFileEx
        SetLimitText
        FindWordStart
        FindSentenceStart
        GetSelText
        Init
        Terminate
        GetInstanceCount
        LineLength
        FirstCharInLine
        LineFromChar
        GetFreeRamKB
        GetCharFormat
        SetCharFormat
    End Enum

End Class

End Namespace
