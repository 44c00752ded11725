''' <summary>
''' A list of search criteria; its copying constructor adds the given list's items, staying empty
''' for Nothing or an empty list.
''' </summary>
Public Class SearchCriteriaList
    Inherits List(Of SearchCriterion)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal criteriaList As SearchCriteriaList)
        If criteriaList Is Nothing Then
            Return
        End If

        If criteriaList.Count = 0 Then
            Return
        End If

        AddRange(criteriaList)
    End Sub

End Class
