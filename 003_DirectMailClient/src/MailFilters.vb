' Declares two empty public classes, MailFilters and MailFilter, which have no members.
Imports System.xml.serialization


Public Class MailFilters
End Class


Public Class MailFilter
End Class
