<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbSubject = New Pronto.Controls.TextBox()
        Me.tbCc = New Pronto.Controls.TextBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.tbTo = New Pronto.Controls.TextBox()
        Me.btnClose = New Pronto.Controls.Button()
        Me.lblCc = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.tbFrom = New Pronto.Controls.TextBox()
        Me.btnBody = New Pronto.Controls.Button()
        Me.btnAttachments = New Pronto.Controls.Button()
        Me.tbDate = New Pronto.Controls.TextBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tbSubject
        '
        Me.tbSubject.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.tbSubject.Location = New System.Drawing.Point(64, 107)
        Me.tbSubject.Name = "tbSubject"
        Me.tbSubject.ReadOnly = True
        Me.tbSubject.Size = New System.Drawing.Size(156, 23)
        Me.tbSubject.TabIndex = 27
        '
        'tbCc
        '
        Me.tbCc.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.tbCc.Location = New System.Drawing.Point(47, 81)
        Me.tbCc.Name = "tbCc"
        Me.tbCc.ReadOnly = True
        Me.tbCc.Size = New System.Drawing.Size(233, 23)
        Me.tbCc.TabIndex = 25
        '
        'lblSubject
        '
        Me.lblSubject.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblSubject.Location = New System.Drawing.Point(3, 107)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(60, 20)
        Me.lblSubject.Text = "Subject:"
        '
        'tbTo
        '
        Me.tbTo.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.tbTo.Location = New System.Drawing.Point(47, 55)
        Me.tbTo.Name = "tbTo"
        Me.tbTo.ReadOnly = True
        Me.tbTo.Size = New System.Drawing.Size(233, 23)
        Me.tbTo.TabIndex = 24
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnClose.Location = New System.Drawing.Point(12, 180)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(51, 20)
        Me.btnClose.TabIndex = 21
        Me.btnClose.Text = "Close"
        '
        'lblCc
        '
        Me.lblCc.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblCc.Location = New System.Drawing.Point(3, 81)
        Me.lblCc.Name = "lblCc"
        Me.lblCc.Size = New System.Drawing.Size(27, 20)
        Me.lblCc.Text = "Cc:"
        '
        'lblTo
        '
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblTo.Location = New System.Drawing.Point(3, 55)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(27, 17)
        Me.lblTo.Text = "To:"
        '
        'lblFrom
        '
        Me.lblFrom.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblFrom.Location = New System.Drawing.Point(3, 30)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(47, 17)
        Me.lblFrom.Text = "From:"
        '
        'tbFrom
        '
        Me.tbFrom.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.tbFrom.Location = New System.Drawing.Point(47, 31)
        Me.tbFrom.Name = "tbFrom"
        Me.tbFrom.ReadOnly = True
        Me.tbFrom.Size = New System.Drawing.Size(233, 23)
        Me.tbFrom.TabIndex = 36
        '
        'btnBody
        '
        Me.btnBody.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnBody.Location = New System.Drawing.Point(98, 158)
        Me.btnBody.Name = "btnBody"
        Me.btnBody.Size = New System.Drawing.Size(90, 16)
        Me.btnBody.TabIndex = 42
        Me.btnBody.Text = "Body"
        '
        'btnAttachments
        '
        Me.btnAttachments.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnAttachments.Location = New System.Drawing.Point(98, 136)
        Me.btnAttachments.Name = "btnAttachments"
        Me.btnAttachments.Size = New System.Drawing.Size(90, 16)
        Me.btnAttachments.TabIndex = 47
        Me.btnAttachments.Text = "Attachments..."
        '
        'tbDate
        '
        Me.tbDate.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.tbDate.Location = New System.Drawing.Point(47, 6)
        Me.tbDate.Name = "tbDate"
        Me.tbDate.ReadOnly = True
        Me.tbDate.Size = New System.Drawing.Size(233, 23)
        Me.tbDate.TabIndex = 53
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblDate.Location = New System.Drawing.Point(3, 5)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(47, 17)
        Me.lblDate.Text = "Date:"
        '
        'frmEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(288, 205)
        Me.ControlBox = False
        Me.Controls.Add(Me.tbDate)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.btnAttachments)
        Me.Controls.Add(Me.btnBody)
        Me.Controls.Add(Me.tbFrom)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.tbSubject)
        Me.Controls.Add(Me.tbCc)
        Me.Controls.Add(Me.lblSubject)
        Me.Controls.Add(Me.tbTo)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblCc)
        Me.Controls.Add(Me.lblTo)
        Me.Name = "frmEmail"
        Me.Text = "frmEmail"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbSubject As Pronto.Controls.TextBox
    Friend WithEvents tbCc As Pronto.Controls.TextBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents tbTo As Pronto.Controls.TextBox
    Friend WithEvents btnClose As Pronto.Controls.Button
    Friend WithEvents lblCc As System.Windows.Forms.Label
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents tbFrom As Pronto.Controls.TextBox
    Friend WithEvents btnBody As Pronto.Controls.Button
    Friend WithEvents btnAttachments As Pronto.Controls.Button
    Friend WithEvents tbDate As Pronto.Controls.TextBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
End Class
