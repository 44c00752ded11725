' Declares three callback signatures that each take two strings and an integer type or ID, and
' hand a status back through intProcessState, which the callee may change by reference.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Applications.Connection
#Region " Delegates "

Public Delegate Sub Del_ContactData(ByVal strContactData As String, ByVal strShow As String, ByVal ContactDataTyp As Integer, ByRef intProcessState As Integer)

Public Delegate Sub Del_Dial(ByVal strDialTo As String, ByVal strShow As String, ByVal DialTyp As Integer, ByRef intProcessState As Integer)

Public Delegate Sub Del_GeneralConnection(ByVal strOne As String, ByVal strTwo As String, ByVal ConnectionID As Integer, ByRef intProcessState As Integer)

#End Region
End Namespace
