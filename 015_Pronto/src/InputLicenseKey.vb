Imports Pronto.StandardDialogs

''' <summary>
''' Asks for the license key of one vendor's product (AppManager.Licensing.DlgInputLicenseKey).
''' The key is the 32-byte license block described in Licensing, written as 64 hex digits (spaces
''' and dashes are ignored). It is taken only if its first 24 bytes are the block Licensing expects
''' for this device, vendor and product with a license type from 1 to the allowed maximum, and if
''' its expiry date lies in the future; Licensing.License then stores it.
''' </summary>
Friend Class InputLicenseKey

    Friend Class InputLicenseKey_Strings
        Public L_Key_Product_X_ As String = "license key for _X_:"
        Public Msg_InvalidLicenseKey As String = "This license key is not valid for this device and product."
        Public Msg_LicenseKeyExpired As String = "This license key has expired."
        Public Msg_LicenseNotStored As String = "The license could not be stored."
    End Class
    Private str As New InputLicenseKey_Strings

    Private WithEvents FormReader As FormReader
    Private Vendor As String = ""
    Private Product As String = ""
    Private MaxLicenseType As Integer = 1
    Private Callback As AppManager.Licensing.DlgInputLicenseKey_Done

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .LocalizeStrings(str, "MainMenu.xml", "")
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Friend Overloads Sub Show(ByVal Vendor As String, ByVal Product As String, ByVal MaxLicenseType As Integer, ByVal CallbackFn As AppManager.Licensing.DlgInputLicenseKey_Done)
        Me.Vendor = Vendor
        Me.Product = Product
        Me.MaxLicenseType = MaxLicenseType
        Me.Callback = CallbackFn
        L_Key.Text = str.L_Key_Product_X_.Replace("_X_", Vendor & " " & Product)
        TB_Key.Text = ""
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Key)
    End Sub

    ''' <summary>
    ''' The 32 bytes of a key text, or Nothing when it is not exactly 64 hex digits.
    ''' </summary>
    Friend Shared Function ParseKey(ByVal text As String) As Byte()
        Dim hex As String = text.Replace(" ", "").Replace("-", "")
        If hex.Length <> 64 Then Return Nothing
        Dim block(31) As Byte
        For i As Integer = 0 To 31
            If Not Byte.TryParse(hex.Substring(i * 2, 2), Globalization.NumberStyles.HexNumber, Nothing, block(i)) Then Return Nothing
        Next
        Return block
    End Function

    ''' <summary>
    ''' The license type (1..MaxLicenseType) whose block matches the key's first 24 bytes, with the
    ''' key's expiry date; 0 when none matches.
    ''' </summary>
    Friend Shared Function CheckKey(ByVal block() As Byte, ByVal Vendor As String, ByVal Product As String, ByVal MaxLicenseType As Integer, ByRef Expiry As System.DateTime) As Integer
        If block Is Nothing Then Return 0
        For t As Integer = 1 To MaxLicenseType
            Dim expected() As Byte = AppManager.Licensing.GetKey(Vendor, Product, t)
            Dim same As Boolean = True
            For i As Integer = 0 To 23
                If block(i) <> expected(i) Then same = False : Exit For
            Next
            If same Then
                Dim ft As Long = 0
                For i As Integer = 24 To 31
                    ft = (ft << 8) Or block(i)
                Next
                Expiry = System.DateTime.FromFileTime(ft)
                Return t
            End If
        Next
        Return 0
    End Function

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim expiry As System.DateTime
        Dim t As Integer
        Try
            t = CheckKey(ParseKey(TB_Key.Text), Vendor, Product, MaxLicenseType, expiry)
        Catch ex As ArgumentOutOfRangeException
            ' The expiry bytes give no valid date.
            t = 0
        End Try
        If t = 0 Then
            Refuse(str.Msg_InvalidLicenseKey)
        ElseIf expiry <= DateTime.GetLocalTime() Then
            Refuse(str.Msg_LicenseKeyExpired)
        ElseIf Not AppManager.Licensing.License(expiry, Vendor, Product, t) Then
            Refuse(str.Msg_LicenseNotStored)
        Else
            Hide()
            If Callback IsNot Nothing Then Callback(t)
        End If
    End Sub

    Private Sub Refuse(ByVal msg As String)
        TB_Key.Focus()
        MsgBox.ShowMessage(msg, MsgBox.enMessageType.error)
    End Sub

    ''' <summary>
    ''' Cancel reports license type 0.
    ''' </summary>
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        If Callback IsNot Nothing Then Callback(0)
    End Sub

End Class
