Imports Xunit

<CollectionDefinition("Pronto settings", DisableParallelization:=True)>
Public Class ProntoSettingsCollection
End Class

''' <summary>
''' Settings dialogs of Pronto's main menu: what they keep in \Pronto\User\Pronto.xml and what they
''' refuse.
''' </summary>
<Collection("Pronto settings")>
Public Class SettingsFormsTests

    ''' <summary>
    ''' An IO profile is stored under its number in Pronto.xml, read back from the file, and a
    ''' profile stored later under the same number replaces it.
    ''' </summary>
    <Fact>
    Public Sub IOProfile_IsReadBackFromPronto_xml_AndReplacedBySameNumber()
        Dim p As New Pronto.IOProfiles.clsIOProfileSettings
        p.ProfileName = "train"
        p.Number = 7
        p.BrailleTableB2U = "europa.b2u"
        p.KeyboardLayout = "US"
        p.SystemVoiceSett.SingleVoice = "Internal"
        p.SystemVoiceSett.Verbosity = 1
        Try
            Pronto.IOProfiles.StoreProfile(Nothing, p)
            Pronto.clsXMLCfgFile.Flush()
            Dim back As Pronto.IOProfiles.clsIOProfileSettings = Pronto.IOProfiles.clsIOProfileSettings.Load(7)
            Assert.Equal("train", back.ProfileName)
            Assert.Equal("europa.b2u", back.BrailleTableB2U)
            Assert.Equal("US", back.KeyboardLayout)
            Assert.Equal("Internal", back.SystemVoiceSett.SingleVoice)
            Assert.Equal(1, back.SystemVoiceSett.Verbosity)

            Dim other As Pronto.IOProfiles.clsIOProfileSettings = p.clone
            other.ProfileName = "home"
            Pronto.IOProfiles.StoreProfile(Nothing, other)
            Pronto.clsXMLCfgFile.Flush()
            Assert.Equal("home", Pronto.IOProfiles.clsIOProfileSettings.Load(7).ProfileName)
        Finally
            Pronto.IOProfiles.clsIOProfileSettings.Delete(7)
        End Try
        Pronto.clsXMLCfgFile.Flush()
        Assert.Null(Pronto.IOProfiles.clsIOProfileSettings.Load(7))
    End Sub

    ''' <summary>
    ''' A license key must be the 32-byte block of 64 hex digits, and one whose hashes were not made
    ''' for this device is refused even when vendor and product match.
    ''' </summary>
    <Fact>
    Public Sub LicenseKey_NotMadeForThisDevice_IsRefused()
        Assert.Null(Pronto.InputLicenseKey.ParseKey("4C6B 5665"))
        Dim text As String = "4C6B" & "56656E646F7220" & "50726F64756374" & "00000000" & "00000000" & "01E0000000000000"
        Dim block() As Byte = Pronto.InputLicenseKey.ParseKey(text)
        Assert.NotNull(block)
        Dim expiry As System.DateTime
        Assert.Equal(0, Pronto.InputLicenseKey.CheckKey(block, "Vendor", "Product", 3, expiry))
    End Sub

End Class
