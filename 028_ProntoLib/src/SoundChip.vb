' Drives an audio codec through a register-level device driver, and keeps the user's microphone
' and post-processing settings in XML files under Utilities.UserDirectory. The shared constructor
' opens the driver handle, and most hardware changes are a read-modify-write: ReadRegister,
' ReplaceBits on one bit field, then WriteRegister. Most property setters clamp their input,
' program the registers, store the value in a shared backing field and rewrite the matching XML
' file at once, unless FromFormInit is True. InternalMicrophoneInit and AdvancedAudio.Initialize
' replay the stored fields through those same setters, optionally after reloading them from XML.
' LoadProfileFromXML copies a named preset from AudioProfiles.XML into the active AdvancedAudio
' state and reapplies it.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class SoundChip

    ''' <summary>
    ''' Device name opened by the shared constructor; every register and lock call goes through the
    ''' handle it returns.
    ''' </summary>
    Private Const WAV_DRV_NAME As String = "WAV1:"
    ''' <summary>
    ''' Set once in Shared Sub New and passed to every DeviceIoControl call in this class.
    ''' </summary>
    Private Shared wav_drv As IntPtr
    ''' <summary>
    ''' While True, WriteAdvancedAudioXML and WriteMicrophoneXML return at once, so setters still
    ''' program the registers and backing fields but nothing is written to disk.
    ''' </summary>
    Public Shared FromFormInit As Boolean = False

    ''' <summary>
    ''' Index written into bits 6..4 of DAP_BEHC (&amp;H104) by BassEnhancementEnabled; the seven
    ''' values fit that 3-bit field.
    ''' </summary>
    Public Enum BASS_CUTOFF_FREQUENCY As Byte
        Hz080 = 0
        Hz100 = 1
        Hz125 = 2
        Hz150 = 3
        Hz175 = 4
        Hz200 = 5
        Hz225 = 6
    End Enum

    ''' <summary>
    ''' Value of bits 9..8 of register &amp;H2A, read and written by MicrophoneBiasRezistor.
    ''' </summary>
    Public Enum MICROPHONE_BIAS_RESISTOR As Byte
        BIAS_OFF = 0
        BIAS_2K = 1
        BIAS_4K = 2
        BIAS_8K = 3
    End Enum

    ''' <summary>
    ''' Value of bits 6..4 of register &amp;H2A; the eight members fill that 3-bit field exactly.
    ''' </summary>
    Public Enum MICROPHONE_BIAS_VOLTAGE As Byte
        VOL_1V25 = 0
        VOL_1V50 = 1
        VOL_1V75 = 2
        VOL_2V00 = 3
        VOL_2V25 = 4
        VOL_2V50 = 5
        VOL_2V75 = 6
        VOL_3V00 = 7
    End Enum

    ''' <summary>
    ''' Value of bits 1..0 of register &amp;H2A; MicrophoneGain turns any value above 3 into dB_40.
    ''' </summary>
    Public Enum MICROPHONE_GAIN As Byte
        dB_0 = 0
        dB_20 = 1
        dB_30 = 2
        dB_40 = 3
    End Enum

    ''' <summary>
    ''' Member names are stored as the Name attribute of each Profile element.
    ''' CreateAudioProfilesXML loops from I2S to Preset3 as integers, so the members must stay
    ''' consecutive from 0.
    ''' </summary>
    Public Enum PROFILES
        I2S
        Microphone
        Preset1
        Preset2
        Preset3
    End Enum

    ''' <summary>
    ''' Recording devices as the sound recorder's native helper numbers them (SRCheckRecord: internal 0, USB 1).
    ''' </summary>
    Public Enum SoundValuesEnum
        RecordUsbMic = 1
    End Enum

    ''' <summary>
    ''' Holds the post-processing state (surround, bass enhancement, tone control or a five-band EQ)
    ''' in shared fields mirrored in AdvancedAudio.XML, plus five named presets in AudioProfiles.XML
    ''' that can be copied into that active state.
    ''' </summary>
    Public Class AdvancedAudio

        ''' <summary>
        ''' Written into bits 1..0 of &amp;H108 by SoundProcessingMode. Initialize treats any value
        ''' other than DISABLED and TONE_CONTROL_MODE as graphic EQ mode.
        ''' </summary>
        Public Enum SOUND_PROCESSING_MODE As Byte
            DISABLED = 0
            TONE_CONTROL_MODE = 2
            GRAPHIC_EQUALIZER_MODE = 3
        End Enum

        ''' <summary>
        ''' Creates or overwrites AudioProfiles.XML with one Profile element per PROFILES member,
        ''' all holding the same default values. Any existing customised presets are replaced, and
        ''' any exception is swallowed, leaving no file or a partial one.
        ''' </summary>
        Public Shared Sub CreateAudioProfilesXML()
            Try
                Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "AudioProfiles.XML")
                Dim writerSettings As New Xml.XmlWriterSettings
                With writerSettings
                    .Indent = True
                    .ConformanceLevel = Xml.ConformanceLevel.Auto
                    .OmitXmlDeclaration = True
                End With
                Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(filePath, writerSettings)
                    writer.WriteStartElement("Profiles")
                    'COLLECT EVERY PROFILE
                    For i As Integer = PROFILES.I2S To PROFILES.Preset3
                        'SINGLE PROFILE
                        writer.WriteStartElement("Profile")
                        ' Converting back to PROFILES stores the member name, which is the text
                        ' LoadProfileFromXML and SaveProfileToXML compare against.
                        writer.WriteAttributeString("Name", CType(i, PROFILES).ToString)
                        'SURROUND
                        writer.WriteStartElement("Surround")
                        writer.WriteAttributeString("Enabled", "False")
                        writer.WriteAttributeString("Width", "4")
                        writer.WriteEndElement()
                        'BASS ENHANCEMENT
                        writer.WriteStartElement("BassEnhancement")
                        writer.WriteAttributeString("Enabled", "False")
                        ' Cutoff 4 is the Hz175 index, and width 4 and level 75 match the defaults
                        ' ReadAdvancedAudioXML sets when AdvancedAudio.XML is missing.
                        writer.WriteAttributeString("CutOffFrequency", "4")
                        writer.WriteAttributeString("Level", "75")
                        writer.WriteEndElement()
                        'SOUND PROCESSING MODE
                        writer.WriteStartElement("SoundProcessing")
                        writer.WriteAttributeString("Mode", "0")
                        writer.WriteEndElement()
                        'TONE CONTROL
                        writer.WriteStartElement("ToneControlMode")
                        writer.WriteAttributeString("Bass", "0")
                        ' SaveProfileToXML looks this attribute up by the name "Trebble", so the
                        ' spelling must stay the same in every writer.
                        writer.WriteAttributeString("Trebble", "0")
                        writer.WriteEndElement()
                        'GRAPHIC EQ CONTROL
                        writer.WriteStartElement("GraphicEQMode")
                        writer.WriteAttributeString("Band0", "0")
                        writer.WriteAttributeString("Band1", "0")
                        writer.WriteAttributeString("Band2", "0")
                        writer.WriteAttributeString("Band3", "0")
                        writer.WriteAttributeString("Band4", "0")
                        writer.WriteEndElement()
                        writer.WriteEndElement()
                    Next
                    writer.WriteEndElement()
                    writer.Flush()
                    writer.Close()
                End Using
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Copies the current backing fields into the Profile element whose Name matches, then
        ''' saves the whole document. The file must already exist: otherwise Load throws and the
        ''' catch discards the save. Attributes are found by name, so a profile missing any element
        ''' or attribute throws a NullReferenceException before Save runs, and nothing is written.
        ''' </summary>
        Public Shared Sub SaveProfileToXML(ByVal ProfileName As PROFILES)
            Try
                Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "AudioProfiles.XML")
                Dim xmlDoc As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(filePath)
                'GO TO PROFILE NODE
                For Each profileNode As Xml.Linq.XElement In xmlDoc.Root.Elements("Profile")
                    ' Every Profile element with this name is updated, because the loop has no
                    ' early exit.
                    If profileNode.Attribute("Name").Value = ProfileName.ToString Then
                        'WRITE DATA
                        profileNode.Element("Surround").Attribute("Enabled").Value = Convert.ToString(Surround_Enabled)
                        profileNode.Element("Surround").Attribute("Width").Value = Convert.ToString(Surround_Width)

                        profileNode.Element("BassEnhancement").Attribute("Enabled").Value = Convert.ToString(BassEnhancement_Enabled)
                        profileNode.Element("BassEnhancement").Attribute("CutOffFrequency").Value = Convert.ToString(BassEnhancement_CutOffFrequency)
                        profileNode.Element("BassEnhancement").Attribute("Level").Value = Convert.ToString(BassEnhancement_Level)

                        profileNode.Element("SoundProcessing").Attribute("Mode").Value = Convert.ToString(SoundProcessing_Mode)

                        profileNode.Element("ToneControlMode").Attribute("Bass").Value = Convert.ToString(ToneControl_Bass)
                        profileNode.Element("ToneControlMode").Attribute("Trebble").Value = Convert.ToString(ToneControl_Trebble)

                        profileNode.Element("GraphicEQMode").Attribute("Band0").Value = Convert.ToString(GraphicEQ_Band0)
                        profileNode.Element("GraphicEQMode").Attribute("Band1").Value = Convert.ToString(GraphicEQ_Band1)
                        profileNode.Element("GraphicEQMode").Attribute("Band2").Value = Convert.ToString(GraphicEQ_Band2)
                        profileNode.Element("GraphicEQMode").Attribute("Band3").Value = Convert.ToString(GraphicEQ_Band3)
                        profileNode.Element("GraphicEQMode").Attribute("Band4").Value = Convert.ToString(GraphicEQ_Band4)

                    End If
                Next
                'SAVE
                xmlDoc.Save(filePath)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Streams AudioProfiles.XML and copies the named profile's values into the backing fields.
        ''' It then rewrites AdvancedAudio.XML and reprograms the chip from those fields. Attributes
        ''' are taken by position, not by name, so the file must keep the attribute order the
        ''' writers use.
        ''' </summary>
        Public Shared Sub LoadProfileFromXML(ByVal ProfileName As PROFILES)
            Try
                Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "AudioProfiles.XML")
                Using xmlReader As New Xml.XmlTextReader(filePath)
                ' A missing profiles file is recreated with the defaults from
                ' CreateAudioProfilesXML.
                If System.IO.File.Exists(filePath) = False Then
                    CreateAudioProfilesXML()
                End If
                ' The flag is reset at each Profile element, so only child elements between the
                ' matching Profile start tag and the next one are applied. If no profile matches,
                ' the fields keep their old values, but they are still written out and reapplied
                ' below.
                Dim FoundProfile As Boolean = False
                While xmlReader.Read
                    If xmlReader.NodeType = Xml.XmlNodeType.Element Then
                        If xmlReader.Name = "Profile" Then
                            'SELECT PROFILE
                            xmlReader.MoveToFirstAttribute()
                            If xmlReader.Value = ProfileName.ToString() Then
                                FoundProfile = True
                            Else
                                FoundProfile = False
                            End If
                        End If
                        If FoundProfile Then
                            If xmlReader.Name = "Surround" Then
                                ' Positional read: Enabled must be the first attribute and Width
                                ' the second.
                                xmlReader.MoveToFirstAttribute()
                                Surround_Enabled = CType(xmlReader.Value, Boolean)
                                xmlReader.MoveToNextAttribute()
                                Surround_Width = CType(xmlReader.Value, Byte)
                            End If
                            If xmlReader.Name = "BassEnhancement" Then
                                xmlReader.MoveToFirstAttribute()
                                BassEnhancement_Enabled = CType(xmlReader.Value, Boolean)
                                xmlReader.MoveToNextAttribute()
                                BassEnhancement_CutOffFrequency = CType(xmlReader.Value, Byte)
                                xmlReader.MoveToNextAttribute()
                                BassEnhancement_Level = CType(xmlReader.Value, Byte)
                            End If
                            If xmlReader.Name = "SoundProcessing" Then
                                xmlReader.MoveToFirstAttribute()
                                SoundProcessing_Mode = CType(xmlReader.Value, SOUND_PROCESSING_MODE)
                            End If
                            If xmlReader.Name = "ToneControlMode" Then
                                xmlReader.MoveToFirstAttribute()
                                ' Values are not clamped here; Initialize later passes them
                                ' through the ToneControl and GraphicEQ setters, which clamp to
                                ' -50..+50.
                                ToneControl_Bass = CType(xmlReader.Value, Short)
                                xmlReader.MoveToNextAttribute()
                                ToneControl_Trebble = CType(xmlReader.Value, Short)
                            End If
                            If xmlReader.Name = "GraphicEQMode" Then
                                xmlReader.MoveToFirstAttribute()
                                GraphicEQ_Band0 = CType(xmlReader.Value, Short)
                                xmlReader.MoveToNextAttribute()
                                GraphicEQ_Band1 = CType(xmlReader.Value, Short)
                                xmlReader.MoveToNextAttribute()
                                GraphicEQ_Band2 = CType(xmlReader.Value, Short)
                                xmlReader.MoveToNextAttribute()
                                GraphicEQ_Band3 = CType(xmlReader.Value, Short)
                                xmlReader.MoveToNextAttribute()
                                GraphicEQ_Band4 = CType(xmlReader.Value, Short)
                            End If
                        End If
                    End If
                End While
                End Using
                'WRITE XML PROFILE REPLACING THE ACTIVE CONFIG
                WriteAdvancedAudioXML()
                'INITIALIZE NEW PROFILE
                Initialize(False)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites the whole active-settings file from the backing fields. Each AdvancedAudio
        ''' setter calls it, so every change is saved as soon as it is made.
        ''' </summary>
        Private Shared Sub WriteAdvancedAudioXML()
            If SoundChip.FromFormInit Then
                Exit Sub
            End If
            Try
                Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "AdvancedAudio.XML")
                Dim writerSettings As New Xml.XmlWriterSettings
                With writerSettings
                    .Indent = True
                    .ConformanceLevel = Xml.ConformanceLevel.Auto
                    .OmitXmlDeclaration = True
                End With
                Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(filePath, writerSettings)
                    ' Readers ignore the root name and match only the child element names.
                    writer.WriteStartElement("config")
                    'SURROUND
                    writer.WriteStartElement("Surround")
                    writer.WriteAttributeString("Enabled", Convert.ToString(Surround_Enabled))
                    writer.WriteAttributeString("Width", Convert.ToString(Surround_Width))
                    writer.WriteEndElement()
                    'BASS ENHANCEMENT
                    writer.WriteStartElement("BassEnhancement")
                    writer.WriteAttributeString("Enabled", Convert.ToString(BassEnhancement_Enabled))
                    writer.WriteAttributeString("CutOffFrequency", Convert.ToString(BassEnhancement_CutOffFrequency))
                    writer.WriteAttributeString("Level", Convert.ToString(BassEnhancement_Level))
                    writer.WriteEndElement()
                    'SOUND PROCESSING MODE
                    writer.WriteStartElement("SoundProcessing")
                    writer.WriteAttributeString("Mode", Convert.ToString(SoundProcessing_Mode))
                    writer.WriteEndElement()
                    'TONE CONTROL
                    writer.WriteStartElement("ToneControlMode")
                    writer.WriteAttributeString("Bass", Convert.ToString(ToneControl_Bass))
                    writer.WriteAttributeString("Trebble", Convert.ToString(ToneControl_Trebble))
                    writer.WriteEndElement()
                    'GRAPHIC EQ CONTROL
                    writer.WriteStartElement("GraphicEQMode")
                    writer.WriteAttributeString("Band0", Convert.ToString(GraphicEQ_Band0))
                    writer.WriteAttributeString("Band1", Convert.ToString(GraphicEQ_Band1))
                    writer.WriteAttributeString("Band2", Convert.ToString(GraphicEQ_Band2))
                    writer.WriteAttributeString("Band3", Convert.ToString(GraphicEQ_Band3))
                    writer.WriteAttributeString("Band4", Convert.ToString(GraphicEQ_Band4))
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.Close()
                End Using
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Loads the active settings into the backing fields. If the file is missing, it sets the
        ''' same defaults CreateAudioProfilesXML uses and writes them out. A parse or conversion
        ''' error ends the read silently, keeping the fields already read and leaving the rest as
        ''' they were.
        ''' </summary>
        Private Shared Sub ReadAdvancedAudioXML()
            'MUST BE ENABLED TO CALL ReadAdvancedAudioXML()
            DAP_Enabled = True
            Try
                Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "AdvancedAudio.XML")
                'VERIFY FILE EXISTS
                If System.IO.File.Exists(filePath) = False Then
                    Surround_Enabled = False
                    Surround_Width = 4
                    BassEnhancement_Enabled = False
                    BassEnhancement_CutOffFrequency = BASS_CUTOFF_FREQUENCY.Hz175
                    BassEnhancement_Level = 75
                    SoundProcessing_Mode = SOUND_PROCESSING_MODE.DISABLED
                    ToneControl_Bass = 0
                    ToneControl_Trebble = 0
                    GraphicEQ_Band0 = 0
                    GraphicEQ_Band1 = 0
                    GraphicEQ_Band2 = 0
                    GraphicEQ_Band3 = 0
                    GraphicEQ_Band4 = 0
                    ' Unless FromFormInit is True, this creates the file so the next read finds
                    ' it. While the flag is set, the defaults are rebuilt on every read.
                    WriteAdvancedAudioXML()
                    ' Skips the read block, because the fields already hold what was just written.
                    Exit Try
                End If
                'READ
                Using xmlReader As New Xml.XmlTextReader(filePath)
                While xmlReader.Read
                    If xmlReader.NodeType = Xml.XmlNodeType.Element Then
                        ' Attribute order in each element must match WriteAdvancedAudioXML, since
                        ' values are taken by position.
                        If xmlReader.Name = "Surround" Then
                            xmlReader.MoveToFirstAttribute()
                            Surround_Enabled = CType(xmlReader.Value, Boolean)
                            xmlReader.MoveToNextAttribute()
                            Surround_Width = CType(xmlReader.Value, Byte)
                        End If
                        If xmlReader.Name = "BassEnhancement" Then
                            xmlReader.MoveToFirstAttribute()
                            BassEnhancement_Enabled = CType(xmlReader.Value, Boolean)
                            xmlReader.MoveToNextAttribute()
                            BassEnhancement_CutOffFrequency = CType(xmlReader.Value, Byte)
                            xmlReader.MoveToNextAttribute()
                            BassEnhancement_Level = CType(xmlReader.Value, Byte)
                        End If
                        If xmlReader.Name = "SoundProcessing" Then
                            xmlReader.MoveToFirstAttribute()
                            SoundProcessing_Mode = CType(xmlReader.Value, SOUND_PROCESSING_MODE)
                        End If
                        If xmlReader.Name = "ToneControlMode" Then
                            xmlReader.MoveToFirstAttribute()
                            ToneControl_Bass = CType(xmlReader.Value, Short)
                            xmlReader.MoveToNextAttribute()
                            ToneControl_Trebble = CType(xmlReader.Value, Short)
                        End If
                        If xmlReader.Name = "GraphicEQMode" Then
                            xmlReader.MoveToFirstAttribute()
                            GraphicEQ_Band0 = CType(xmlReader.Value, Short)
                            xmlReader.MoveToNextAttribute()
                            GraphicEQ_Band1 = CType(xmlReader.Value, Short)
                            xmlReader.MoveToNextAttribute()
                            GraphicEQ_Band2 = CType(xmlReader.Value, Short)
                            xmlReader.MoveToNextAttribute()
                            GraphicEQ_Band3 = CType(xmlReader.Value, Short)
                            xmlReader.MoveToNextAttribute()
                            GraphicEQ_Band4 = CType(xmlReader.Value, Short)
                        End If
                    End If
                End While
                End Using
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Kept only in memory and not in any XML file; set True by ReadAdvancedAudioXML and by the
        ''' Enabled setter.
        ''' </summary>
        Private Shared DAP_Enabled As Boolean
        Private Shared DAP_Profile As PROFILES

        ''' <summary>
        ''' Backing fields returned by the getters and replayed by Initialize. Surround_Width and
        ''' BassEnhancement_CutOffFrequency have no setter here: they change only through XML loads,
        ''' and reach the chip only when SurroundEnabled or BassEnhancementEnabled is set.
        ''' </summary>
        Private Shared Surround_Enabled As Boolean
        Private Shared Surround_Width As Byte

        Private Shared BassEnhancement_Enabled As Boolean
        Private Shared BassEnhancement_CutOffFrequency As BASS_CUTOFF_FREQUENCY
        Private Shared BassEnhancement_Level As Byte

        Private Shared SoundProcessing_Mode As SOUND_PROCESSING_MODE

        ''' <summary>
        ''' Held in -50..+50 dB by the setters and mapped to the 0..95 register scale by
        ''' SetEQBandVolume.
        ''' </summary>
        Private Shared ToneControl_Bass As Short
        Private Shared ToneControl_Trebble As Short

        ''' <summary>
        ''' Bands 0 to 4 are written to registers &amp;H116, &amp;H118, &amp;H11A, &amp;H11C and
        ''' &amp;H11E.
        ''' </summary>
        Private Shared GraphicEQ_Band0 As Short
        Private Shared GraphicEQ_Band1 As Short
        Private Shared GraphicEQ_Band2 As Short
        Private Shared GraphicEQ_Band3 As Short
        Private Shared GraphicEQ_Band4 As Short


        ''' <summary>
        ''' Turns the processing block on or off, keeping the DAC muted while the routing in &amp;HA
        ''' and the enable bit in &amp;H100 change.
        ''' </summary>
        Friend Shared Property Enabled() As Boolean
            Get
                Return DAP_Enabled
            End Get
            Set(ByVal Value As Boolean)
                ' Enable path: bits 7..6 of &HA become 1, bits 5..4 become 3, and bit 0 of &H100
                ' is set. After unmuting, all stored settings are reapplied.
                If Value Then
                    DACMute = True
                    Dim AIF1_CTRL As Short = ReadRegister(&HA)
                    WriteRegister(&HA, ReplaceBits(AIF1_CTRL, &H1, 2, 7))  ' enable AIF1_CLK on DAC_DRC0
                    ' &HA is read again so the second field change builds on the value that holds
                    ' the first.
                    AIF1_CTRL = ReadRegister(&HA)
                    WriteRegister(&HA, ReplaceBits(AIF1_CTRL, &H3, 2, 5))  ' enable I2S1 LRCK on AIF1_DL0
                    Dim DAP_EN As Short = ReadRegister(&H100) ' DAP Control
                    WriteRegister(&H100, ReplaceBits(DAP_EN, &H1, 1, 0))  ' enable DAP
                    DACMute = False
                    DAP_Enabled = True
                    'RELOAD ENABLED PROFILE SETTINGS
                    Initialize(True)
                Else
                    ' Disable path: bits 5..4 of &HA become 1, the enable bit in &H100 and bit 4
                    ' of &H2 are cleared, and bits 7..6 of &HA are left as they were.
                    DACMute = True
                    Dim AIF1_CTRL As Short = ReadRegister(&HA)
                    WriteRegister(&HA, ReplaceBits(AIF1_CTRL, &H1, 2, 5))  ' disable AIF1_CLK on AIF1_DL0
                    Dim DAP_EN As Short = ReadRegister(&H100) ' DAP Control
                    WriteRegister(&H100, ReplaceBits(DAP_EN, &H0, 1, 0))  ' disable DAP
                    Dim DACINT_CTRL As Short = ReadRegister(&H2)
                    WriteRegister(&H2, ReplaceBits(DACINT_CTRL, &H0, 1, 4))  ' DACINT_CTRL
                    DACMute = False
                    DAP_Enabled = False
                End If
                ' Saves the current settings on both paths; DAP_Enabled itself is not part of the
                ' file.
                WriteAdvancedAudioXML()
            End Set
        End Property


        ''' <summary>
        ''' Pushes every backing field to the chip through the public setters, optionally after
        ''' reloading them from AdvancedAudio.XML. Each setter also rewrites the XML, so the file
        ''' ends up matching the fields. LoadProfileFromXML calls this with False, because it has
        ''' already filled the fields from the profile.
        ''' </summary>
        Public Shared Sub Initialize(ByVal ReadXML As Boolean)
            If ReadXML Then
                ReadAdvancedAudioXML()
            End If
            ' When enhancement is off, the Enabled setter leaves DAP_BEHS at &H7F. The level
            ' setter on the next line then still ramps it to the stored level, with the DAP_BEHC
            ' enable bit left clear.
            BassEnhancementEnabled = BassEnhancement_Enabled
            BassEnhancementLevel = BassEnhancement_Level
            SurroundEnabled = Surround_Enabled
            SoundProcessingMode = SoundProcessing_Mode
            ' Only the active mode's values are written. The mode setter has already written them
            ' once, so they are written twice, and DISABLED writes no band register at all.
            If SoundProcessingMode <> SOUND_PROCESSING_MODE.DISABLED Then
                If SoundProcessingMode = SOUND_PROCESSING_MODE.TONE_CONTROL_MODE Then
                    ToneControlBass = ToneControl_Bass
                    ToneControlTrebble = ToneControl_Trebble
                Else
                    GraphicEQBand0 = GraphicEQ_Band0
                    GraphicEQBand1 = GraphicEQ_Band1
                    GraphicEQBand2 = GraphicEQ_Band2
                    GraphicEQBand3 = GraphicEQ_Band3
                    GraphicEQBand4 = GraphicEQ_Band4
                End If
            End If
        End Sub

        'SURROUND
        Public Shared Property SurroundEnabled() As Boolean
            Get
                Return Surround_Enabled
            End Get
            Set(ByVal Value As Boolean)
                ' Surround_Width is always rewritten into bits 6..4 of &H10A; for example, width 4
                ' puts &H40 there. Bits 1..0 are then set to 3 to enable or 0 to bypass.
                Dim DAP_PFM_CTL0 As Short = ReadRegister(&H10A) 'DAP_PFM_CTL0
                Dim DAP_PFM_CTL0_TMP As Short = ReplaceBits(DAP_PFM_CTL0, Surround_Width, 3, 6) ' select Surround Virtualization width
                If Value Then
                    WriteRegister(&H10A, ReplaceBits(DAP_PFM_CTL0_TMP, &H3, 2, 1))  ' Enable the Output Postprocessing and LmtFirAdj independently
                Else
                    WriteRegister(&H10A, ReplaceBits(DAP_PFM_CTL0_TMP, &H0, 2, 1))  ' Bypass both filters
                End If
                Surround_Enabled = Value
                WriteAdvancedAudioXML()
            End Set
        End Property


        'BASS ENHANCEMENT
        Public Shared Property BassEnhancementEnabled() As Boolean
            Get
                Return BassEnhancement_Enabled
            End Get
            Set(ByVal Value As Boolean)
                Dim DAP_Start As Short
                ' Enable sequence: ramp the DAP_BEHS level field up to &H7F, the value the level
                ' setter uses for 0%, then set the DAP_BEHC enable bit and cutoff, then ramp back
                ' down to the stored level.
                If Value Then
                    'LEVEL UP
                    Dim DAP_BEHS_Reg As Short = ReadRegister(&H106)      'DAP_BEHS
                    DAP_Start = GetBitsValue(DAP_BEHS_Reg, 6, 7)
                    RampSignalValue(&H106, 6, 7, DAP_Start, &H7F, 5, 1) ' Register DAP_BEHS
                    'SET CUT OFF FREQ
                    Dim DAP_BEHC_Reg As Short
                    DAP_BEHC_Reg = ReadRegister(&H104)  'DAP_BEHC
                    ' DAP_BEHC is read again so the cutoff write keeps the enable bit just set.
                    WriteRegister(&H104, ReplaceBits(DAP_BEHC_Reg, &H1, 1, 0))  'enables bass enhencement
                    DAP_BEHC_Reg = ReadRegister(&H104)  'DAP_BEHC
                    WriteRegister(&H104, ReplaceBits(DAP_BEHC_Reg, BassEnhancement_CutOffFrequency, 3, 6))
                    'LEVEL DOWN
                    DAP_BEHS_Reg = ReadRegister(&H106)      'DAP_BEHS
                    ' For example, level 75 gives Round(25 * 1.27) = 32, so the field steps 127,
                    ' 122 ... 32 in steps of 5, with a 1 ms pause after each write.
                    RampSignalValue(&H106, 6, 7, &H7F, CShort(Math.Round((100 - BassEnhancement_Level) * 1.27)), 5, 1)
                Else
                    ' Disable sequence: ramp the level field up to &H7F, then clear the enable
                    ' bit. The field stays at &H7F, which is where the next enable ramp starts.
                    Dim DAP_BEHS_Reg As Short = ReadRegister(&H106)      'DAP_BEHS
                    DAP_Start = GetBitsValue(DAP_BEHS_Reg, 6, 7)
                    RampSignalValue(&H106, 6, 7, DAP_Start, &H7F, 5, 1)
                    Dim DAP_BEHC_Reg As Short
                    DAP_BEHC_Reg = ReadRegister(&H104)  'DAP_BEHC
                    WriteRegister(&H104, ReplaceBits(DAP_BEHC_Reg, &H0, 1, 0))  'disables Bass Enhancement
                End If
                BassEnhancement_Enabled = Value
                WriteAdvancedAudioXML()
            End Set
        End Property

        ''' <summary>
        ''' Maps a 0..100 percentage inversely onto the 7-bit DAP_BEHS field as Round((100 - level)
        ''' * 1.27). So 100 gives 0, 0 gives 127, 10 gives 114, and 50 gives 63.5, which
        ''' Math.Round's round-half-to-even turns into 64.
        ''' </summary>
        Public Shared Property BassEnhancementLevel() As Byte
            'MIN = 0%
            'MAX = 100%
            Get
                Return BassEnhancement_Level
            End Get
            Set(ByVal Value As Byte)
                Dim DAP_Start As Short
                'CHECK_VALUE_BOUNDS
                Dim BassEnhancement_Level_Tmp As Short = Value
                If Value < 0 Then
                    BassEnhancement_Level_Tmp = 0
                End If
                ' Values above 100 are stored and applied as 100.
                If Value > 100 Then
                    BassEnhancement_Level_Tmp = 100
                End If
                Dim DAP_BEHS_Reg As Short = ReadRegister(&H106)      'DAP_BEHS
                DAP_Start = GetBitsValue(DAP_BEHS_Reg, 6, 7)
                Dim DAP_BEHS_End As Short = CShort(Math.Round((100 - BassEnhancement_Level_Tmp) * 1.27))
                ' Ramps from the field's current value, not from the stored level, so hardware and
                ' field agree even if the register changed elsewhere.
                RampSignalValue(&H106, 6, 7, DAP_Start, DAP_BEHS_End, 5, 1)
                BassEnhancement_Level = CByte(BassEnhancement_Level_Tmp)
                WriteAdvancedAudioXML()
            End Set
        End Property


        'SOUND PROCESSING MODE
        Public Shared Property SoundProcessingMode() As SOUND_PROCESSING_MODE
            Get
                Return SoundProcessing_Mode
            End Get
            Set(ByVal Value As SOUND_PROCESSING_MODE)
                'ENABLE EQUALIZER
                Dim DAP_Ctrl As Short = ReadRegister(&H108)  '&H108 DAP Control
                ' The mode number goes straight into bits 1..0 of &H108.
                WriteRegister(&H108, ReplaceBits(DAP_Ctrl, Value, 2, 1)) 'EQ_MOD

                'SET EQ VALUES
                If Value = SOUND_PROCESSING_MODE.TONE_CONTROL_MODE Then
                    SetEQBandVolume(&H116, ToneControl_Bass)        'DAP_BC
                    SetEQBandVolume(&H11E, ToneControl_Trebble)     'DAP_TC
                ElseIf Value = SOUND_PROCESSING_MODE.GRAPHIC_EQUALIZER_MODE Then
                    SetEQBandVolume(&H116, GraphicEQ_Band0)         'DAP_FV0
                    SetEQBandVolume(&H118, GraphicEQ_Band1)         'DAP_FV1
                    SetEQBandVolume(&H11A, GraphicEQ_Band2)         'DAP_FV2
                    SetEQBandVolume(&H11C, GraphicEQ_Band3)         'DAP_FV3
                    SetEQBandVolume(&H11E, GraphicEQ_Band4)         'DAP_FV4
                End If
                SoundProcessing_Mode = Value
                WriteAdvancedAudioXML()
            End Set
        End Property


        'TONE CONTROL MODE
        'MIN = -50 dB
        'MAX = +50 dB
        Public Shared Property ToneControlBass() As Short
            Get
                Return ToneControl_Bass
            End Get
            Set(ByVal Value As Short)
                ' Values are clamped to -50..+50 and written at once whatever the current mode;
                ' &H116 is also GraphicEQBand0's register, so the value set last is what the chip
                ' holds.
                If Value < -50 Then
                    ToneControl_Bass = -50
                ElseIf Value > 50 Then
                    ToneControl_Bass = 50
                Else
                    ToneControl_Bass = Value
                End If
                SetEQBandVolume(&H116, ToneControl_Bass)    'DAP_BC
                WriteAdvancedAudioXML()
            End Set
        End Property

        Public Shared Property ToneControlTrebble() As Short
            Get
                Return ToneControl_Trebble
            End Get
            Set(ByVal Value As Short)
                ' Clamped like bass; &H11E is shared with GraphicEQBand4.
                If Value < -50 Then
                    ToneControl_Trebble = -50
                ElseIf Value > 50 Then
                    ToneControl_Trebble = 50
                Else
                    ToneControl_Trebble = Value
                End If
                SetEQBandVolume(&H11E, ToneControl_Trebble)     'DAP_TC
                WriteAdvancedAudioXML()
            End Set
        End Property

        'GRAPHIC EQUALIZER MODE
        'MIN = -50 dB
        'MAX = +50 dB
        Public Shared Property GraphicEQBand0() As Short
            Get
                Return GraphicEQ_Band0
            End Get
            Set(ByVal Value As Short)
                ' Clamped to -50..+50 and written at once; &H116 is shared with ToneControlBass.
                If Value < -50 Then
                    GraphicEQ_Band0 = -50
                ElseIf Value > 50 Then
                    GraphicEQ_Band0 = 50
                Else
                    GraphicEQ_Band0 = Value
                End If
                SetEQBandVolume(&H116, GraphicEQ_Band0)         'DAP_FV0
                WriteAdvancedAudioXML()
            End Set
        End Property

        Public Shared Property GraphicEQBand1() As Short
            Get
                Return GraphicEQ_Band1
            End Get
            Set(ByVal Value As Short)
                ' Band 1 writes &H118, which no tone-control setting uses.
                If Value < -50 Then
                    GraphicEQ_Band1 = -50
                ElseIf Value > 50 Then
                    GraphicEQ_Band1 = 50
                Else
                    GraphicEQ_Band1 = Value
                End If
                SetEQBandVolume(&H118, GraphicEQ_Band1)         'DAP_FV1
                WriteAdvancedAudioXML()
            End Set
        End Property

        Public Shared Property GraphicEQBand2() As Short
            Get
                Return GraphicEQ_Band2
            End Get
            Set(ByVal Value As Short)
                ' Band 2 writes &H11A.
                If Value < -50 Then
                    GraphicEQ_Band2 = -50
                ElseIf Value > 50 Then
                    GraphicEQ_Band2 = 50
                Else
                    GraphicEQ_Band2 = Value
                End If
                SetEQBandVolume(&H11A, GraphicEQ_Band2)         'DAP_FV2
                WriteAdvancedAudioXML()
            End Set
        End Property

        Public Shared Property GraphicEQBand3() As Short
            Get
                Return GraphicEQ_Band3
            End Get
            Set(ByVal Value As Short)
                ' Band 3 writes &H11C.
                If Value < -50 Then
                    GraphicEQ_Band3 = -50
                ElseIf Value > 50 Then
                    GraphicEQ_Band3 = 50
                Else
                    GraphicEQ_Band3 = Value
                End If
                SetEQBandVolume(&H11C, GraphicEQ_Band3)         'DAP_FV3
                WriteAdvancedAudioXML()
            End Set
        End Property

        Public Shared Property GraphicEQBand4() As Short
            Get
                Return GraphicEQ_Band4
            End Get
            Set(ByVal Value As Short)
                ' &H11E is shared with ToneControlTrebble.
                If Value < -50 Then
                    GraphicEQ_Band4 = -50
                ElseIf Value > 50 Then
                    GraphicEQ_Band4 = 50
                Else
                    GraphicEQ_Band4 = Value
                End If
                SetEQBandVolume(&H11E, GraphicEQ_Band4)         'DAP_FV4
                WriteAdvancedAudioXML()
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Private so the class cannot be instantiated; every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Marshalled into an unmanaged buffer for the driver. The fields are laid out in declaration
    ''' order, and dummy pads the structure to four Shorts.
    ''' </summary>
    Private Structure CODEC_MODIFY_REG_PARAM_IN
        Dim Register As Short
        Dim ClearMask As Short
        Dim BitFieldValue As Short
        Dim dummy As Short
    End Structure

    ''' <summary>
    ''' Four bytes in total: the register number followed by a padding Short, matching the 4-byte
    ''' input ReadRegister sends.
    ''' </summary>
    Private Structure CODEC_READ_REG_PARAM_IN
        Public Register As Short
        Dim dummy As Short
    End Structure

    ''' <summary>
    ''' Read from the first two bytes of ReadRegister's 4-byte output buffer.
    ''' </summary>
    Private Structure CODEC_READ_REG_PARAM_OUT
        Public Value As Short
    End Structure

    ''' <summary>
    ''' Register then value, four bytes, matching WriteRegister's input length.
    ''' </summary>
    Private Structure CODEC_WRITE_REG_PARAM_IN
        Public Register As Short
        Public Value As Short
    End Structure

    ''' <summary>
    ''' Defaults used before Microphone.XML is read; ReadMicrophoneXML sets the same dB_20 when the
    ''' file is missing.
    ''' </summary>
    Private Shared MIC_Gain As MICROPHONE_GAIN = MICROPHONE_GAIN.dB_20
    Private Shared MicGainTMP As MICROPHONE_GAIN = MICROPHONE_GAIN.dB_0 ' workaround to preserve MIC Gain when headset is unplugged to avoid 40+dB feedback loops

    ''' <summary>
    ''' ADC gain and range reduction are not stored in Microphone.XML; MicrophoneVolume recomputes
    ''' them from the volume.
    ''' </summary>
    Private Shared ADC_Gain As Byte = 3
    Private Shared ADC_Volume_Range_Reduction As Boolean = True
    ''' <summary>
    ''' Starts False; InternalMicrophoneInit relies on the ADCThroughDAP setter seeing a real change
    ''' to run its True branch.
    ''' </summary>
    Private Shared ADC_Through_DAP As Boolean = False

    Private Shared Microphone_Volume As Byte = 90
    ''' <summary>
    ''' Only stored and persisted here; no register in this class is written from it.
    ''' </summary>
    Private Shared USB_Microphone_Volume As Integer = 90

    ''' <summary>
    ''' Rewrites Microphone.XML with the internal microphone's volume, gain and routing, and the USB
    ''' microphone's volume.
    ''' </summary>
    Private Shared Sub WriteMicrophoneXML()
        If SoundChip.FromFormInit Then
            Exit Sub
        End If
        Try
            Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "Microphone.XML")
            Dim writerSettings As New Xml.XmlWriterSettings
            With writerSettings
                .Indent = True
                .ConformanceLevel = Xml.ConformanceLevel.Auto
                .OmitXmlDeclaration = True
            End With
            Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(filePath, writerSettings)
                writer.WriteStartElement("config")
                writer.WriteStartElement("InternalMicrophone")
                writer.WriteAttributeString("Volume", Convert.ToString(Microphone_Volume))
                ' While volume 0 has forced the gain to dB_0 and stashed the real gain in
                ' MicGainTMP, the stashed gain is saved instead. For example, gain dB_30 then
                ' volume 0 leaves MIC_Gain at dB_0 and MicGainTMP at dB_30, and the file keeps
                ' dB_30.
                writer.WriteAttributeString("Gain", Convert.ToString(If(MIC_Gain = MICROPHONE_GAIN.dB_0 AndAlso MicGainTMP <> MICROPHONE_GAIN.dB_0, MicGainTMP, MIC_Gain)))
                writer.WriteAttributeString("ThroughDAP", Convert.ToString(ADC_Through_DAP))
                writer.WriteEndElement()
                writer.WriteStartElement("USBMicrophone")
                writer.WriteAttributeString("Volume", Convert.ToString(USB_Microphone_Volume))
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.Close()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads microphone settings from Microphone.XML, or sets and writes defaults when the file is
    ''' missing. An error ends the read silently, keeping the values read so far.
    ''' </summary>
    Private Shared Sub ReadMicrophoneXML()
        Try
            Dim filePath As String = System.IO.Path.Combine(Utilities.UserDirectory, "Microphone.XML")
            'VERIFY FILE EXISTS
            If System.IO.File.Exists(filePath) = False Then
                MIC_Gain = MICROPHONE_GAIN.dB_20
                Microphone_Volume = 90
                ADC_Through_DAP = False
                USB_Microphone_Volume = 90
                WriteMicrophoneXML()
                Exit Try
            End If
            'READ
            Using xmlReader As New Xml.XmlTextReader(filePath)
            While xmlReader.Read
                If xmlReader.NodeType = Xml.XmlNodeType.Element Then
                    If xmlReader.Name = "InternalMicrophone" Then
                        ' Positional read: Volume, Gain and ThroughDAP must stay in the order
                        ' WriteMicrophoneXML writes them.
                        xmlReader.MoveToFirstAttribute()
                        Microphone_Volume = CType(xmlReader.Value, Byte)
                        xmlReader.MoveToNextAttribute()
                        MIC_Gain = CType(xmlReader.Value, MICROPHONE_GAIN)
                        xmlReader.MoveToNextAttribute()
                        ADC_Through_DAP = CType(xmlReader.Value, Boolean)
                    End If
                    If xmlReader.Name = "USBMicrophone" Then
                        xmlReader.MoveToFirstAttribute()
                        USB_Microphone_Volume = CType(xmlReader.Value, Integer)
                    End If
                End If
            End While
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the microphone settings to the chip. Gain is applied before volume so a stored
    ''' volume of 0 can stash that gain.
    ''' </summary>
    Public Shared Sub InternalMicrophoneInit(ByVal ReadXML As Boolean) 'On Form Load or After Reset
        If ReadXML Then
            ReadMicrophoneXML()
        End If
        ' If the loaded volume is 0, the next line's setter moves this gain into MicGainTMP and
        ' forces dB_0.
        MicrophoneGain = MIC_Gain
        MicrophoneVolume = Microphone_Volume
        ' The ADCThroughDAP setter returns early when the value is unchanged. Clearing the field
        ' when the saved value is True makes it run its True branch. A saved False returns at
        ' once, leaving profile and routing as they are.
        Dim ThroughDAP As Boolean = ADC_Through_DAP
        If ThroughDAP Then ADC_Through_DAP = False
        ADCThroughDAP = ThroughDAP
    End Sub

    'MICROPHONE GAIN BOOST
    Public Shared Property MicrophoneGain() As MICROPHONE_GAIN
        Get
            Return MIC_Gain
        End Get
        Set(ByVal Value As MICROPHONE_GAIN)
            If Value > 3 Then Value = MICROPHONE_GAIN.dB_40
            Dim Register As Short = ReadRegister(&H2A)
            ' Only bits 1..0 change; the bias resistor bits 9..8 and voltage bits 6..4 in the same
            ' register are kept.
            Register = Register And &HFFFC 'clears the last two bits
            Register = Register Or Value
            WriteRegister(&H2A, Register)
            MIC_Gain = Value
            WriteMicrophoneXML()
        End Set
    End Property

    'USB MICROPHONE VOLUME
    Public Shared Property USBMicrophoneVolume() As Integer
        Get
            Return USB_Microphone_Volume
        End Get
        Set(ByVal Value As Integer)
            ' Only the upper bound is clamped.
            If Value > 100 Then
                Value = 100
            End If
            USB_Microphone_Volume = Value
            WriteMicrophoneXML()
        End Set
    End Property

    'INPUT SIGNAL VOLUME
    Public Shared Property MicrophoneVolume() As Byte
        Get
            Return Microphone_Volume
        End Get
        Set(ByVal Value As Byte)
            'CHECK_VALUE_BOUNDS
            Dim Microphone_Volume_Tmp As Byte
            ' Values above 100 are treated as 100.
            If Value > 100 Then
                Microphone_Volume_Tmp = 100
            ElseIf Value < 0 Then
                Microphone_Volume_Tmp = 0
            Else
                Microphone_Volume_Tmp = Value
            End If
            'MUTE INPUT SIGNAL
            ADCMute = True
            'SET GAIN
            If Microphone_Volume_Tmp = 0 Then
                'MUTE INPUT SIGNAL 
                ADCVolumeRangeReduction = True
                ' Volume 0 sets the ADC gain fields to 0 with range reduction on.
                ADCGain = 0
                ' The gain is stashed only when it is nonzero, so repeated volume-0 calls do not
                ' overwrite the stash with dB_0.
                If MicrophoneGain <> MICROPHONE_GAIN.dB_0 Then MicGainTMP = MicrophoneGain
                ' The stash is already set, so the XML write inside this setter saves the stashed
                ' gain rather than dB_0.
                MicrophoneGain = MICROPHONE_GAIN.dB_0
            Else
                'getting back the MicGain value
                If MicGainTMP <> MICROPHONE_GAIN.dB_0 Then
                    ' The gain is restored only if it is still dB_0. A gain chosen while muted
                    ' wins, and the stash is dropped.
                    If MicrophoneGain = MICROPHONE_GAIN.dB_0 Then
                        MicrophoneGain = MicGainTMP
                    End If
                    MicGainTMP = MICROPHONE_GAIN.dB_0
                End If
                If Microphone_Volume_Tmp <= 25 Then
                    ADCVolumeRangeReduction = True
                    ' Volumes 1..25 map to ADC gain 0..4 with range reduction on. For example
                    ' 15 gives 2, and 12 gives CByte(1.4) = 1.
                    ADCGain = CByte(Math.Max(0.0, (Microphone_Volume_Tmp - 5) / 5))
                Else
                    ' Above 25, range reduction is off and gain is (volume - 25) / 5. For example,
                    ' 100 gives 15, 37 gives CByte(2.4) = 2, and 28 gives CByte(0.6) = 1, so
                    ' 26..100 always stays within 0..15.
                    ADCVolumeRangeReduction = False
                    ADCGain = CByte((Microphone_Volume_Tmp - 25) / 5)
                End If
            End If
            'UNMUTE INPUT SIGNAL
            ADCMute = False
            Microphone_Volume = Microphone_Volume_Tmp
            WriteMicrophoneXML()
        End Set
    End Property

    'ADC_VOLUME
    Private Shared Property ADCGain() As Byte
        Get
            Return ADC_Gain
        End Get
        Set(ByVal Value As Byte)
            'CHECK_VALUE_BOUNDS
            Dim Value_Tmp As Byte
            ' The clamped 0..15 value is written to both 4-bit fields of &H20, bits 7..4 and 3..0.
            ' For example, 7 puts &H77 in the low byte.
            Dim Register As Short = ReadRegister(&H20)
            If Value > 15 Then
                Value_Tmp = 15
            ElseIf Value < 0 Then
                Value_Tmp = 0
            Else
                Value_Tmp = Value
            End If
            'UPDATE VALUE IN REGISTER
            Register = ReplaceBits(Register, Value_Tmp, 4, 7)
            Register = ReplaceBits(Register, Value_Tmp, 4, 3)
            WriteRegister(&H20, Register)
            ADC_Gain = Value
            WriteMicrophoneXML()
        End Set
    End Property

    Private Shared Property ADCVolumeRangeReduction() As Boolean
        Get
            Return ADC_Volume_Range_Reduction
        End Get
        Set(ByVal Value As Boolean)
            ' No register write or XML rewrite happens when the value does not change.
            If ADC_Volume_Range_Reduction = Value Then
                Exit Property
            End If
            Dim Register As Short = ReadRegister(&H20)
            'UPDATE VALUE IN REGISTER
            If Value Then
                ' Range reduction is bit 8 of &H20, the same register that holds the ADC gain
                ' fields.
                Register = ReplaceBits(Register, &H1, 1, 8)
            Else
                Register = ReplaceBits(Register, &H0, 1, 8)
            End If
            WriteRegister(&H20, Register)
            ADC_Volume_Range_Reduction = Value
            WriteMicrophoneXML()
        End Set
    End Property

    ''' <summary>
    ''' Switches between the Microphone and I2S presets and reroutes the &amp;HA fields, with the
    ''' DAC muted throughout.
    ''' </summary>
    Public Shared Property ADCThroughDAP() As Boolean
        Get
            Return ADC_Through_DAP
        End Get
        Set(ByVal Value As Boolean) 'works only with the Microphone PROFILE
            ' An unchanged value does nothing, which is why InternalMicrophoneInit clears the
            ' field first.
            If ADC_Through_DAP = Value Then
                Exit Property
            End If
            'MUTE DAC
            DACMute = True
            'DIRECT_ADC_BYPASS
            Dim I2S1_CTRL As Short = ReadRegister(&HA)
            If Value Then
                'LOAD MICROPHONE PROFILE TO ENABLE DIRECT BYPASS
                AdvancedAudio.LoadProfileFromXML(PROFILES.Microphone)
                ' Bits 7..6 become 0, bits 1..0 become 3, and bits 5..4 become 1.
                I2S1_CTRL = ReplaceBits(I2S1_CTRL, &H0, 2, 7)    ' DISABLE DAC_DRC0
                I2S1_CTRL = ReplaceBits(I2S1_CTRL, &H3, 2, 1)    ' DISABLE AIF1_UL0
                I2S1_CTRL = ReplaceBits(I2S1_CTRL, &H1, 2, 5)    ' DISABLE AIF1_DL0
            Else
                'HERE WE ASSUME I2S PROFILE HAS BEEN USED
                AdvancedAudio.LoadProfileFromXML(PROFILES.I2S)
                ' Bits 7..6 become 1, bits 5..4 become 3, and bits 1..0 become 0. These are the
                ' same values for bits 7..6 and 5..4 that Enabled = True writes.
                I2S1_CTRL = ReplaceBits(I2S1_CTRL, &H1, 2, 7)    ' ENABLE DAC_DRC0
                I2S1_CTRL = ReplaceBits(I2S1_CTRL, &H3, 2, 5)    ' ENABLE AIF1_UL0
                I2S1_CTRL = ReplaceBits(I2S1_CTRL, &H0, 2, 1)    ' ENABLE AIF1_DL0
            End If
            'ENABLE OR DISABLE DIRECT BY PASS TO DISABLE I2S PROFILE
            WriteRegister(&HA, I2S1_CTRL)
            'UNMUTE DAC
            DACMute = False
            ADC_Through_DAP = Value
            WriteMicrophoneXML()
        End Set
    End Property

    'MICROPHONE BIAS 
    Public Shared Property MicrophoneBiasRezistor() As MICROPHONE_BIAS_RESISTOR
        Get
            ' Reads the chip directly; bias settings have no backing field and are not saved to
            ' XML.
            Dim Register As Short = ReadRegister(&H2A)
            ' For example, register &H0210 masks to &H200, which shifts to 2, giving BIAS_4K.
            Return CType(CByte((Register And &H300) >> 8), MICROPHONE_BIAS_RESISTOR)
        End Get
        Set(ByVal Value As MICROPHONE_BIAS_RESISTOR)
            Dim Register As Short = ReadRegister(&H2A)
            ' Clears only bits 9..8, keeping the gain and voltage fields.
            Register = Register And &HFCFF 'clears MBIAS bits (9-8)
            Register = Register Or (CShort(Value) << 8)
            WriteRegister(&H2A, Register)
        End Set
    End Property

    Public Shared Property MicrophoneBiasVoltage() As MICROPHONE_BIAS_VOLTAGE
        Get
            Dim Register As Short = ReadRegister(&H2A)
            ' For example, register &H0050 masks to &H50, which shifts to 5, giving VOL_2V50.
            Return CType(CByte((Register And &H70) >> 4), MICROPHONE_BIAS_VOLTAGE)
        End Get
        Set(ByVal Value As MICROPHONE_BIAS_VOLTAGE)
            Dim Register As Short = ReadRegister(&H2A)
            ' Clears only bits 6..4, keeping the gain and resistor fields.
            Register = Register And &HFF8F 'clears MVOL bits (6-4)
            Register = Register Or (CShort(Value) << 4)
            WriteRegister(&H2A, Register)
        End Set
    End Property

    ''' <summary>
    ''' Sends a bufferless control code on the driver handle; the result is discarded and exceptions
    ''' are swallowed.
    ''' </summary>
    Public Shared Sub Lock()
        Try
            Dim Result As Boolean = NativeMethods.DeviceIoControl(wav_drv, &H1D0010, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as Lock with a different control code.
    ''' </summary>
    Public Shared Sub Unlock()
        Try
            Dim Result As Boolean = NativeMethods.DeviceIoControl(wav_drv, &H1D0020, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reads a 16-bit codec register through the driver. Both unmanaged buffers are freed in
    ''' Finally, even when the call throws.
    ''' </summary>
    Public Shared Function ReadRegister(ByVal Register As Short) As Short
        Dim In_param As New CODEC_READ_REG_PARAM_IN
        Dim Out_param As New CODEC_READ_REG_PARAM_OUT
        Dim buffer_p_in As IntPtr = Marshal.AllocHGlobal(4)
        Dim buffer_p_out As IntPtr = Marshal.AllocHGlobal(4)
        Try
            In_param.Register = Register
            Marshal.StructureToPtr(In_param, buffer_p_in, False)
            Dim Result As Boolean = NativeMethods.DeviceIoControl(wav_drv, &H1D0040, buffer_p_in, 4, buffer_p_out, 4, IntPtr.Zero, IntPtr.Zero)
            ' When the call reports failure, Out_param keeps its default and 0 is returned.
            ' Read-modify-write callers then build their new value on 0.
            If Result Then
                Out_param = CType(Marshal.PtrToStructure(buffer_p_out, Out_param.GetType), CODEC_READ_REG_PARAM_OUT)
            End If
        Catch ex As Exception
        Finally
            Marshal.FreeHGlobal(buffer_p_out)
            Marshal.FreeHGlobal(buffer_p_in)
        End Try
        Return Out_param.Value
    End Function

    ''' <summary>
    ''' Writes a 16-bit codec register through the driver; the result is not checked, so a failed
    ''' write goes unnoticed.
    ''' </summary>
    Public Shared Sub WriteRegister(ByVal Register As Short, ByVal Value As Short)
        Dim In_param As CODEC_WRITE_REG_PARAM_IN
        Dim buffer_p_in As IntPtr = Marshal.AllocHGlobal(4)
        Try
            In_param.Register = Register
            In_param.Value = Value
            Marshal.StructureToPtr(In_param, buffer_p_in, False)
            Dim Result As Boolean = NativeMethods.DeviceIoControl(wav_drv, &H1D0080, buffer_p_in, 4, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception
        Finally
            Marshal.FreeHGlobal(buffer_p_in)
        End Try
    End Sub

    ''' <summary>
    ''' Passes register, clear mask and field value to the driver in one control call, instead of a
    ''' separate read and write.
    ''' </summary>
    Public Shared Sub ModifyRegister(ByVal Register As Short, ByVal ClearMask As Short, ByVal BitFieldValue As Short)
        Dim In_param As New CODEC_MODIFY_REG_PARAM_IN
        Dim buffer_p_in As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(In_param))
        Try
            In_param.Register = Register
            In_param.ClearMask = ClearMask
            In_param.BitFieldValue = BitFieldValue
            Marshal.StructureToPtr(In_param, buffer_p_in, False)
            Dim Result As Boolean = NativeMethods.DeviceIoControl(wav_drv, &H1D0100, buffer_p_in, 4, IntPtr.Zero, 0, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception
        Finally
            Marshal.FreeHGlobal(buffer_p_in)
        End Try
    End Sub


    ''' <summary>
    ''' Extracts Length bits whose highest bit is Position. For example, GetBitsValue(&amp;H000C, 3,
    ''' 2) shifts right by 2 and masks with 3, giving 3, which is how DACMute checks bits 3..2.
    ''' </summary>
    Public Shared Function GetBitsValue(ByVal RegValue As Short, ByVal Position As Short, ByVal Length As Short) As Short
        ' (2 << (Length - 1)) - 1 is 2^Length - 1; for example, Length 7 gives 127.
        Dim BitMask As Integer = (2 << (Length - 1)) - 1
        Dim Value As Short = (RegValue >> (CShort(Position - Length) + 1)) And BitMask
        Return Value
    End Function

    ''' <summary>
    ''' Returns OriginalValue with the Length-bit field ending at bit Position replaced by Bits. For
    ''' example, ReplaceBits(&amp;H00FF, 1, 2, 5) uses mask &amp;H30 and field &amp;H10, giving
    ''' &amp;HDF.
    ''' </summary>
    Public Shared Function ReplaceBits(ByVal OriginalValue As Short, ByVal Bits As Short, ByVal Length As Short, ByVal Position As Short) As Short
        If Position > 15 Then
            Throw New ArgumentOutOfRangeException(String.Format("The position {0} is out of range for a 16 bit integer.", Position))
        End If
        Dim PositionIndex As Integer
        Dim PositionMask As Integer
        ' The bound is 2^(Position + 1), for example 128 at position 6. Bits is not masked to
        ' Length, so callers must pass values that fit the field.
        Dim lMaxBitValue As Integer = 2 << Position
        If Bits > lMaxBitValue Then
            Throw New ArgumentOutOfRangeException(String.Format("The bits {0} must be smaler than or equal to {1}.", Bits, lMaxBitValue))
        End If
        Dim BitMask As Integer = (2 << (Length - 1)) - 1
        PositionIndex = (Position - Length) + 1
        BitMask <<= PositionIndex
        Dim BitField As Short
        ' And &HF keeps the shift count within 0..15.
        BitField = (Bits << (PositionIndex And &HF))
        PositionMask = ((OriginalValue) And Not (BitMask)) Or BitField
        Return PositionMask
    End Function


    ''' <summary>
    ''' Steps a register field from InitialValue toward FinalValue by Interval, writing each step
    ''' and sleeping SleepTime ms after it. For example, 127 to 32 in steps of 5 gives 20 writes.
    ''' </summary>
    Public Shared Sub RampSignalValue(ByRef regAddress As Short, ByVal Position As Short, ByVal Length As Short, ByRef InitialValue As Short, ByRef FinalValue As Short, ByVal Interval As Short, Optional ByVal SleepTime As Short = 5)
        Dim NewValue As Short
        ' The other bits of the register come from this single read for every step.
        Dim RegValue As Short = ReadRegister(regAddress)
        Dim tmpValue As Short

        ' Interval must be positive; the decreasing branch negates it.
        If InitialValue <= FinalValue Then
            'VALUE INCREASES IN TIME
            For tmpValue = InitialValue To FinalValue Step Interval
                NewValue = ReplaceBits(RegValue, tmpValue, Length, Position)
                WriteRegister(regAddress, NewValue)
                Thread.Sleep(SleepTime)
            Next
        Else
            'VALUE DECREASES IN TIME
            For tmpValue = InitialValue To FinalValue Step -Interval
                NewValue = ReplaceBits(RegValue, tmpValue, Length, Position)
                WriteRegister(regAddress, NewValue)
                Thread.Sleep(SleepTime)
            Next
        End If
        ' A VB For counter ends one step past the last value it ran, so this test is true after
        ' either loop and FinalValue is always written. For example, 30 to 127 writes 30..125, the
        ' counter ends at 130, and then 127 is written.
        If tmpValue <> FinalValue Then
            NewValue = ReplaceBits(RegValue, FinalValue, Length, Position)
            WriteRegister(regAddress, NewValue)
        End If
    End Sub

    ''' <summary>
    ''' Maps a -50..+50 dB setting onto the 0..95 register scale and writes it into bits 6..0 of the
    ''' given EQ register.
    ''' </summary>
    Public Shared Sub SetEQBandVolume(ByRef regAddress As Short, ByVal Volume As Short)
        'SET EQ VALUES
        'INPUT RANGE -50 ... +50 dB
        'FROM AIC3262 REG MAP
        '0111 0000 SELECTS MIN GAIN
        '1001 0101 SELECTS MAX GAIN
        'FROM VALUE IN RANGE FROM 0 TO 95
        Dim DAP_FV_Reg As Short
        Dim OutputVal As Short
        'CONVERT INPUT RANGE {-50, +50} dB TO OUTPUT RANGE {0, 95}
        If Volume < -50 Then
            OutputVal = 0
        ElseIf Volume > 50 Then
            OutputVal = 95
        Else
            ' (50 + Volume) * 0.95, rounded down. For example, 0 dB gives Floor(47.5) = 47, and
            ' +50 dB gives 95.
            OutputVal = CType(Math.Floor((50 + Volume) * 0.95), Short)
        End If
        DAP_FV_Reg = ReadRegister(regAddress)
        WriteRegister(regAddress, ReplaceBits(DAP_FV_Reg, OutputVal, 7, 6))
    End Sub

    ''' <summary>
    ''' Headphone mute is bit 4 of &amp;H24. ADCMute uses bit 0 of the same register, and each
    ''' setter changes only its own bit.
    ''' </summary>
    Friend Shared Property HeadphonesMute() As Boolean
        Get
            Dim DAC_MUTE_CTRL As Short = ReadRegister(&H24)
            Return CType(((DAC_MUTE_CTRL >> 4) And &H1), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            Dim DAC_MUTE_CTRL As Short = ReadRegister(&H24)
            If Value Then
                DAC_MUTE_CTRL = DAC_MUTE_CTRL Or &H10
            Else
                DAC_MUTE_CTRL = DAC_MUTE_CTRL And Not (&H10)
            End If
            WriteRegister(&H24, DAC_MUTE_CTRL)
        End Set
    End Property

    ''' <summary>
    ''' True only when both bits 3..2 of &amp;HE are set; the setter sets or clears both together.
    ''' Enabled and ADCThroughDAP wrap their routing changes with it.
    ''' </summary>
    Friend Shared Property DACMute() As Boolean
        Get
            Dim DAC_MVOL_CTRL As Short = ReadRegister(&HE)
            If GetBitsValue(DAC_MVOL_CTRL, 3, 2) = 3 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim DAC_MVOL_CTRL As Short = ReadRegister(&HE)
            If Value Then
                WriteRegister(&HE, ReplaceBits(DAC_MVOL_CTRL, &H3, 2, 3))
            Else
                WriteRegister(&HE, ReplaceBits(DAC_MVOL_CTRL, &H0, 2, 3))
            End If
        End Set
    End Property

    ''' <summary>
    ''' ADC mute is bit 0 of &amp;H24, read with GetBitsValue(reg, 0, 1).
    ''' </summary>
    Friend Shared Property ADCMute() As Boolean
        Get
            Dim ADC_DSP_CTRL As Short = ReadRegister(&H24)
            If GetBitsValue(ADC_DSP_CTRL, 0, 1) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim ADC_DSP_CTRL As Short = ReadRegister(&H24)
            If Value Then
                WriteRegister(&H24, ReplaceBits(ADC_DSP_CTRL, &H1, 1, 0))
            Else
                WriteRegister(&H24, ReplaceBits(ADC_DSP_CTRL, &H0, 1, 0))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs once, before the first access to any shared member of SoundChip. It opens the wave
    ''' driver with read and write access (&amp;HC0000000 is GENERIC_READ Or GENERIC_WRITE) and
    ''' stores the handle in wav_drv.
    ''' </summary>
    Shared Sub New() 'STATIC CONSTRUCTOR
        'MUST ALWAYS BE CALLED TO ENSURE ALL REG SETTINGS ARE INITIALIZED
        wav_drv = NativeMethods.CreateFile(WAV_DRV_NAME, &HC0000000, FileShare.Read Or FileShare.Write, Nothing, FileMode.Open, 0, Nothing)
    End Sub

End Class
