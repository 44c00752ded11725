Namespace BrailleCoding

    ''' <summary>
    ''' Represents a string that is in one of several contexts: character input, braille input, or print text.
    ''' </summary>
    Public Class BrailleString
        Implements IComparable

        ''' <summary>
        ''' The piece of text, including any control characters.
        ''' </summary>
        Public content As String

        ''' <summary>
        ''' Code and culture in which this string is encoded.
        ''' </summary>
        Public BrlCuID As BrailleCultureID

        ''' <summary>
        ''' The context (print or braille) the string is encoded in.
        ''' </summary>
        Public ReadOnly Property Context() As enContext
            Get
                ' A string with no culture ID, such as one from the parameterless constructor,
                ' counts as print text.
                If BrlCuID Is Nothing Then
                    Return enContext.print
                Else
                    Return BrlCuID.Context
                End If
            End Get
        End Property

        ''' <summary>
        ''' The LCID code of the string's culture
        ''' </summary>
        Public ReadOnly Property LCID() As Integer
            Get
                Return BrlCuID.LCID
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal content As String, ByVal BrlCuID As BrailleCultureID)
            Me.content = content
            ' BrlCuID must not be Nothing here. The string keeps its own copy, so it never shares
            ' an ID instance with the caller.
            Me.BrlCuID = BrlCuID.clone
        End Sub

        ''' <summary>
        ''' Constructor alternative
        ''' </summary>
        Public Sub New(ByVal content As String, ByVal LCID As Integer)
            Me.content = content
            ' A Unicode code makes this print text. The culture ID constructor also reduces a
            ' specific LCID to its neutral parent, e.g. "en-US" to "en".
            Me.BrlCuID = New BrailleCultureID(LCID, enBrailleCodes.unicode)
        End Sub

        ''' <summary>
        ''' Constructor alternative 2
        ''' </summary>
        Public Sub New()
            content = Nothing
            BrlCuID = Nothing
        End Sub

        ''' <summary>
        ''' create a true physical copy of this object
        ''' </summary>
        Public Function clone() As BrailleString
            If BrlCuID Is Nothing Then
                Dim plain As New BrailleString()
                plain.content = content
                Return plain
            End If
            Dim tmp As New BrailleString(content, BrlCuID.clone)
            Return tmp
        End Function

        ''' <summary>
        ''' Implicit type conversion to string type
        ''' </summary>
        Public Shared Widening Operator CType(ByVal bs As BrailleString) As String
            ' Nothing converts to Nothing instead of throwing.
            If bs Is Nothing Then Return Nothing
            Return bs.content
        End Operator

        ''' <summary>
        ''' type conversion to string
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Braille content is decontracted for reading. If decontraction does not end in print
            ' context, "" is returned rather than raw braille cells.
            Select Case Me.Context
                Case enContext.braille
                    Dim temp As BrailleString
                    temp = BrailleServices.Decontract(enBraillePurposes.forReading, content, BrlCuID)
                    Select Case temp.Context
                        Case enContext.print
                            Return temp.content
                        Case Else
                            Return ""
                    End Select
                Case Else
                    '   print text or character input
                    Return content
            End Select
        End Function

        ''' <summary>
        ''' Compare two objects based on their ToString() result..
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            ' Ordering uses the displayed text, so braille strings sort by their decontracted
            ' reading form, not their stored cells.
            Return Me.ToString().CompareTo(obj.ToString)
        End Function

        ''' <summary>
        ''' Checks if two strings are equal. Before comparing them their contexts are made
        ''' invariant. s1 and s2 are equal iff their invariant contexts' ToString() return
        ''' equal strings.
        ''' </summary>
        Public Shared Operator =(ByVal bs1 As BrailleString, ByVal bs2 As BrailleString) As Boolean
            Dim tb2, tb1 As String
            If bs1 Is Nothing OrElse bs2 Is Nothing Then Return bs1 Is bs2
            tb1 = bs1.content
            tb2 = bs2.content
            ' Matching culture IDs compare raw content. Otherwise both sides are compared through
            ' ToString. An invariant LCID matches any LCID in BrailleCultureID, so such pairs
            ' still compare raw content.
            If bs1.BrlCuID <> bs2.BrlCuID Then
                tb1 = bs1.ToString
                tb2 = bs2.ToString
            End If
            Return (tb1 = tb2)
        End Operator

        ''' <summary>
        ''' Checks if two strings are different.
        ''' </summary>
        Public Shared Operator <>(ByVal bs1 As BrailleString, ByVal bs2 As BrailleString) As Boolean
            Return Not (bs1 = bs2)
        End Operator

    End Class

End Namespace
