' Keeps the per-device simulation settings (Braille keystroke profile, delays, maximum clipboard
' sizes, HID keyboard layout) for each trusted Bluetooth device and for one USB entry, and stores
' them all in one XML file in the user folder. getAllPairedDevices and getPairedDevice build
' instances from the Bluetooth device list and call readXML on each, so fields keep their defaults
' until a matching entry is found. WriteToFile rewrites the whole file from a list, such as one
' built by getAllPairedDevices. An instance whose BTdev is Nothing stands for the USB device: it
' is written under USBDevices, named with the USB string and assigned the usb channel. CompareTo
' orders lists by assigned channel, then by name.
Imports System.Collections.Generic
Imports System.Text

Partial Class BrailleDisplayMode


    Friend Class BTDeviceProps
        Implements IComparable(Of BTDeviceProps)

        ''' <summary>
        ''' Nothing marks the USB entry; every method branches on this to choose between the
        ''' BTDevices and USBDevices parts of the file and between Bluetooth and usb channels.
        ''' </summary>
        Public BTdev As ProntoLib.Bluetooth.BluetoothDevice = Nothing

        ''' <summary>
        ''' Defaults used when the XML file or a matching entry is missing; readXML overwrites all
        ''' six together when it finds this device's element.
        ''' </summary>
        Public BrlSimProfile As String = "default"
        Public BrlSimDelay As Integer = 50
        Public BrlSimMaxsize As Integer = 10000
        Public HidSimKbdLayout As String = str.HIDKbdLayoutDefault
        Public HidSimDelay As Integer = 60
        Public HidSimMaxsize As Integer = 10000

        ''' <summary>
        ''' One shared file for every device. WriteToFile deletes and recreates it, and readXML
        ''' reads it as UTF-16 to match the declaration WriteToFile writes.
        ''' </summary>
        Private Shared ReadOnly XML_filename As String = Strings.Pathes.User + "\BDM_KeySim.xml"

        ' ------------------


        Friend Shared Function getAllPairedDevices() As List(Of BTDeviceProps)
            ' gets all devices which have been paired and trusted
            Dim dev As BTDeviceProps
            Dim lst As New List(Of BTDeviceProps)

            ' Only trusted devices get an entry. Each one reads the file separately, so the file
            ' is parsed once per device plus once for USB.
            For Each dev_av As KeyValuePair(Of Long, ProntoLib.Bluetooth.BluetoothDevice) In ProntoLib.Bluetooth.Devices
                If dev_av.Value.Trusted = True Then
                    dev = New BTDeviceProps
                    dev.BTdev = dev_av.Value
                    dev.readXML()

                    lst.Add(dev)
                    dev = Nothing
                End If
            Next

            ' always add usb device!
            dev = New BTDeviceProps
            ' The USB entry is added unconditionally, so the list is never empty and holds one
            ' item built without a Bluetooth device.
            dev.readXML()
            lst.Add(dev)
            ' Sort uses CompareTo: devices on a channel come first in channel order, the others
            ' follow by name.
            lst.Sort()
            Return lst
        End Function

        ''' <summary>
        ''' For usb, returns the USB entry with no Bluetooth lookup. Otherwise it returns the first
        ''' trusted device whose name equals the name the library reports for the channel. Matching
        ''' is by name, so two trusted devices sharing a name resolve to whichever is enumerated
        ''' first.
        ''' </summary>
        Friend Shared Function getPairedDevice(ByVal channel As ProntoLib.BrailleDisplayMode.Channels) As BTDeviceProps
            ' gets the first device paired with that channel and which has been trusted
            Dim devname As String = ProntoLib.BrailleDisplayMode.GetDeviceName(channel)

            If channel = ProntoLib.BrailleDisplayMode.Channels.usb Then
                Dim lst As New BTDeviceProps
                lst.readXML()
                Return lst
            Else
                For Each dev_av As KeyValuePair(Of Long, ProntoLib.Bluetooth.BluetoothDevice) In ProntoLib.Bluetooth.Devices
                    If dev_av.Value.Trusted = True Then
                        If devname = dev_av.Value.Name Then
                            Dim dev_dev As New BTDeviceProps
                            dev_dev.BTdev = dev_av.Value
                            dev_dev.readXML()
                            Return dev_dev
                        End If
                    End If
                Next
            End If
            ' Nothing when no trusted device carries the channel's name; the keySim start methods
            ' check for this.
            Return Nothing
        End Function


        ''' <summary>
        ''' Builds the whole document in memory before touching the disk, so an error while building
        ''' leaves the existing file as it is. Layout: root BDM_BTDeviceSettings, with BTDevices
        ''' holding one BTD element per Bluetooth entry keyed by address, and USBDevices holding the
        ''' USB settings.
        ''' </summary>
        Public Shared Function WriteToFile(ByVal HostDevices As List(Of BTDeviceProps)) As Boolean
            ' writes the list to the file (overwrite)
            Dim bDev As BTDeviceProps
            Dim rv As Boolean = False
            Dim xmlDoc As New Xml.XmlDocument
            Dim xmlDecl As Xml.XmlDeclaration
            xmlDecl = xmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            xmlDoc.AppendChild(xmlDecl)
            ' defines <BDM_BTDeviceSettings><BTDevices>????</BTDevices><USBDevices>????</USBDevices></BDM_BTDeviceSettings>
            Dim deSettings As Xml.XmlElement
            deSettings = xmlDoc.CreateElement("BDM_BTDeviceSettings")
            xmlDoc.AppendChild(deSettings)

            ' Devices-Element
            Dim deBTDevices As Xml.XmlElement
            deBTDevices = xmlDoc.CreateElement("BTDevices")
            deSettings.AppendChild(deBTDevices)
            For Each bDev In HostDevices
                ' Entries are matched back to devices by the address string, the same form readXML
                ' compares against.
                If Not bDev.BTdev Is Nothing Then
                    ' for each bluetooth device a subelement <BTD addr="..." ... /> is added
                    Dim deBTD As Xml.XmlElement
                    deBTD = xmlDoc.CreateElement("BTD")
                    deBTD.SetAttribute("addr", bDev.BTdev.Address.ToString)
                    deBTD.SetAttribute("BrlSimProfile", bDev.BrlSimProfile)
                    deBTD.SetAttribute("BrlSimDelay", bDev.BrlSimDelay.ToString)
                    deBTD.SetAttribute("BrlSimMaxsize", bDev.BrlSimMaxsize.ToString)
                    deBTD.SetAttribute("HidSimKbdLayout", bDev.HidSimKbdLayout)
                    deBTD.SetAttribute("HidSimDelay", bDev.HidSimDelay.ToString)
                    deBTD.SetAttribute("HidSimMaxsize", bDev.HidSimMaxsize.ToString)

                    ' readXML never reads the inner text; only the attributes carry settings.
                    deBTD.InnerText = "Hollodari"

                    deBTDevices.AppendChild(deBTD)
                End If
            Next

            Dim deUSBDevices As Xml.XmlElement
            deUSBDevices = xmlDoc.CreateElement("USBDevices")
            deSettings.AppendChild(deUSBDevices)

            ' Only the first USB entry in the list is written, because Exit For skips any later
            ' ones. This matches readXML, which reads only the first USBD element.
            For Each bDev In HostDevices
                If bDev.BTdev Is Nothing Then
                    Dim deUSB As Xml.XmlElement
                    deUSB = xmlDoc.CreateElement("USBD")
                    deUSB.SetAttribute("BrlSimProfile", bDev.BrlSimProfile)
                    deUSB.SetAttribute("BrlSimDelay", bDev.BrlSimDelay.ToString)
                    deUSB.SetAttribute("BrlSimMaxsize", bDev.BrlSimMaxsize.ToString)
                    deUSB.SetAttribute("HidSimKbdLayout", bDev.HidSimKbdLayout)
                    deUSB.SetAttribute("HidSimDelay", bDev.HidSimDelay.ToString)
                    deUSB.SetAttribute("HidSimMaxsize", bDev.HidSimMaxsize.ToString)
                    deUSBDevices.AppendChild(deUSB)
                    Exit For
                End If
            Next

            ' Any exception from the delete or the save is caught, and the only sign of it is the
            ' False result.
            Try
                If System.IO.File.Exists(XML_filename) Then
                    System.IO.File.Delete(XML_filename)
                End If
                xmlDoc.Save(XML_filename)
                rv = True
            Catch ex As Exception
            End Try
            Return rv
        End Function

        ''' <summary>
        ''' Fills this instance's fields from the file. The defaults stay when the file is absent or
        ''' unparsable, when the root has another name, or when there is no entry for this device. A
        ''' Bluetooth instance searches only the first BTDevices element for a BTD whose addr equals
        ''' its address. A USB instance takes the first USBD inside the first USBDevices element.
        ''' </summary>
        Public Sub readXML()
            ' reads the device settings from the xml-file
            Dim xmlDoc As New Xml.XmlDocument
            If System.IO.File.Exists(XML_filename) Then
                Dim sr As New System.IO.StreamReader(XML_filename, System.Text.Encoding.Unicode)
                Dim xml As String = sr.ReadToEnd()
                sr.Close()
                Try
                    xmlDoc.LoadXml(xml)
                Catch ex As Exception
                    Exit Sub
                End Try
            Else
                Exit Sub
            End If

            Dim DocElm As Xml.XmlElement
            Dim nodeDevice, nodeUSB As Xml.XmlElement
            DocElm = xmlDoc.DocumentElement
            If DocElm Is Nothing Then Exit Sub
            If DocElm.Name <> "BDM_BTDeviceSettings" Then Exit Sub

            For Each nodeDevice In DocElm.ChildNodes
                If Not BTdev Is Nothing Then
                    If nodeDevice.Name = "BTDevices" Then
                        Dim n As Xml.XmlElement
                        For Each n In nodeDevice.ChildNodes
                            If n.Name = "BTD" Then
                                If n.GetAttribute("addr") = BTdev.Address.ToString() Then
                                    ' GetAttribute returns an empty string for a missing
                                    ' attribute, so an element lacking some attributes replaces
                                    ' those defaults with empty text, or with whatever read_int
                                    ' makes of it.
                                    BrlSimProfile = n.GetAttribute("BrlSimProfile")
                                    BrlSimDelay = Strings.read_int(n.GetAttribute("BrlSimDelay"))
                                    BrlSimMaxsize = Strings.read_int(n.GetAttribute("BrlSimMaxsize"))
                                    HidSimKbdLayout = n.GetAttribute("HidSimKbdLayout")
                                    HidSimDelay = Strings.read_int(n.GetAttribute("HidSimDelay"))
                                    HidSimMaxsize = Strings.read_int(n.GetAttribute("HidSimMaxsize"))
                                    Exit Sub
                                End If
                            End If
                        Next
                        ' Leaving after the first BTDevices element keeps the defaults when the
                        ' address is not listed there.
                        Exit For
                    End If
                ElseIf BTdev Is Nothing Then
                    If nodeDevice.Name = "USBDevices" Then
                        For Each nodeUSB In nodeDevice.ChildNodes
                            If nodeUSB.Name = "USBD" Then
                                BrlSimProfile = nodeUSB.GetAttribute("BrlSimProfile")
                                BrlSimDelay = Strings.read_int(nodeUSB.GetAttribute("BrlSimDelay"))
                                BrlSimMaxsize = Strings.read_int(nodeUSB.GetAttribute("BrlSimMaxsize"))
                                HidSimKbdLayout = nodeUSB.GetAttribute("HidSimKbdLayout")
                                HidSimDelay = Strings.read_int(nodeUSB.GetAttribute("HidSimDelay"))
                                HidSimMaxsize = Strings.read_int(nodeUSB.GetAttribute("HidSimMaxsize"))
                                Exit Sub
                            End If
                        Next
                        Exit For
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' The Bluetooth device name, or the localized USB string for the USB entry; CompareTo also
        ''' uses it as the second sort key.
        ''' </summary>
        Public Function Name() As String
            If Not BTdev Is Nothing Then
                Return BTdev.Name
            End If
            Return str.usb
        End Function

        ''' <summary>
        ''' Checks the four Bluetooth channels in order and returns the first whose mapped device
        ''' name equals this device's name.
        ''' </summary>
        Public Function assignedChannel() As ProntoLib.BrailleDisplayMode.Channels
            ' returns the channel to which this device is assigned
            If BTdev Is Nothing Then Return ProntoLib.BrailleDisplayMode.Channels.usb
            Dim c As ProntoLib.BrailleDisplayMode.Channels
            For Each c In New ProntoLib.BrailleDisplayMode.Channels() {ProntoLib.BrailleDisplayMode.Channels.Bluetooth1, _
                ProntoLib.BrailleDisplayMode.Channels.Bluetooth2, ProntoLib.BrailleDisplayMode.Channels.Bluetooth3, _
                ProntoLib.BrailleDisplayMode.Channels.Bluetooth4}
                If ProntoLib.BrailleDisplayMode.GetDeviceName(c) = BTdev.Name Then Return c
            Next
            ' 0 means no Bluetooth channel carries this name; CompareTo raises it to 100 so such
            ' devices sort after those on channels with values 1 to 99.
            Return 0
        End Function


        ''' <summary>
        ''' Fills the BTDeviceInfo template's placeholders. With the preset strings, a USB entry
        ''' left on its defaults gives "usb (usb, brl 50ms, hid 60ms, hid-table Apple_US.u2h)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim info As String = str.BTDeviceInfo
            Dim channelName As String = str.GetChannel(assignedChannel())
            ' GetChannel returns an empty string for any value it has no case for, and that is
            ' shown as NoChannelAssigned.
            If channelName = "" Then channelName = str.NoChannelAssigned
            info = info.Replace("_NAME_", Name())
            info = info.Replace("_CHANNEL_", channelName)
            info = info.Replace("_BRLDELAY_", BrlSimDelay.ToString())
            info = info.Replace("_HIDDELAY_", HidSimDelay.ToString())
            info = info.Replace("_HIDTABLE_", HidSimKbdLayout)
            Return info
        End Function

        Public Function CompareTo(ByVal other As BTDeviceProps) As Integer Implements IComparable(Of BTDeviceProps).CompareTo
            ' compares item to other
            ' Returns       Value
            ' < Zero        The item is less than the other.
            ' Zero          The item equals other.
            ' > Zero        The item is greater than other.
            Dim c1 As Integer = CType(Me.assignedChannel(), Integer)
            Dim c2 As Integer = CType(other.assignedChannel(), Integer)
            ' Values below 1 become 100, so unassigned devices follow assigned ones. Example:
            ' channels converting to 3 and 0 compare as 3 against 100, so the first device sorts
            ' earlier. Equal channels fall back to a culture-sensitive comparison of names.
            If c1 < 1 Then c1 = 100
            If c2 < 1 Then c2 = 100
            Dim cmp As Integer = c1.CompareTo(c2)
            If cmp <> 0 Then Return cmp
            Return Me.Name().CompareTo(other.Name())
        End Function
    End Class
    ' END CLASS BrailleDisplayMode.BTDevice

End Class
' END BrailleDisplayMode
