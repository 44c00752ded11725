' Keeps in-memory lists of braille code objects and of named reading/writing code pairs, searched
' linearly by identity, name, culture and translation direction. Each list persists itself through
' a nested listBackup class. That class builds or parses its public listString and passes itself
' to FormReader's user-data calls in "BrailleCodes.xml". Code lists use their own name as the
' storage key, and favourites use "Favourites". BrailleCodeDefaults changes adding so that a new
' code replaces the entry already held for its language, while BRFlcidList keeps culture IDs
' passed through CultureTools.NeutralCulture.
Imports System.Globalization

Namespace BrailleCoding
    ''' <summary>
    ''' An ordered list of codes; the name given to the constructor is returned by ToString and
    ''' becomes the key under which Backup and Restore store the list.
    ''' </summary>
    Public Class BrailleCodeList
        Implements IEnumerable
        ''' <summary>
        ''' Protected so that BrailleCodeDefaults can remove entries directly before calling the
        ''' base Add.
        ''' </summary>
        Protected tList As List(Of BrailleCodeObject)

        Dim name As String
        Sub New(ByVal name As String)
            Me.name = name
            tList = New List(Of BrailleCodeObject)
        End Sub
        Public Overrides Function ToString() As String
            Return name
        End Function

        ''' <summary>
        ''' Rejects Nothing and any instance already held, compared by reference rather than by
        ''' value, and returns True only when the object was appended. Being Overridable, calls from
        ''' AddRange and RestoreList reach the BrailleCodeDefaults rule on such instances.
        ''' </summary>
        Public Overridable Function Add(ByVal newT As BrailleCodeObject) As Boolean
            If newT Is Nothing Then Return False
            For Each t As BrailleCodeObject In tList
                If t Is newT Then Return False
            Next
            tList.Add(newT)
            Return True
        End Function

		''' <summary>
		''' Per-item results are discarded, so rejected duplicates pass silently.
		''' </summary>
		Public Sub AddRange(ByVal l As List(Of BrailleCodeObject))
			For Each brailleCode As BrailleCodeObject In l
				Add(brailleCode)
			Next
		End Sub

		Public Sub Sort()
			' Uses the default comparer, so List.Sort throws InvalidOperationException unless
			' BrailleCodeObject supplies a comparison.
			tList.Sort()
		End Sub

        ''' <summary>
        ''' Returns the first entry in list order whose culture ID matches and whose abilities suit
        ''' the direction: back needs CanDecontract, forwards needs CanContract, dontCare takes any.
        ''' A matching entry that lacks the ability is skipped and the search goes on; Nothing if
        ''' none qualifies.
        ''' </summary>
        Public Function FindSpecific(ByVal BrlCuID As BrailleCultureID, ByVal direction As enTranslationDirection) As BrailleCodeObject
            ' find the first suitable entry
            For Each bc As BrailleCodeObject In tList
                If bc.BrlCuID = BrlCuID Then
                    If direction = enTranslationDirection.back And bc.CanDecontract Then Return bc
                    If direction = enTranslationDirection.forwards And bc.CanContract Then Return bc
                    If direction = enTranslationDirection.dontCare Then Return bc
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same reference test as Add, so an equal but distinct object is not a member.
        ''' </summary>
        Public Function IsMember(ByVal tmatch As BrailleCodeObject) As Boolean
            For Each t As BrailleCodeObject In tList
                If t Is tmatch Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' This is the lookup RestoreList uses to turn stored translator names back into objects.
        ''' </summary>
        Public Function FindByName(ByVal name As String) As BrailleCodeObject
            For Each t As BrailleCodeObject In tList
                If t.TranslatorName = name Then Return t
            Next
            Return Nothing
        End Function

        Public Function FindByCodeName(ByVal name As String) As BrailleCodeObject
            For Each t As BrailleCodeObject In tList
                If t.BrailleCodeName = name Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps the LCID to its two-letter language, e.g. 1031 gives "de", then returns the first
        ''' entry of that language suiting the direction with the same rules as FindSpecific. If
        ''' CultureInfo rejects the LCID, the exception is swallowed here rather than propagated.
        ''' </summary>
        Public Function FindSuitableCode(ByVal LCID As Integer, ByVal direction As enTranslationDirection) As BrailleCodeObject
            Dim neutralLanguage As String
            Try
                Dim CI As New CultureInfo(LCID)
                neutralLanguage = CI.TwoLetterISOLanguageName
            Catch ex As Exception
                neutralLanguage = ""
            End Try
            Dim invariant As BrailleCodeObject = Nothing
			For Each bc As BrailleCodeObject In tList
				' Invariant entries are never returned early; the last one met is remembered and
				' returned only if no language entry qualifies, and Nothing is returned when there
				' is neither.
				If bc.IsInvariantCulture Then
					invariant = bc
				ElseIf bc.TwoLetterISOLanguageName = neutralLanguage Then
					' find the first suitable first entry
					If direction = enTranslationDirection.back And bc.CanDecontract Then Return bc
					If direction = enTranslationDirection.forwards And bc.CanContract Then Return bc
					If direction = enTranslationDirection.dontCare Then Return bc
				End If
			Next
			Return invariant
		End Function
		''' <summary>
		''' Same search without a direction: the first entry of the language wins regardless of
		''' CanContract or CanDecontract.
		''' </summary>
		Public Function FindSuitableCode(ByVal twoLetterLangName As String) As BrailleCodeObject
			Dim invariant As BrailleCodeObject = Nothing
			For Each bc As BrailleCodeObject In tList
				If bc.IsInvariantCulture Then
					invariant = bc
				ElseIf bc.TwoLetterISOLanguageName = twoLetterLangName Then
					Return bc
				End If
			Next
			Return invariant
		End Function
        Public Function Count() As Integer
            Return tList.Count
        End Function
        ''' <summary>
        ''' Adds the stored codes to whatever the list already holds without clearing it; Add drops
        ''' those already present.
        ''' </summary>
        Public Sub Restore()
            Dim backup As New listBackup
            backup.RestoreList(Me)
        End Sub
        Public Sub Backup()
            Dim backup As New listBackup
            backup.BackupList(Me)
        End Sub
        ''' <summary>
        ''' Binds the internal list itself as data source; with no code requested, the first item is
        ''' selected if there is one.
        ''' </summary>
        Public Sub FillListBox(ByRef lb As Pronto.Controls.ListBox, ByVal selectedBrailleCode As BrailleCodeObject)
            lb.DataSource = tList
            If selectedBrailleCode Is Nothing Then
                If lb.Items.Count > 0 Then lb.SelectedIndex = 0
            Else
                lb.SelectedItem = selectedBrailleCode
            End If
        End Sub
        ''' <summary>
        ''' Enumerates the underlying list, so changing the list inside a For Each over it throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return tList.GetEnumerator
        End Function

        ''' <summary>
        ''' RestoreList parses listString after ReadUserData, so that call is expected to fill it,
        ''' and BackupList sets it before WriteUserData.
        ''' </summary>
        Friend Class listBackup
            Public listString As String

            Friend Sub RestoreList(ByVal list As BrailleCodeList)
                ' reads the stored translator names and adds the matching braille codes to the list passed
                listString = ""
                FormReader.ReadUserData(Me, "BrailleCodes.xml", list.ToString)
                ' The trailing separator written by BackupList yields an empty last element, e.g.
                ' "A;B;" gives "A", "B" and an empty string, which the next test skips.
                Dim sa = listString.Split(";".ToCharArray)
                For Each t As String In sa
                    If t <> "" Then
                        ' Names are resolved against the global set of all codes; a name no longer
                        ' found there is dropped without notice.
                        Dim i As BrailleCodeObject = BrailleServices.AllBrailleCodes.FindByName(t.Trim)
                        If i IsNot Nothing Then list.Add(i)
                    End If
                Next
            End Sub

            Friend Sub BackupList(ByVal list As BrailleCodeList)
                ' serialises the translator names of the list passed into the class member listString,
                ' which is then written to the user data
                listString = ""
                For Each t As BrailleCodeObject In list
                    listString &= t.TranslatorName.content & ";"
                Next
                ' The key is the list's constructor name, so two lists created with the same name
                ' share one stored entry.
                FormReader.WriteUserData(Me, "BrailleCodes.xml", list.ToString)
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' A list holding a preferred code per language, tagged with a suitability type fixed at
    ''' construction.
    ''' </summary>
    Public Class BrailleCodeDefaults
        Inherits BrailleCodeList
        Dim _suitabilityType As BrailleCodeObject.enSuitabilities

        Public ReadOnly Property SuitabilityType() As BrailleCodeObject.enSuitabilities
            Get
                Return _suitabilityType
            End Get
        End Property

        Public Sub New(ByVal name As String, ByVal type As BrailleCodeObject.enSuitabilities)
            MyBase.New(name)
            _suitabilityType = type
        End Sub

        ''' <summary>
        ''' Removes the first entry of the given language, or returns False if that entry is already
        ''' newPref, then appends through MyBase.Add so the override is not re-entered. Exit For is
        ''' required because removing from the list while its For Each continues would throw.
        ''' </summary>
        Public Overloads Function Add(ByVal twoLetterLang As String, ByVal newPref As BrailleCodeObject) As Boolean
            ' first purge the list
            For Each b As BrailleCodeObject In tList
                If b.TwoLetterISOLanguageName = twoLetterLang Then
                    If b Is newPref Then Return False ' if nothing changed, return false
                    tList.Remove(b)
                    Exit For
                End If
            Next
            ' then add the new entry
            MyBase.Add(newPref)
            Return True
        End Function
        ''' <summary>
        ''' Routes every plain Add, including those from AddRange and RestoreList, through the
        ''' language-keyed overload using the object's own language.
        ''' </summary>
        Public Overrides Function Add(ByVal newT As BrailleCodeObject) As Boolean
            If newT Is Nothing Then
                Return False
            Else
                Return Add(newT.TwoLetterISOLanguageName, newT)
            End If
        End Function

    End Class

    ''' <summary>
    ''' A named pair of reading and writing codes; its fields are public and RestoreList sets them
    ''' one by one.
    ''' </summary>
    Public Class FavouritesItem
        Public name As String
        ''' <summary>
        ''' The culture ID of the name text, used by NameAsBrailleString.
        ''' </summary>
        Public nameLang As Integer
        Public readingBrailleCode As BrailleCodeObject
        Public writingBrailleCode As BrailleCodeObject
        Public Sub New(ByVal name As String, ByVal nameLang As Integer, ByVal readingBrailleCode As BrailleCodeObject, ByVal writingBrailleCode As BrailleCodeObject)
            Me.name = name
            Me.nameLang = nameLang
            Me.readingBrailleCode = readingBrailleCode
            Me.writingBrailleCode = writingBrailleCode
        End Sub
        ''' <summary>
        ''' Used by RestoreList, so a stored line whose language field is empty keeps the device
        ''' language.
        ''' </summary>
        Public Sub New()
            Me.nameLang = Config.DeviceLanguage
        End Sub

        ''' <summary>
        ''' Wraps the name as a BrailleString whose culture ID pairs nameLang with the unicode code.
        ''' </summary>
        Function NameAsBrailleString() As BrailleString
            Return New BrailleString(name, New BrailleCultureID(nameLang, enBrailleCodes.unicode))
        End Function

        Public Overrides Function ToString() As String
            Return name
        End Function

        Friend Function GetCsv() As String
            ' The codes are written through their ToString, but RestoreList looks them up by
            ' translator name, so the round trip holds only while those match. A name containing
            ' a line break splits into the wrong fields.
            Dim retVal As String = String.Format(("{0};{1};{2};{3}" & vbCrLf), name, nameLang, readingBrailleCode, writingBrailleCode)
            Return retVal
        End Function
    End Class

    Public Class FavouritesList
        Implements IEnumerable
        Protected fList As List(Of FavouritesItem)
        Sub New()
            fList = New List(Of FavouritesItem)
        End Sub

        ''' <summary>
        ''' Neither overload checks for duplicates, so several favourites may share a name;
        ''' FindByName and Remove then act on the first one only.
        ''' </summary>
        Public Function Add(ByVal name As String, ByVal langName As Integer, ByVal readingBrailleCode As BrailleCodeObject, ByVal writingBrailleCode As BrailleCodeObject) As FavouritesItem
            Dim newLogHead As New FavouritesItem(name, langName, readingBrailleCode, writingBrailleCode)
            fList.Add(newLogHead)
            Return newLogHead
        End Function

        Public Function Add(ByVal fav As FavouritesItem) As FavouritesItem
            fList.Add(fav)
            Return fav
        End Function

        Public Function Remove(ByVal name As String) As Boolean
            Dim f As FavouritesItem = FindByName(name)
            If f Is Nothing Then
                Return False
            Else
                Return fList.Remove(f)
            End If
        End Function

        Public Sub Clear()
            fList.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return fList.Count
            End Get
        End Property

        Public Function Contains(ByVal f As FavouritesItem) As Boolean
            Return fList.Contains(f)
        End Function
        Public Function FindByName(ByVal name As String) As FavouritesItem
            For Each f As FavouritesItem In fList
                If f.name = name Then Return f
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Matches both codes by reference. A missing writing code is replaced by the general
        ''' writing default for the reading code's LCID, so a favourite stored with that default is
        ''' found from the reading code alone.
        ''' </summary>
        Public Function FindByCodes(ByVal readingBrailleCode As BrailleCodeObject, ByVal writingBrailleCode As BrailleCodeObject, ByVal condition As enBrailleContext) As FavouritesItem
            If readingBrailleCode Is Nothing Then Return Nothing
            If writingBrailleCode Is Nothing Then
                writingBrailleCode = BrailleServices.FindGeneralDefault(enBraillePurposes.forWriting, readingBrailleCode.LCID, Nothing, condition, enTranslationDirection.dontCare)
            End If
            For Each f As FavouritesItem In fList
                If f.readingBrailleCode Is readingBrailleCode AndAlso f.writingBrailleCode Is writingBrailleCode Then Return f
            Next
            Return Nothing
        End Function

        Public Sub Restore()
            Dim backup = New listBackup()
            backup.RestoreList(Me)
        End Sub

        Public Sub Backup()
            Dim backup = New listBackup()
            backup.BackupList(Me)
        End Sub

        ''' <summary>
        ''' Selects the first favourite only when the list is non-empty and none was requested;
        ''' otherwise selectedFav is assigned as the selected item, which is Nothing when the list
        ''' is empty.
        ''' </summary>
        Public Sub FillListBox(ByRef listbox As Pronto.Controls.ListBox, ByVal selectedFav As FavouritesItem)
            listbox.DataSource = fList
            If listbox.Items.Count > 0 And selectedFav Is Nothing Then
                listbox.SelectedIndex = 0
            Else
                listbox.SelectedItem = selectedFav
            End If
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return fList.GetEnumerator
        End Function

        Friend Class listBackup
            Public listString As String

            Friend Sub RestoreList(ByVal list As FavouritesList)
                ' this gets called by the restore function,
                ' it reads the stored favourite lines and adds the items to the list passed.
                ' Preset is set to FALSE only the very first time a valid favourite is found
                Dim preset As Boolean = True
                listString = ""
                FormReader.ReadUserData(Me, "BrailleCodes.xml", "Favourites")
                ' Splitting on CR and LF as separate characters leaves an empty string between
                ' them, e.g. "A;1031;X;Y" + vbCrLf + "B;…" gives "A;1031;X;Y", an empty string,
                ' "B;…"; empty strings are skipped below.
                Dim sa = listString.Split(vbCrLf.ToCharArray)
                For Each fstring As String In sa
                    ' A fresh item is made even for empty strings; having no name, it fails the
                    ' check further down.
                    Dim FavItem As New FavouritesItem
                    If fstring <> "" Then
                        Dim i As Integer = 0
                        Dim varString As String
                        Dim parts As String() = fstring.Split(";".ToCharArray)
                        ' Names may contain semicolons, so every field except the last three is
                        ' joined back into the name, e.g. "Me;too;1031;X;Y" becomes "Me;too",
                        ' "1031", "X", "Y".
                        If parts.Length > 4 Then parts = New String() {String.Join(";", parts, 0, parts.Length - 3), parts(parts.Length - 3), parts(parts.Length - 2), parts(parts.Length - 1)}
                        For Each varString In parts
                            ' An empty field keeps the item's default, but i still advances so
                            ' later fields keep their positions.
                            If varString <> "" Then
                                Select Case i
                                    Case 0 : FavItem.name = varString
                                    ' Int32.Parse throws on a non-numeric field and nothing here
                                    ' catches it, ending the restore partway.
                                    Case 1 : FavItem.nameLang = System.Int32.Parse(varString)
                                    Case 2 : FavItem.readingBrailleCode = BrailleServices.AllBrailleCodes.FindByName(varString)
                                    Case 3 : FavItem.writingBrailleCode = BrailleServices.AllBrailleCodes.FindByName(varString)
                                End Select
                            End If
                            i += 1
                        Next
                    End If

                    ' An item is kept only when its name and both codes resolved, so one unknown
                    ' translator name drops the whole favourite.
                    If FavItem.name IsNot Nothing AndAlso FavItem.readingBrailleCode IsNot Nothing AndAlso FavItem.writingBrailleCode IsNot Nothing Then
                        ' The list is cleared only once a complete favourite has been read, so
                        ' stored data yielding none leaves the current entries in place.
                        If preset Then ' if we have a substantial favourite and this is the first time this fn is called ...
                            list.Clear() ' ... then clear the filter-list before (re-)adding entries
                            preset = False ' and clear preset, so that it is not called more than once
                        End If
                        list.Add(FavItem)
                    End If
                Next
            End Sub

            Friend Sub BackupList(ByVal list As FavouritesList)
                ' serialises all favourite items in the list passed into the class member listString,
                ' which is then written to the user data
                listString = ""
                For Each item As FavouritesItem In list
                    listString &= item.GetCsv
                Next
                FormReader.WriteUserData(Me, "BrailleCodes.xml", "Favourites")
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' Both Add and Contains pass the ID through CultureTools.NeutralCulture first, so they compare
    ''' converted values; Add keeps each converted value once and enumeration yields converted
    ''' values.
    ''' </summary>
    Public Class BRFlcidList
        Implements IEnumerable
        Protected list As List(Of Integer)

        Public Sub New()
            list = New List(Of Integer)
        End Sub
        Public Sub Add(ByVal lcid As Integer)
            lcid = CultureTools.NeutralCulture(lcid)
            If Not list.Contains(lcid) Then list.Add(lcid)
        End Sub
        Public Function Contains(ByVal lcid As Integer) As Boolean
            lcid = CultureTools.NeutralCulture(lcid)
            Return list.Contains(lcid)
        End Function
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return list.GetEnumerator
        End Function
    End Class

    ''' <summary>
    ''' Holds the given position, with page starting at -1 while line and column start at 0.
    ''' </summary>
    Public Class brfCursorDetails
        Public position As Integer
        Public page As Integer
        Public line As Integer
        Public column As Integer
        Public Sub New(ByRef cursorPosition As Integer)
            position = cursorPosition
            page = -1
        End Sub
    End Class
End Namespace
