''' <summary>
''' Pairs a tag, which selects the kind of test, with the data string that the test uses. Both are
''' backed by fields that start as empty strings. The copying constructor takes both values from
''' another criterion, and leaves them empty when given Nothing. ToString joins the tag and data
''' with a colon and a space, so tag "SUBJECT" with data "report" gives "SUBJECT: report".
''' </summary>
Public Class SearchCriterion
    Dim sCriterionTag As String = ""
    Dim sCriterionData As String = ""

    Public Property CriterionTag As String
        Get
            Return sCriterionTag
        End Get
        Set(ByVal value As String)
            sCriterionTag = value
        End Set
    End Property


    Public Property CriterionDataString As String
        Get
            Return sCriterionData
        End Get
        Set(ByVal value As String)
            sCriterionData = value
        End Set
    End Property

    Public Sub New()
        CriterionTag = ""
        CriterionDataString = ""
    End Sub

    Public Sub New(ByVal criterionTagInfo As String, ByVal criterionData As String)
        CriterionTag = criterionTagInfo
        CriterionDataString = criterionData
    End Sub

    Public Sub New(ByVal criterion As SearchCriterion)
        If criterion Is Nothing Then
            Return
        End If

        CriterionTag = criterion.CriterionTag
        CriterionDataString = criterion.CriterionDataString
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("{0}: {1}", CriterionTag, CriterionDataString)
    End Function

End Class
