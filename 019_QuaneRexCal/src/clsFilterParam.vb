''' <summary>
''' Its public fields are what FormReader saves and loads, and ShowAll True overrides every other
''' field in ShowThisApp.
''' </summary>
Public Class clsFilterParam
    '  This class can be hooked up to the FormReader, so that it's properties are
    '  automatically saved to, and loaded from XML.

    Public ShowAll As Boolean
    Public ShowNonRecurring As Boolean
    Public ShowRecurring As Boolean
    Public ShowFirstRecurringOnly As Boolean
    Public ShowPrivate As Boolean
    Public ShowNonPrivate As Boolean
    Public ShowContinuations As Boolean
    Public ShowSpecifiedCategoriesOnly As Boolean
    Public ShownCategories As String
    Public HideSpecifiedCategories As Boolean
    Public HiddenCategories As String
    Private MyXMLFile As String
    Private MySection As String

    Friend Shared Function DefaultFilter() As clsFilterParam
        Dim f As New clsFilterParam

        Return f
    End Function
    ''' <summary>
    ''' Same as the default except that ShowAll is off, so the recurrence, privacy and category
    ''' flags take effect.
    ''' </summary>
    Friend Shared Function AlarmFilter() As clsFilterParam
        Dim f As New clsFilterParam
        f.ShowAll = False
        f.ShowContinuations = False

        Return f
    End Function

    Friend Sub New()
        ShowAll = True
        ShowNonRecurring = True
        ShowRecurring = True
        ShowFirstRecurringOnly = False
        ShowPrivate = True
        ShowNonPrivate = True
        ShowContinuations = True
        ShowSpecifiedCategoriesOnly = False
        ShownCategories = ""
        HideSpecifiedCategories = False
        HiddenCategories = ""
    End Sub
    ''' <summary>
    ''' An empty XMLFile turns SaveToXML and ReadFromXML into no-ops.
    ''' </summary>
    Friend Sub New(ByVal XMLFile As String, ByVal XMLSection As String)
        ShowAll = True
        ShowNonRecurring = True
        ShowRecurring = True
        ShowFirstRecurringOnly = False
        ShowPrivate = True
        ShowNonPrivate = True
        ShowContinuations = True
        ShowSpecifiedCategoriesOnly = False
        ShownCategories = ""
        HideSpecifiedCategories = False
        HiddenCategories = ""

        MyXMLFile = XMLFile
        MySection = XMLSection
    End Sub

    Friend Sub SaveToXML()
        If MyXMLFile = "" Then Exit Sub

        Pronto.FormReader.WriteUserData(Me, MyXMLFile, MySection)
    End Sub
    Friend Sub ReadFromXML()
        If MyXMLFile = "" Then Exit Sub

        Pronto.FormReader.ReadUserData(Me, MyXMLFile, MySection)
    End Sub

    ''' <summary>
    ''' Any state with ShowNonPrivate False gives 2, including both flags False.
    ''' </summary>
    Friend Function SensitivityStatus() As Integer
        'Returns one of the following:
        '0 - both, private and non-private
        '1 - only non-private
        '2 - only private

        If ShowPrivate And ShowNonPrivate Then
            SensitivityStatus = 0
        ElseIf ShowNonPrivate Then
            SensitivityStatus = 1
        Else
            SensitivityStatus = 2
        End If
    End Function
    ''' <summary>
    ''' Values other than 0, 1 and 2 leave both flags unchanged.
    ''' </summary>
    Friend Sub SetSensitivityStat(ByVal SensitivityStatus As Integer)
        '0 - both, private and non-private
        '1 - only non-private
        '2 - only private
        Select Case SensitivityStatus
            Case 0
                ShowPrivate = True
                ShowNonPrivate = True
            Case 1
                ShowPrivate = False
                ShowNonPrivate = True
            Case 2
                ShowPrivate = True
                ShowNonPrivate = False
        End Select
    End Sub
    ''' <summary>
    ''' The order matters: ShowFirstRecurringOnly only counts when ShowNonRecurring is False, so
    ''' ShowNonRecurring True with ShowRecurring False gives 1 whatever ShowFirstRecurringOnly says.
    ''' </summary>
    Friend Function RecurrenceStatus() As Integer
        'Returns one of the following:
        '0 - both, recurring and non-recurring
        '1 - only non-recurring
        '2 - only recurring
        '3 - first recurring instance only
        If ShowRecurring And ShowNonRecurring Then
            RecurrenceStatus = 0
        ElseIf ShowNonRecurring Then
            RecurrenceStatus = 1
        ElseIf ShowFirstRecurringOnly Then
            RecurrenceStatus = 3
        Else
            RecurrenceStatus = 2
        End If
    End Function
    ''' <summary>
    ''' Values other than 0 to 3 leave all three flags unchanged.
    ''' </summary>
    Friend Sub SetRecurrenceStat(ByVal RecurrenceStat As Integer)
        '0 - both, recurring and non-recurring
        '1 - only non-recurring
        '2 - only recurring
        '3 - first recurring instance only
        Select Case RecurrenceStat
            Case 0
                ShowNonRecurring = True
                ShowRecurring = True
                ShowFirstRecurringOnly = False
            Case 1
                ShowNonRecurring = True
                ShowRecurring = False
                ShowFirstRecurringOnly = False
            Case 2
                ShowNonRecurring = False
                ShowRecurring = True
                ShowFirstRecurringOnly = False
            Case 3
                ShowNonRecurring = False
                ShowRecurring = True
                ShowFirstRecurringOnly = True
        End Select
    End Sub
    ''' <summary>
    ''' Both lists split on comma or semicolon, and items are compared trimmed and lower-cased, so
    ''' "Work; Home" and "home,Travel" match on "home".
    ''' </summary>
    Private Function CategoriesMatch(ByVal cat1 As String, ByVal cat2 As String) As Boolean
        'returns true if one or more of the categories in cat1 are present in cat2
        If cat1 = "" OrElse cat2 = "" Then Return False

        Dim s1, s2 As String
        'write all categories in cat1 to an array, lower-case and trimmed
        Dim a1 As New ArrayList
        For Each s1 In cat1.Split(",;".ToCharArray)
            s1 = s1.Trim.ToLower
            a1.Add(s1)
        Next

        'Now check the categories of cat1 against every category of cat2.
        '  so it's a kind of a double loop here!
        For Each s2 In cat2.Split(",;".ToCharArray)
            s2 = s2.Trim.ToLower

            For Each s1 In a1
                If s1 = s2 Then
                    'found a match, so we know that at least one category is present in both lists:
                    Return True
                End If
            Next
        Next
        Return False
    End Function
    Friend Function ShowThisApp(ByVal app As Cal.App) As Boolean

        If ShowAll Then Return True

        ' Every AppType other than nonrecurring is treated as recurring.
        If app.AppType = Cal.enAppType.nonrecurring Then
            If Not ShowNonRecurring Then Return False
        Else 'recurring:
            If Not ShowRecurring Then Return False
        End If

        If app.Sensitivity = Cal.enSensitivity.Private Then
            If Not ShowPrivate Then Return False
        Else
            If Not ShowNonPrivate Then Return False
        End If

        ' With an empty ShownCategories this hides every app, since CategoriesMatch returns False
        ' for an empty list; apps with no categories are hidden too.
        If ShowSpecifiedCategoriesOnly AndAlso (Not CategoriesMatch(ShownCategories, app.Categories)) Then
            Return False
        End If

        ' This runs after the shown-list check, so an app whose categories are in both lists is
        ' hidden.
        If HideSpecifiedCategories AndAlso (CategoriesMatch(HiddenCategories, app.Categories)) Then
            Return False
        End If

        Return True
    End Function
End Class
