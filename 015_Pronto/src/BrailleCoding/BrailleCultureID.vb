Imports System.Globalization

Namespace BrailleCoding

    ''' <summary>
    ''' This class defines a combination of LCID and Braille Code.
    ''' Its main purpose is to distinguish not only different LCIDs but also the various
    ''' braille grades (ascii code pages) used with each LCID.
    ''' </summary>
    Public Class BrailleCultureID
        Implements IComparable

        ''' <summary>
        ''' Used as the default secondary language. CompareTo treats an LCID equal to this value as
        ''' matching any LCID.
        ''' </summary>
        Public Shared InvariantCulture As Integer = 127

        Private _LCID As Integer
        Private _SecondaryLanguage As Integer
        Private _Code As enBrailleCodes

        Public ReadOnly Property LCID() As Integer
            Get
                Return _LCID
            End Get
        End Property

        Public ReadOnly Property SecondaryLanguage() As Integer
            Get
                Return _SecondaryLanguage
            End Get
        End Property

        Public ReadOnly Property Code() As enBrailleCodes
            Get
                Return _Code
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="lcid">the id of the culture/country</param>
        ''' <param name="Code">the type of Braille encoding</param>
        Public Sub New(ByVal lcid As Integer, ByVal Code As enBrailleCodes)
            _LCID = lcid
            _Code = Code
            _SecondaryLanguage = InvariantCulture
            ' This must run after the fields are set, because it reads Code and LCID and may
            ' overwrite LCID and the secondary language.
            neutralizeIfUnicode()
        End Sub

        ''' <summary>
        ''' Constructor with secondary language specified
        ''' </summary>
        ''' <param name="lcid">the id of the primary culture/language</param>
        ''' <param name="Code">the type of Braille encoding</param>
        ''' <param name="SecLanguage">the lanquage used for the contracting rules.</param>
        Public Sub New(ByVal lcid As Integer, ByVal Code As enBrailleCodes, ByVal SecLanguage As Integer)
            _LCID = lcid
            _Code = Code
            _SecondaryLanguage = SecLanguage
            neutralizeIfUnicode()

        End Sub

        ''' <summary>
        ''' Constuctor
        ''' </summary>
        ''' <param name="cultureName">Name of primary culture/language. e.g. "en", "en-US", etc. </param>
        ''' <param name="Code">the type of Braille encoding</param>
        ''' <param name="secCultureName">Name of secondary culture</param>
        Public Sub New(ByVal cultureName As String, ByVal Code As enBrailleCodes, Optional ByVal secCultureName As String = Nothing)
            ' CultureInfo throws for an unknown culture name, so the constructor fails with it.
            Dim ci As New CultureInfo(cultureName)
            _LCID = ci.LCID
            _Code = Code
            If secCultureName Is Nothing Then
                ' Same value as InvariantCulture.
                _SecondaryLanguage = 127
            Else
                Dim sci As New CultureInfo(secCultureName)
                _SecondaryLanguage = sci.LCID
            End If
            neutralizeIfUnicode()
        End Sub

        ''' <summary>
        ''' copy constructor
        ''' </summary>
        ''' <param name="BrlCuID">object to copy.</param>
        Public Sub New(ByVal BrlCuID As BrailleCultureID)
            _LCID = BrlCuID.LCID
            _SecondaryLanguage = BrlCuID._SecondaryLanguage
            _Code = BrlCuID.Code
            neutralizeIfUnicode()
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            If TypeOf obj Is BrailleCultureID Then
                Dim a As BrailleCultureID = obj
                ' Equality follows CompareTo, so an invariant LCID is equal to IDs with any LCID.
                Return (CompareTo(a) = 0)
            Else
                Return False
            End If
        End Function

        Public Function IsInvariantCulture() As Boolean
            Return (LCID = InvariantCulture)
        End Function

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

            If TypeOf obj Is BrailleCultureID Then

                Dim a As BrailleCultureID = obj
                Dim c As Integer

                'Invariant culture is compatible with everything
                If (LCID <> InvariantCulture) And (a.LCID <> InvariantCulture) Then
                    c = LCID.CompareTo(a.LCID)
                    If c <> 0 Then Return c
                End If
                'Identical cultures (or at least one was invariant)
                c = _SecondaryLanguage.CompareTo(a._SecondaryLanguage)

                If c <> 0 Then
                    'Same primary, different secondary culture.
                    Return c
                Else
                    'Same cultures. now compare the grades.
                    Return (Code.CompareTo(a.Code))
                End If
            Else
                ' Nothing also ends up here, since TypeOf Nothing is never a BrailleCultureID.
                Throw New ArgumentException("Object is not a BrailleCultureID")
            End If
        End Function

        Public Shared Operator =(ByVal h1 As BrailleCultureID, ByVal h2 As BrailleCultureID) As Boolean
            ' h1 must not be Nothing. An h2 of Nothing raises the ArgumentException from
            ' CompareTo.
            Return h1.CompareTo(h2) = 0
        End Operator

        Public Shared Operator <>(ByVal h1 As BrailleCultureID, ByVal h2 As BrailleCultureID) As Boolean
            Return h1.CompareTo(h2) <> 0
        End Operator

        ''' <summary>
        ''' Create a true physical copy of this object
        ''' </summary>
        Public Function clone() As BrailleCultureID
            Dim result As BrailleCultureID
            ' This goes through the constructor, so a Unicode ID is neutralized again and its
            ' secondary language reset to 127.
            Dim tmp As New BrailleCultureID(LCID, Code, _SecondaryLanguage)
            result = tmp
            Return result
        End Function

        ''' <summary>
        ''' Generate a BrailleCultureID with same LCID but a print (=unicode) grade
        ''' </summary>
        Public Function PrintVersion() As BrailleCultureID
            ' The secondary language is not carried over. The LCID is reduced to its neutral
            ' culture.
            Return New BrailleCultureID(LCID, enBrailleCodes.unicode)
        End Function

        ''' <summary>
        ''' to keep things unique: nuetralize Unicode LCIDs (no specific country)
        ''' </summary>
        Private Sub neutralizeIfUnicode()
            ' Print IDs keep only the neutral language and the invariant secondary, so IDs
            ' differing only in country or secondary language compare equal. An LCID unknown to
            ' CultureInfo throws here and fails the constructor.
            If Code = enBrailleCodes.unicode Then
                Dim c As New CultureInfo(LCID)
                Dim neuCulture As CultureInfo
                If c.IsNeutralCulture Then
                    neuCulture = c
                Else
                    neuCulture = c.Parent
                End If
                _LCID = neuCulture.LCID
                _SecondaryLanguage = 127
            End If
        End Sub

        Public Overrides Function ToString() As String
            Dim defaultBrlID As BrailleCodeObject
            ' The name comes from the default braille code registered for this ID. "Unknown" is
            ' returned when none is found.
            defaultBrlID = BrailleServices.FindSpecificDefault(enBraillePurposes.forAnything, enTranslationDirection.dontCare, Me)
            If defaultBrlID Is Nothing Then
                Return "Unknown"
            Else
                Return defaultBrlID.CultureName
            End If
        End Function

        ''' <summary>
        ''' the two-letter code of the major language
        ''' </summary>
        Public ReadOnly Property TwoLetterISOLanguageName() As String
            Get
                ' Any failure to build the culture yields "" instead of an exception.
                Try
                    Dim c As New CultureInfo(LCID)
                    Return c.TwoLetterISOLanguageName
                Catch ex As Exception
                    'should not happen, but it happened. it's bad if due to such an edge case a crash occurs..
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' the name of the major language
        ''' </summary>
        Public ReadOnly Property MajorLanguageName() As String
            Get
                Try
                    Dim c As New CultureInfo(LCID)
                    Dim mc As CultureInfo
                    If c.IsNeutralCulture Then
                        mc = c
                    Else
                        mc = c.Parent
                    End If
                    Return mc.NativeName
                Catch ex As Exception
                    'should not happen, but it happened. it's bad if due to such an edge case a crash occurs..
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' the expected context of this object (braille vs print)
        ''' </summary>
        Public Function Context() As enContext
            ' Every code other than unicode is treated as braille.
            If Code = enBrailleCodes.unicode Then
                Return enContext.print
            Else
                Return enContext.braille
            End If
        End Function

    End Class

End Namespace
