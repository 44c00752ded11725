' Holds only module-level state and no methods: public fields that any code in the project can
' read and write, and private fields that only members of this module can use, all keeping their
' values between calls.
Imports ProntoGrade2_GER.KurzschriftDHelper

Module bks2txt_bas
    Public AnfangGroß As Integer
    Private BLen As String
    Private DatLst As Short
    Public Dauergroß As Integer
    Public Euroaktiv As Integer
    Public b As String
    Private Gedankenstrich As Short
    Private i As Short
    Private Konso As String
    Private iW As Short
    ''' <summary>
    ''' These ArrayList fields are declared without New, so they stay Nothing until assigned, and
    ''' calling a member on one before then throws a NullReferenceException.
    ''' </summary>
    Public l2 As ArrayList
    Public l3 As ArrayList
    Public l4 As ArrayList
    Public l5 As ArrayList
    Public l6 As ArrayList
    Public l7 As ArrayList
    Public l8 As ArrayList
    Private ÜW As String
    Private x As Short
    Private xx As Short
    Public e2 As ArrayList
    Public e3 As ArrayList
    Public e4 As ArrayList
    Public e5 As ArrayList
    Public e6 As ArrayList
    Public e7 As ArrayList
    Public e8 As ArrayList
    Private j As Short
    Public Liste As String
    Private LSTWort As String
    Private Ns As String
    Private RWort As String
    ''' <summary>
    ''' These instances are created once, when the module is first accessed, and every user of the
    ''' module shares them.
    ''' </summary>
    Private Acht As New clsMyFixedString(8)
    Private Drei As New clsMyFixedString(3)
    Private Einzeichen As New clsMyFixedString(1)
    Private Fünf As New clsMyFixedString(5)
    Private Neun As New clsMyFixedString(9)
    Private Sechs As New clsMyFixedString(6)
    Private Sieben As New clsMyFixedString(7)
    Private z As New clsMyFixedString(1)
    Private z0 As New clsMyFixedString(1)
    Private Zehn As New clsMyFixedString(10)
    Private Zwei As New clsMyFixedString(2)
    Private Vs As String
    Private vier As New clsMyFixedString(4)
    Private WKS As Short
    Public WLen As Short
    Private tf As Short
    Private tf0 As Short
    Private SatzZeichen2 As String
    Private SatzZeichen As String
    ''' <summary>
    ''' String fields start as Nothing, which VB concatenation and "=" comparison treat like an
    ''' empty string.
    ''' </summary>
    Public TxtStr As String
    Private tmp As String
    Private VordemWort As String
    Private Vokal As String
    Private Wortteil As String
    Private wort As String
End Module
