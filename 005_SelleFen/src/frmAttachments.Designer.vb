<System.CLSCompliant(False)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAttachments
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
        Me.lstAttachments = New Pronto.Controls.ListBox()
        Me.btnAddAttachment = New Pronto.Controls.Button()
        Me.lblAttachments = New System.Windows.Forms.Label()
        Me.btnOpenSelectedAttachment = New Pronto.Controls.Button()
        Me.btnSaveSelectedAttachment = New Pronto.Controls.Button()
        Me.btnDeleteSelectedAttachment = New Pronto.Controls.Button()
        Me.btnOK = New Pronto.Controls.Button()
        Me.btnCancel = New Pronto.Controls.Button()
        Me.btnSaveAllAttachments = New Pronto.Controls.Button()
        Me.SuspendLayout()
        '
        'lstAttachments
        '
        Me.lstAttachments.Location = New System.Drawing.Point(4, 21)
        Me.lstAttachments.Name = "lstAttachments"
        Me.lstAttachments.Size = New System.Drawing.Size(271, 98)
        Me.lstAttachments.TabIndex = 0
        '
        'btnAddAttachment
        '
        Me.btnAddAttachment.Location = New System.Drawing.Point(3, 122)
        Me.btnAddAttachment.Name = "btnAddAttachment"
        Me.btnAddAttachment.Size = New System.Drawing.Size(44, 21)
        Me.btnAddAttachment.TabIndex = 1
        Me.btnAddAttachment.Text = "Add"
        '
        'lblAttachments
        '
        Me.lblAttachments.Location = New System.Drawing.Point(3, 0)
        Me.lblAttachments.Name = "lblAttachments"
        Me.lblAttachments.Size = New System.Drawing.Size(100, 20)
        Me.lblAttachments.Text = "Attachments"
        '
        'btnOpenSelectedAttachment
        '
        Me.btnOpenSelectedAttachment.Location = New System.Drawing.Point(53, 122)
        Me.btnOpenSelectedAttachment.Name = "btnOpenSelectedAttachment"
        Me.btnOpenSelectedAttachment.Size = New System.Drawing.Size(44, 21)
        Me.btnOpenSelectedAttachment.TabIndex = 2
        Me.btnOpenSelectedAttachment.Text = "Open"
        '
        'btnSaveSelectedAttachment
        '
        Me.btnSaveSelectedAttachment.Location = New System.Drawing.Point(106, 122)
        Me.btnSaveSelectedAttachment.Name = "btnSaveSelectedAttachment"
        Me.btnSaveSelectedAttachment.Size = New System.Drawing.Size(44, 21)
        Me.btnSaveSelectedAttachment.TabIndex = 3
        Me.btnSaveSelectedAttachment.Text = "Save selected attachment"
        '
        'btnDeleteSelectedAttachment
        '
        Me.btnDeleteSelectedAttachment.Location = New System.Drawing.Point(216, 122)
        Me.btnDeleteSelectedAttachment.Name = "btnDeleteSelectedAttachment"
        Me.btnDeleteSelectedAttachment.Size = New System.Drawing.Size(59, 21)
        Me.btnDeleteSelectedAttachment.TabIndex = 4
        Me.btnDeleteSelectedAttachment.Text = "Delete"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(74, 149)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(44, 21)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(133, 149)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(53, 21)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'btnSaveAllAttachments
        '
        Me.btnSaveAllAttachments.Location = New System.Drawing.Point(159, 122)
        Me.btnSaveAllAttachments.Name = "btnSaveAllAttachments"
        Me.btnSaveAllAttachments.Size = New System.Drawing.Size(51, 21)
        Me.btnSaveAllAttachments.TabIndex = 9
        Me.btnSaveAllAttachments.Text = "SaveAll"
        '
        'frmAttachments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(281, 175)
        Me.Controls.Add(Me.btnSaveAllAttachments)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnDeleteSelectedAttachment)
        Me.Controls.Add(Me.btnSaveSelectedAttachment)
        Me.Controls.Add(Me.btnOpenSelectedAttachment)
        Me.Controls.Add(Me.lblAttachments)
        Me.Controls.Add(Me.btnAddAttachment)
        Me.Controls.Add(Me.lstAttachments)
        Me.Name = "frmAttachments"
        Me.Text = "frmAttachments"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAttachments As System.Windows.Forms.Label
    Friend WithEvents btnCancel As Pronto.Controls.Button
    Friend WithEvents lstAttachments As Pronto.Controls.ListBox
    Friend WithEvents btnAddAttachment As Pronto.Controls.Button
    Friend WithEvents btnOpenSelectedAttachment As Pronto.Controls.Button
    Friend WithEvents btnSaveSelectedAttachment As Pronto.Controls.Button
    Friend WithEvents btnDeleteSelectedAttachment As Pronto.Controls.Button
    Friend WithEvents btnOK As Pronto.Controls.Button
    Friend WithEvents btnSaveAllAttachments As Pronto.Controls.Button

    Private WithEvents oFR As Pronto.FormReader

    Private WithEvents oSaveFileDlg As Pronto.StandardDialogs.SaveAsDlg
    Private WithEvents oOpenFileDlg As Pronto.StandardDialogs.OpenFileDlg

    Private WithEvents appMan As Pronto.AppManager
End Class
