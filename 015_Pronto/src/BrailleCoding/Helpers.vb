' Reads an integer culture id from an XML node's Language attribute, falling back to the device
' language and reducing a specific culture to its neutral parent.
Imports System.Xml
Imports System.Globalization

Namespace BrailleCoding

    Friend Class Helpers

        Friend Shared Function getLanguageAttribute(ByVal n As Xml.XmlNode) As Integer

            Dim lid As Integer = Config.DeviceLanguage

            ' Any failure, such as a non-numeric value or an unknown id, is swallowed; lid then
            ' keeps the device language, or the parsed value if only the CultureInfo lookup
            ' failed.
            Try
                If (n.Attributes IsNot Nothing) Then
                    Dim la As XmlAttribute = n.Attributes("Language")

                    If (la IsNot Nothing) Then
                        lid = Integer.Parse(la.Value)
                        ' we want always a neutral country
                        Dim cInfo As New CultureInfo(lid)
                        If Not cInfo.IsNeutralCulture Then
                            lid = cInfo.Parent.LCID
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

            Return lid
        End Function

    End Class

End Namespace
