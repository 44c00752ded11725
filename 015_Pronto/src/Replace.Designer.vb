Partial Class Replace
   Inherits System.Windows.Forms.Form

#Region "Konstruktor und Destruktor"
   Public Sub New()
      MyBase.New()
      InitializeComponent()
		
		MyNew()
   End Sub

   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)
   End Sub
#End Region

#Region "Windows-Form-Designer"

#Region "Steuerelement-Deklarationen"
   Friend WithEvents BT_Cancel As Button
	Friend WithEvents L_Found As Label
   Friend WithEvents TB_Found As Pronto.Controls.TextBox
	Friend WithEvents BT_Skip As Button
	Friend WithEvents BT_Replace As Button
	Friend WithEvents BT_All As Button
#End Region


   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.BT_Cancel = New System.Windows.Forms.Button
		Me.L_Found = New System.Windows.Forms.Label
		Me.TB_Found = New Pronto.Controls.TextBox
		Me.BT_Skip = New System.Windows.Forms.Button
		Me.BT_Replace = New System.Windows.Forms.Button
		Me.BT_All = New System.Windows.Forms.Button
		'
		'BT_Cancel
		'
		Me.BT_Cancel.Location = New System.Drawing.Point(176, 152)
		Me.BT_Cancel.Size = New System.Drawing.Size(120, 20)
		Me.BT_Cancel.Text = "cancel"
		'
		'L_Found
		'
		Me.L_Found.Location = New System.Drawing.Point(0, 16)
		Me.L_Found.Size = New System.Drawing.Size(80, 16)
		Me.L_Found.Text = "&found:"
		'
		'TB_Found
		'
		Me.TB_Found.Location = New System.Drawing.Point(80, 16)
		Me.TB_Found.ReadOnly = True
		Me.TB_Found.Size = New System.Drawing.Size(216, 20)
		Me.TB_Found.Text = ""
		'
		'BT_Skip
		'
		Me.BT_Skip.Location = New System.Drawing.Point(176, 56)
		Me.BT_Skip.Size = New System.Drawing.Size(120, 20)
		Me.BT_Skip.Text = "&skip"
		'
		'BT_Replace
		'
		Me.BT_Replace.Location = New System.Drawing.Point(176, 88)
		Me.BT_Replace.Size = New System.Drawing.Size(120, 20)
		Me.BT_Replace.Text = "&replace"
		'
		'BT_All
		'
		Me.BT_All.Location = New System.Drawing.Point(176, 120)
		Me.BT_All.Size = New System.Drawing.Size(120, 20)
		Me.BT_All.Text = "replace &all"
		'
		'Replace
		'
		Me.ClientSize = New System.Drawing.Size(314, 183)
		Me.ControlBox = False
		Me.Controls.Add(Me.BT_All)
		Me.Controls.Add(Me.BT_Replace)
		Me.Controls.Add(Me.BT_Skip)
		Me.Controls.Add(Me.TB_Found)
		Me.Controls.Add(Me.L_Found)
		Me.Controls.Add(Me.BT_Cancel)
		Me.Text = "replace"

   End Sub

#End Region

End Class
