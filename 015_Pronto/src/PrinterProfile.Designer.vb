<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrinterProfile
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtOK = New System.Windows.Forms.Button
        Me.Btcancel = New System.Windows.Forms.Button
        Me.L_Name = New System.Windows.Forms.Label
        Me.LB_Interface = New System.Windows.Forms.ListBox
        Me.L_Interface = New System.Windows.Forms.Label
        Me.LB_Baud = New System.Windows.Forms.ListBox
        Me.L_Baud = New System.Windows.Forms.Label
        Me.LB_Parity = New System.Windows.Forms.ListBox
        Me.L_Parity = New System.Windows.Forms.Label
        Me.LB_Databits = New System.Windows.Forms.ListBox
        Me.L_Databits = New System.Windows.Forms.Label
        Me.LB_Stopbits = New System.Windows.Forms.ListBox
        Me.L_Stopbits = New System.Windows.Forms.Label
        Me.LB_Handshake = New System.Windows.Forms.ListBox
        Me.L_Handshake = New System.Windows.Forms.Label
        Me.L_SequenceBefore = New System.Windows.Forms.Label
        Me.L_SequenceAfter = New System.Windows.Forms.Label
        Me.LB_SequenceTranslations = New System.Windows.Forms.ListBox
        Me.L_SequenceTranslations = New System.Windows.Forms.Label
        Me.BT_Remove = New System.Windows.Forms.Button
        Me.BT_Edit = New System.Windows.Forms.Button
        Me.BT_Add = New System.Windows.Forms.Button
        Me.BT_MoveUp = New System.Windows.Forms.Button
        Me.LB_Codepage = New System.Windows.Forms.ListBox
        Me.L_Codepage = New System.Windows.Forms.Label
        Me.LB_Type = New System.Windows.Forms.ListBox
        Me.L_Type = New System.Windows.Forms.Label
        Me.TB_SequenceAfter = New Pronto.Controls.TextBox
        Me.TB_SequenceBefore = New Pronto.Controls.TextBox
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.L_MarginLeft = New System.Windows.Forms.Label
        Me.TB_MarginLeft = New Pronto.Controls.TextBox
        Me.L_MarginRight = New System.Windows.Forms.Label
        Me.TB_MarginRight = New Pronto.Controls.TextBox
        Me.L_MarginTop = New System.Windows.Forms.Label
        Me.TB_MarginTop = New Pronto.Controls.TextBox
        Me.L_MarginBottom = New System.Windows.Forms.Label
        Me.TB_MarginBottom = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(90, 175)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.TabIndex = 12
        Me.BtOK.Text = "OK"
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(186, 175)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(84, 20)
        Me.Btcancel.TabIndex = 13
        Me.Btcancel.Text = "cancel"
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(2, 0)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(130, 20)
        Me.L_Name.Text = "Name"
        '
        'LB_Interface
        '
        Me.LB_Interface.Items.Add("RS232")
        Me.LB_Interface.Items.Add("Bluetooth")

        Me.LB_Interface.Location = New System.Drawing.Point(70, 31)
        Me.LB_Interface.Name = "LB_Interface"
        Me.LB_Interface.Size = New System.Drawing.Size(80, 18)
        Me.LB_Interface.TabIndex = 18
        '
        'L_Interface
        '
        Me.L_Interface.Location = New System.Drawing.Point(2, 31)
        Me.L_Interface.Name = "L_Interface"
        Me.L_Interface.Size = New System.Drawing.Size(65, 20)
        Me.L_Interface.Text = "Interface"
        '
        'LB_Baud
        '
        Me.LB_Baud.Items.Add("110")
        Me.LB_Baud.Items.Add("300")
        Me.LB_Baud.Items.Add("600")
        Me.LB_Baud.Items.Add("1200")
        Me.LB_Baud.Items.Add("2400")
        Me.LB_Baud.Items.Add("4800")
        Me.LB_Baud.Items.Add("9600")
        Me.LB_Baud.Items.Add("19200")
        Me.LB_Baud.Items.Add("38400")
        Me.LB_Baud.Items.Add("57600")
        Me.LB_Baud.Items.Add("115200")

        Me.LB_Baud.Location = New System.Drawing.Point(230, 21)
        Me.LB_Baud.Name = "LB_Baud"
        Me.LB_Baud.Size = New System.Drawing.Size(80, 18)
        Me.LB_Baud.TabIndex = 21
        '
        'L_Baud
        '
        Me.L_Baud.Location = New System.Drawing.Point(150, 21)
        Me.L_Baud.Name = "L_Baud"
        Me.L_Baud.Size = New System.Drawing.Size(74, 13)
        Me.L_Baud.Text = "Baudrate"
        '
        'LB_Parity
        '
        Me.LB_Parity.Items.Add("NO")
        Me.LB_Parity.Items.Add("EVEN")
        Me.LB_Parity.Items.Add("ODD")

        Me.LB_Parity.Location = New System.Drawing.Point(70, 49)
        Me.LB_Parity.Name = "LB_Parity"
        Me.LB_Parity.Size = New System.Drawing.Size(80, 18)
        Me.LB_Parity.TabIndex = 24
        '
        'L_Parity
        '
        Me.L_Parity.Location = New System.Drawing.Point(2, 49)
        Me.L_Parity.Name = "L_Parity"
        Me.L_Parity.Size = New System.Drawing.Size(65, 13)
        Me.L_Parity.Text = "Parity"
        '
        'LB_Databits
        '
        Me.LB_Databits.Items.Add("7")
        Me.LB_Databits.Items.Add("8")

        Me.LB_Databits.Location = New System.Drawing.Point(230, 39)
        Me.LB_Databits.Name = "LB_Databits"
        Me.LB_Databits.Size = New System.Drawing.Size(80, 18)
        Me.LB_Databits.TabIndex = 27
        '
        'L_Databits
        '
        Me.L_Databits.Location = New System.Drawing.Point(150, 39)
        Me.L_Databits.Name = "L_Databits"
        Me.L_Databits.Size = New System.Drawing.Size(77, 13)
        Me.L_Databits.Text = "Databits"
        '
        'LB_Stopbits
        '
        Me.LB_Stopbits.Items.Add("1")
        Me.LB_Stopbits.Items.Add("2")

        Me.LB_Stopbits.Location = New System.Drawing.Point(70, 67)
        Me.LB_Stopbits.Name = "LB_Stopbits"
        Me.LB_Stopbits.Size = New System.Drawing.Size(80, 18)
        Me.LB_Stopbits.TabIndex = 30
        '
        'L_Stopbits
        '
        Me.L_Stopbits.Location = New System.Drawing.Point(2, 67)
        Me.L_Stopbits.Name = "L_Stopbits"
        Me.L_Stopbits.Size = New System.Drawing.Size(65, 18)
        Me.L_Stopbits.Text = "Stopbits"
        '
        'LB_Handshake
        '
        Me.LB_Handshake.Items.Add("HARDWARE")
        Me.LB_Handshake.Items.Add("SOFTWARE")

        Me.LB_Handshake.Location = New System.Drawing.Point(230, 57)
        Me.LB_Handshake.Name = "LB_Handshake"
        Me.LB_Handshake.Size = New System.Drawing.Size(80, 18)
        Me.LB_Handshake.TabIndex = 33
        '
        'L_Handshake
        '
        Me.L_Handshake.Location = New System.Drawing.Point(150, 57)
        Me.L_Handshake.Name = "L_Handshake"
        Me.L_Handshake.Size = New System.Drawing.Size(79, 18)
        Me.L_Handshake.Text = "Handshake"
        '
        'L_SequenceBefore
        '
        Me.L_SequenceBefore.Location = New System.Drawing.Point(2, 102)
        Me.L_SequenceBefore.Name = "L_SequenceBefore"
        Me.L_SequenceBefore.Size = New System.Drawing.Size(65, 20)
        Me.L_SequenceBefore.Text = "Control-sequence before document"
        '
        'L_SequenceAfter
        '
        Me.L_SequenceAfter.Location = New System.Drawing.Point(2, 122)
        Me.L_SequenceAfter.Name = "L_SequenceAfter"
        Me.L_SequenceAfter.Size = New System.Drawing.Size(65, 20)
        Me.L_SequenceAfter.Text = "Control-sequence after document"
        '
        'LB_SequenceTranslations
        '
        Me.LB_SequenceTranslations.Location = New System.Drawing.Point(70, 142)
        Me.LB_SequenceTranslations.Name = "LB_SequenceTranslations"
        Me.LB_SequenceTranslations.Size = New System.Drawing.Size(80, 18)
        Me.LB_SequenceTranslations.TabIndex = 48

        '
        'L_SequenceTranslations
        '
        Me.L_SequenceTranslations.Location = New System.Drawing.Point(2, 142)
        Me.L_SequenceTranslations.Name = "L_SequenceTranslations"
        Me.L_SequenceTranslations.Size = New System.Drawing.Size(65, 20)
        Me.L_SequenceTranslations.Text = "sequence-translations"
        '
        'BT_Remove
        '
        Me.BT_Remove.Location = New System.Drawing.Point(245, 159)
        Me.BT_Remove.Name = "BT_Remove"
        Me.BT_Remove.Size = New System.Drawing.Size(70, 20)
        Me.BT_Remove.TabIndex = 53
        Me.BT_Remove.Text = "Remove Sequence"
        '
        'BT_Edit
        '
        Me.BT_Edit.Location = New System.Drawing.Point(72, 159)
        Me.BT_Edit.Name = "BT_Edit"
        Me.BT_Edit.Size = New System.Drawing.Size(72, 20)
        Me.BT_Edit.TabIndex = 52
        Me.BT_Edit.Text = "Edit Sequence"
        '
        'BT_Add
        '
        Me.BT_Add.Location = New System.Drawing.Point(2, 159)
        Me.BT_Add.Name = "BT_Add"
        Me.BT_Add.Size = New System.Drawing.Size(65, 20)
        Me.BT_Add.TabIndex = 51
        Me.BT_Add.Text = "Add Sequence"
        '
        'BT_MoveUp
        '
        Me.BT_MoveUp.Location = New System.Drawing.Point(159, 159)
        Me.BT_MoveUp.Name = "BT_MoveUp"
        Me.BT_MoveUp.Size = New System.Drawing.Size(70, 20)
        Me.BT_MoveUp.TabIndex = 64
        Me.BT_MoveUp.Text = "move up Sequence"
        '
        'LB_Codepage
        '
        Me.LB_Codepage.Location = New System.Drawing.Point(70, 85)
        Me.LB_Codepage.Name = "LB_Codepage"
        Me.LB_Codepage.Size = New System.Drawing.Size(80, 18)
        Me.LB_Codepage.TabIndex = 75
        '
        'L_Codepage
        '
        Me.L_Codepage.Location = New System.Drawing.Point(2, 85)
        Me.L_Codepage.Name = "L_Codepage"
        Me.L_Codepage.Size = New System.Drawing.Size(65, 18)
        Me.L_Codepage.Text = "Codepage"
        '
        'LB_Type
        '
        Me.LB_Type.Items.Add("PCL (USB)")
        Me.LB_Type.Items.Add("Braille")

        Me.LB_Type.Location = New System.Drawing.Point(70, 13)
        Me.LB_Type.Name = "LB_Type"
        Me.LB_Type.Size = New System.Drawing.Size(80, 18)
        Me.LB_Type.TabIndex = 86
        '
        'L_Type
        '
        Me.L_Type.Location = New System.Drawing.Point(2, 13)
        Me.L_Type.Name = "L_Type"
        Me.L_Type.Size = New System.Drawing.Size(65, 20)
        Me.L_Type.Text = "Type"
        '
        'TB_SequenceAfter
        '
        Me.TB_SequenceAfter.Location = New System.Drawing.Point(70, 122)
        Me.TB_SequenceAfter.Name = "TB_SequenceAfter"
        Me.TB_SequenceAfter.Size = New System.Drawing.Size(80, 20)
        Me.TB_SequenceAfter.TabIndex = 39
        Me.TB_SequenceAfter.Text = "EOF"
        '
        'TB_SequenceBefore
        '
        Me.TB_SequenceBefore.Location = New System.Drawing.Point(70, 102)
        Me.TB_SequenceBefore.Name = "TB_SequenceBefore"
        Me.TB_SequenceBefore.Size = New System.Drawing.Size(80, 20)
        Me.TB_SequenceBefore.TabIndex = 35
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(150, 0)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.Size = New System.Drawing.Size(160, 20)
        Me.TB_Name.TabIndex = 15
        '
        'L_MarginLeft
        '
        Me.L_MarginLeft.Location = New System.Drawing.Point(150, 75)
        Me.L_MarginLeft.Name = "L_MarginLeft"
        Me.L_MarginLeft.Size = New System.Drawing.Size(77, 20)
        Me.L_MarginLeft.Text = "left margin (mm)"
        '
        'TB_MarginLeft
        '
        Me.TB_MarginLeft.Location = New System.Drawing.Point(230, 75)
        Me.TB_MarginLeft.Name = "TB_MarginLeft"
        Me.TB_MarginLeft.Size = New System.Drawing.Size(80, 20)
        Me.TB_MarginLeft.TabIndex = 99
        '
        'L_MarginRight
        '
        Me.L_MarginRight.Location = New System.Drawing.Point(150, 94)
        Me.L_MarginRight.Name = "L_MarginRight"
        Me.L_MarginRight.Size = New System.Drawing.Size(77, 20)
        Me.L_MarginRight.Text = "right margin (mm)"
        '
        'TB_MarginRight
        '
        Me.TB_MarginRight.Location = New System.Drawing.Point(230, 94)
        Me.TB_MarginRight.Name = "TB_MarginRight"
        Me.TB_MarginRight.Size = New System.Drawing.Size(80, 20)
        Me.TB_MarginRight.TabIndex = 102
        '
        'L_MarginTop
        '
        Me.L_MarginTop.Location = New System.Drawing.Point(150, 113)
        Me.L_MarginTop.Name = "L_MarginTop"
        Me.L_MarginTop.Size = New System.Drawing.Size(77, 20)
        Me.L_MarginTop.Text = "top margin (mm)"
        '
        'TB_MarginTop
        '
        Me.TB_MarginTop.Location = New System.Drawing.Point(230, 113)
        Me.TB_MarginTop.Name = "TB_MarginTop"
        Me.TB_MarginTop.Size = New System.Drawing.Size(80, 20)
        Me.TB_MarginTop.TabIndex = 105
        '
        'L_MarginBottom
        '
        Me.L_MarginBottom.Location = New System.Drawing.Point(150, 132)
        Me.L_MarginBottom.Name = "L_MarginBottom"
        Me.L_MarginBottom.Size = New System.Drawing.Size(77, 20)
        Me.L_MarginBottom.Text = "bottom margin (mm)"
        '
        'TB_MarginBottom
        '
        Me.TB_MarginBottom.Location = New System.Drawing.Point(230, 132)
        Me.TB_MarginBottom.Name = "TB_MarginBottom"
        Me.TB_MarginBottom.Size = New System.Drawing.Size(80, 20)
        Me.TB_MarginBottom.TabIndex = 108
        '
        'PrinterProfile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(318, 200)
        Me.Controls.Add(Me.L_MarginBottom)
        Me.Controls.Add(Me.TB_MarginBottom)
        Me.Controls.Add(Me.L_MarginTop)
        Me.Controls.Add(Me.TB_MarginTop)
        Me.Controls.Add(Me.L_MarginRight)
        Me.Controls.Add(Me.TB_MarginRight)
        Me.Controls.Add(Me.L_MarginLeft)
        Me.Controls.Add(Me.TB_MarginLeft)
        Me.Controls.Add(Me.L_Type)
        Me.Controls.Add(Me.LB_Type)
        Me.Controls.Add(Me.L_Codepage)
        Me.Controls.Add(Me.LB_Codepage)
        Me.Controls.Add(Me.BT_MoveUp)
        Me.Controls.Add(Me.BT_Remove)
        Me.Controls.Add(Me.BT_Edit)
        Me.Controls.Add(Me.BT_Add)
        Me.Controls.Add(Me.L_SequenceTranslations)
        Me.Controls.Add(Me.LB_SequenceTranslations)
        Me.Controls.Add(Me.L_SequenceAfter)
        Me.Controls.Add(Me.TB_SequenceAfter)
        Me.Controls.Add(Me.L_SequenceBefore)
        Me.Controls.Add(Me.TB_SequenceBefore)
        Me.Controls.Add(Me.LB_Handshake)
        Me.Controls.Add(Me.L_Handshake)
        Me.Controls.Add(Me.LB_Stopbits)
        Me.Controls.Add(Me.L_Stopbits)
        Me.Controls.Add(Me.LB_Databits)
        Me.Controls.Add(Me.L_Databits)
        Me.Controls.Add(Me.LB_Parity)
        Me.Controls.Add(Me.L_Parity)
        Me.Controls.Add(Me.LB_Baud)
        Me.Controls.Add(Me.L_Baud)
        Me.Controls.Add(Me.LB_Interface)
        Me.Controls.Add(Me.L_Interface)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Name = "PrinterProfile"
        Me.Text = "PrinterProfile"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtOK As System.Windows.Forms.Button
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents LB_Interface As System.Windows.Forms.ListBox
    Friend WithEvents L_Interface As System.Windows.Forms.Label
    Friend WithEvents LB_Baud As System.Windows.Forms.ListBox
    Friend WithEvents L_Baud As System.Windows.Forms.Label
    Friend WithEvents LB_Parity As System.Windows.Forms.ListBox
    Friend WithEvents L_Parity As System.Windows.Forms.Label
    Friend WithEvents LB_Databits As System.Windows.Forms.ListBox
    Friend WithEvents L_Databits As System.Windows.Forms.Label
    Friend WithEvents LB_Stopbits As System.Windows.Forms.ListBox
    Friend WithEvents L_Stopbits As System.Windows.Forms.Label
    Friend WithEvents LB_Handshake As System.Windows.Forms.ListBox
    Friend WithEvents L_Handshake As System.Windows.Forms.Label
    Friend WithEvents TB_SequenceBefore As Pronto.Controls.TextBox
    Friend WithEvents L_SequenceBefore As System.Windows.Forms.Label
    Friend WithEvents L_SequenceAfter As System.Windows.Forms.Label
    Friend WithEvents TB_SequenceAfter As Pronto.Controls.TextBox
    Friend WithEvents LB_SequenceTranslations As System.Windows.Forms.ListBox
    Friend WithEvents L_SequenceTranslations As System.Windows.Forms.Label
    Friend WithEvents BT_Remove As System.Windows.Forms.Button
    Friend WithEvents BT_Edit As System.Windows.Forms.Button
    Friend WithEvents BT_Add As System.Windows.Forms.Button
    Friend WithEvents BT_MoveUp As System.Windows.Forms.Button
    Friend WithEvents LB_Codepage As System.Windows.Forms.ListBox
    Friend WithEvents L_Codepage As System.Windows.Forms.Label
    Friend WithEvents LB_Type As System.Windows.Forms.ListBox
    Friend WithEvents L_Type As System.Windows.Forms.Label
    Friend WithEvents L_MarginLeft As System.Windows.Forms.Label
    Friend WithEvents TB_MarginLeft As Pronto.Controls.TextBox
    Friend WithEvents L_MarginRight As System.Windows.Forms.Label
    Friend WithEvents TB_MarginRight As Pronto.Controls.TextBox
    Friend WithEvents L_MarginTop As System.Windows.Forms.Label
    Friend WithEvents TB_MarginTop As Pronto.Controls.TextBox
    Friend WithEvents L_MarginBottom As System.Windows.Forms.Label
    Friend WithEvents TB_MarginBottom As Pronto.Controls.TextBox
End Class
