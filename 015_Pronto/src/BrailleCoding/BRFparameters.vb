Namespace BrailleCoding

    ''' <summary>
    ''' Parameters for saving or opening a BrailleEdit document
    ''' </summary>
    Public Class BRFparameters
        Public stripFormatOnOpen As Boolean      'remove all braille codes from the braille file when opening
        Public formatOnSave As Boolean           'setup new formatting based on settings
        Public stripPageNumbers As Boolean       'remove old page numbers when saving/when loading
        Public stripPageBreaks As Boolean        'remove old page breaks when saving/when loading
        Public usesUpperCaseCodes As Boolean     '##C0 C1 %^&', {~}., %1^2&3, (~ ~.
        Public usesUpperExtCodes As Boolean      '##C01 C02 %1^2&3, (~ ~. %1^2&3, {~ ~.
        Public includePageBreaks As Boolean
        Public includePageNumbers As Boolean
        Public minSpacesBeforePageNumber As Integer
        Public lineWidth As Integer
        Public pageLength As Integer


        Public Sub New()
            setToDefaults()
        End Sub

        ''' <summary>
        ''' Every field is copied one by one. A field added to the class must be added here too, or
        ''' new instances keep False or 0 for it.
        ''' </summary>
        Public Overridable Sub setToDefaults()
            ' The values are copied into this instance, so editing it leaves the shared defaults
            ' unchanged.
            Dim b As BRFparameters = BrailleServices.DefaultBRFparameters
            With b
                stripFormatOnOpen = .stripFormatOnOpen
                formatOnSave = .formatOnSave
                stripPageNumbers = .stripPageNumbers
                stripPageBreaks = .stripPageBreaks
                usesUpperCaseCodes = .usesUpperCaseCodes
                usesUpperExtCodes = .usesUpperExtCodes
                includePageBreaks = .includePageBreaks
                includePageNumbers = .includePageNumbers
                minSpacesBeforePageNumber = .minSpacesBeforePageNumber
                lineWidth = .lineWidth
                pageLength = .pageLength
            End With
        End Sub

    End Class

End Namespace
