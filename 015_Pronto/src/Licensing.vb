Option Strict On
Partial Public Class AppManager
    ''' <summary>
    ''' This class shows a dialog to enter a license key and checks the validity of
    ''' a license key.
    ''' </summary>
    ''' <remarks>
    ''' Keep the hash routine and the settings of the following constants secret, as they
    ''' change the format of the license key:
    ''' Pronto.AppManager.Licensing.Magic0 as Byte (first magic byte of a key, default is "L" in ASCII)
    ''' Pronto.AppManager.Licensing.Magic1 as Byte (second magic byte of a key, default is "k" in ASCII)
    ''' The licensing class organizes 32-byte blocks of eeprom, starting with Pronto.AppManager.Licensing.AddrMin (1024) until
    ''' Pronto.AppManager.Licensing.AddrMin+Pronto.AppManager.Licensing.EEPromSize-1 (that is 1024+1024-1; the addresses below 1024 are reserved for
    ''' internal uses). Blocks whose first two bytes differ from Magic0 and Magic1 are treated as empty. Make sure
    ''' to set these to values that are not likely to be used by any other software vendor!
    ''' The layout of a block containing a license expiry date is as follows:
    ''' Byte 0,1: Magic bytes (see above for constants)
    ''' Byte 2-8: CompanyName as ASCII, 7 characters, padded with " " (with values of 32)
    ''' Byte 9-15: ProductName as ASCII, 7 characters, padded with " " (with values of 32)
    ''' Byte 16-19: hash32 of the concatenation of Companyname and deviceID as a 32-bit int
    ''' Byte 20-23: hash32 of the concatenation of Productname and LicenseType (as string) and deviceID as a 32-bit int
    ''' Byte 24-31: ExpiryTime (System.DateTime) as an 8-byte-representation of long using System.DateTime.ToFileTime
    ''' </remarks>
    Public Class Licensing
        Public Enum LicenseStatus
            ''' <summary>
            ''' License is not valid for this machine and this product
            ''' </summary>
            NotLicensed = 0

            ''' <summary>
            ''' License is valid for this machine and this product
            ''' </summary>
            IsLicensed

            ''' <summary>
            ''' License is valid for this machine and this product but it is expired
            ''' </summary>
            Expired
        End Enum

        Public Delegate Sub DlgInputLicenseKey_Done(ByVal LicenseType As Integer)
        Private Shared frmInputLicenseKey As InputLicenseKey

        ''' <summary>
        ''' Modify first address of EEPROM in which the keys are saved
        ''' </summary>
        ''' <remarks>
        ''' Do not use addresses less than 1024, this might cause crashes of the Pronto
        ''' </remarks>
        Private Shared AddrMin As Short = 1024

        ''' <summary>
        ''' Modify Size of EEPROM in which the keys are saved
        ''' </summary>
        Private Shared EEPromSize As Short = 1024

        ''' <summary>
        ''' Modify Block size for license keys. 
        ''' </summary>
        Private Shared Blocksize As Short = 32

        ''' <summary>
        ''' Modify Magic bytes at the beginning of the key
        ''' </summary>
        Private Shared Magic0 As Byte = 76

        ''' <summary>
        ''' Modify Magic bytes at the beginning of the key
        ''' </summary>
        Private Shared Magic1 As Byte = 107

        Friend Shared Sub init()
            If frmInputLicenseKey Is Nothing Then
                frmInputLicenseKey = New InputLicenseKey
            End If
        End Sub

        ''' <summary>
        ''' Function to change the license
        ''' </summary>
        ''' <param name="ExpiryDate">ExpiryDate of new license</param>
        Public Shared Function License(ByVal ExpiryDate As System.DateTime, ByVal CompanyName As String, ByVal ProductName As String, Optional ByVal LicenseType As Int32 = 1) As Boolean
            Dim EEAddr As Short
            Dim Key() As Byte = GetKey(CompanyName, ProductName, LicenseType)
            Call GetExpiryDate(Key, EEAddr)

            If EEAddr < 0 Then
                ' Try to get empty field
                EEAddr = GetEmptyEEpromAddress()
                If EEAddr < 0 Then
                    EEAddr = GetOldestExpiredSlot()
                End If
            End If
            If EEAddr >= 0 Then
                Dim ft As Long = ExpiryDate.ToFileTime
                ReDim Preserve Key(31)
                Key(24) = GetByte(ft, 7)
                Key(25) = GetByte(ft, 6)
                Key(26) = GetByte(ft, 5)
                Key(27) = GetByte(ft, 4)
                Key(28) = GetByte(ft, 3)
                Key(29) = GetByte(ft, 2)
                Key(30) = GetByte(ft, 1)
                Key(31) = GetByte(ft, 0)
                Call ProntoLib2.I2C.WriteEEP(EEAddr, Key, 32)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Delete the license
        ''' </summary>
        ''' <returns>True if found</returns>
        Public Shared Function DeleteLicense(ByVal CompanyName As String, ByVal ProductName As String, Optional ByVal LicenseType As Int32 = 1) As Boolean
            Dim EEAddr As Short
            Dim Key() As Byte = GetKey(CompanyName, ProductName, LicenseType)
            Call GetExpiryDate(Key, EEAddr)

            If EEAddr >= 0 Then
                Dim NullField() As Byte = {0, 0}
                Call ProntoLib2.I2C.WriteEEP(EEAddr, NullField, 2)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Indicates, whether this Pronto is licensed for CompanyName and ProductName 
        ''' </summary>
        ''' <param name="CompanyName">The Name of the company</param>
        ''' <param name="ProductName">The Name of the product</param>
        ''' <param name="LicenseType">The type of the license</param>
        ''' <param name="ExpiryDate">ExipryDate if found</param>
        Public Shared Function IsLicensed(ByVal CompanyName As String, ByVal ProductName As String, Optional ByVal LicenseType As Int32 = 1, Optional ByRef ExpiryDate As System.DateTime = #12:00:00 AM#) As LicenseStatus
            Dim EEAddr As Short
            Dim Key() As Byte = GetKey(CompanyName, ProductName, LicenseType)
            Dim ed As System.DateTime = GetExpiryDate(Key, EEAddr)

            If EEAddr >= 0 Then
                Try
                    ExpiryDate = ed
                Catch ex As Exception
                End Try
                Dim LocalTime As System.DateTime = DateTime.GetLocalTime()

                If (LocalTime.CompareTo(ed) >= 0) Then
                    Return LicenseStatus.Expired
                Else
                    Return LicenseStatus.IsLicensed
                End If
            Else
                Return LicenseStatus.NotLicensed
            End If
        End Function

        ''' <summary>
        ''' Show a dialog to input a license key
        ''' </summary>
        ''' <param name="Vendor">Name of the Vendor</param>
        ''' <param name="Product">Name of the Product</param>
        ''' <param name="CallbackFn">Delegate to call with the result (license expired or added or canceled by user)</param>
        ''' <param name="MaxLicenseType">The License types that are allowed (default: 1)</param>
        Public Shared Sub DlgInputLicenseKey(ByVal Vendor As String, ByVal Product As String, ByVal CallbackFn As DlgInputLicenseKey_Done, Optional ByVal MaxLicenseType As Int32 = 1)
            frmInputLicenseKey.Show(Vendor, Product, MaxLicenseType, CallbackFn)
        End Sub

        Friend Shared Function GetKey(ByVal CompanyName As String, ByVal ProductName As String, ByVal LicenseType As Int32) As Byte()
            Dim Key(23) As Byte
            Dim i As Integer
            Dim KEY_HASHCODE As Integer

            Key(0) = Magic0
            Key(1) = Magic1

            i = 0
            Do
                If CompanyName.Length > i Then
                    Key(i + 2) = Convert.ToByte(AscW(CompanyName(i)))
                Else
                    Key(i + 2) = 32
                End If
                i = i + 1
            Loop While i <= 6

            i = 0
            Do
                If ProductName.Length > i Then
                    Key(i + 9) = Convert.ToByte(AscW(ProductName(i)))
                Else
                    Key(i + 9) = 32
                End If
                i = i + 1
            Loop While i <= 6

            KEY_HASHCODE = MyHashCode(CompanyName + Config.DeviceID())
            Key(16) = GetByte(KEY_HASHCODE, 3)
            Key(17) = GetByte(KEY_HASHCODE, 2)
            Key(18) = GetByte(KEY_HASHCODE, 1)
            Key(19) = GetByte(KEY_HASHCODE, 0)

            KEY_HASHCODE = MyHashCode(ProductName + LicenseType.ToString + Config.DeviceID())
            Key(20) = GetByte(KEY_HASHCODE, 3)
            Key(21) = GetByte(KEY_HASHCODE, 2)
            Key(22) = GetByte(KEY_HASHCODE, 1)
            Key(23) = GetByte(KEY_HASHCODE, 0)

            Return Key
        End Function

        Friend Shared Function MyHashCode(ByVal str As String) As Int32
            Dim tmp As Int64
            Dim res As Int32
            str = str + "end"

            Const Seed As Int64 = 379439306752
            Const Chash As Int64 = 1119931447040

            Dim lng As Int64 = Seed

            For Each c As Char In str
                Dim tmp255 As Int64
                tmp255 = AscW(c)
                lng = lng Or tmp255
                For i As Integer = 0 To 7 Step +1
                    lng *= 2
                    If ((lng And 1099511627776) <> 0) Then
                        lng = (lng Xor Chash)
                    End If
                Next
            Next
            lng = lng \ 255

            If (lng And -2147483648L) <> 0 Then
                tmp = lng And 2147483647L
                res = Convert.ToInt32(tmp)
                res = -res
            Else
                res = Convert.ToInt32(lng)
            End If
            Return res
        End Function

        Private Shared Function GetByte(ByVal value As Int64, ByVal Bytenum As Integer) As Byte
            Dim ret As Byte
            Dim i As Integer

            Dim value2 As Int64
            Dim sign As Boolean

            If value >= 0 Then
                value2 = value
                sign = False
            Else
                value2 = (value And 9223372036854775807)
                sign = True
            End If

            For i = 0 To (Bytenum - 1) Step +1
                value2 = value2 \ 256
                If (sign) Then
                    value2 = value2 Or 36028797018963968
                    sign = False
                End If
            Next
            ret = Convert.ToByte((value2 And 255))
            Return ret
        End Function

        Private Shared Function ReadBytes(ByVal b() As Byte) As Int64
            Dim res As Int64 = 0
            For i As Integer = 0 To b.GetUpperBound(0) Step +1
                res = res * 256
                res = res Or CType(b(i), Int64)
            Next
            Return res
        End Function

        Private Shared Function GetEmptyEEpromAddress() As Short
            Dim EEAddr As Short = AddrMin
            Do
                Dim key(1) As Byte
                key = ProntoLib2.I2C.ReadEEP(EEAddr, 2)

                If (key(0) <> (Magic0) Or key(1) <> (Magic1)) Then
                    Return EEAddr
                End If
                EEAddr += Blocksize
            Loop While EEAddr < (AddrMin + EEPromSize)

            Return -1
        End Function

        Private Shared Function GetOldestExpiredSlot() As Short
            Dim EEAddr As Short = AddrMin

            Dim oldestSlot As Short = -1
            Dim oldestDate As System.DateTime = System.DateTime.MaxValue

            Dim LocalTime As System.DateTime = DateTime.GetLocalTime()
            Do
                Dim key() As Byte = ProntoLib2.I2C.ReadEEP(EEAddr, 2)

                If (key(0) = (Magic0) And key(1) = (Magic1)) Then
                    Dim mydate As Int64 = ReadBytes(ProntoLib2.I2C.ReadEEP(CType((EEAddr + 24), Short), 8))
                    Dim ed As System.DateTime = System.DateTime.FromFileTime(mydate)

                    If (ed.CompareTo(LocalTime) < 0 AndAlso (ed.CompareTo(oldestDate) < 0)) Then
                        oldestDate = ed
                        oldestSlot = EEAddr
                    End If
                End If
                EEAddr += Blocksize
            Loop While EEAddr < (AddrMin + EEPromSize)

            Return oldestSlot
        End Function

        Private Shared Function GetExpiryDate(ByVal key() As Byte, ByRef addr As Short) As System.DateTime
            Dim EEAddr As Short = AddrMin
            Dim ret As Date = System.DateTime.MinValue
            Dim buffer(0) As Byte
            Dim Keyfound As Boolean
            Dim i As Short
            addr = -1

            Do
                Keyfound = True
                For i = 0 To 23
                    buffer = ProntoLib2.I2C.ReadEEP(CType((EEAddr + i), Short), 1)
                    If buffer(0) <> key(i) Then
                        Keyfound = False
                        Exit For
                    End If
                Next

                If Keyfound Then
                    Dim expiry As Int64 = ReadBytes(ProntoLib2.I2C.ReadEEP(CType((EEAddr + 24), Short), 8))
                    ret = System.DateTime.FromFileTime(expiry)
                    addr = EEAddr
                    Exit Do
                End If
                EEAddr += Blocksize
            Loop While EEAddr < (AddrMin + EEPromSize)

            Return ret
        End Function
    End Class
End Class
