Imports ProntoLib
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RAM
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
        Me.TB_virtual_fragmentation = New System.Windows.Forms.TextBox
        Me.L_virtual_fragmentation = New System.Windows.Forms.Label
        Me.TB_Heap = New System.Windows.Forms.TextBox
        Me.L_Heap = New System.Windows.Forms.Label
        Me.TB_virtual_free = New System.Windows.Forms.TextBox
        Me.L_virtual_free = New System.Windows.Forms.Label
        Me.TB_usable = New System.Windows.Forms.TextBox
        Me.L_usable = New System.Windows.Forms.Label
        Me.TB_physical = New System.Windows.Forms.TextBox
        Me.L_physical = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.L_Process = New System.Windows.Forms.Label
        Me.LB_processes = New System.Windows.Forms.ListBox
        Me.TB_DLLs = New System.Windows.Forms.TextBox
        Me.L_DLLs = New System.Windows.Forms.Label
        Me.TB_ObjStore = New System.Windows.Forms.TextBox
        Me.L_ObjStore = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TB_virtual_fragmentation
        '
        Me.TB_virtual_fragmentation.Location = New System.Drawing.Point(116, 103)
        Me.TB_virtual_fragmentation.Name = "TB_virtual_fragmentation"
        Me.TB_virtual_fragmentation.ReadOnly = True
        Me.TB_virtual_fragmentation.Size = New System.Drawing.Size(200, 23)
        Me.TB_virtual_fragmentation.TabIndex = 13
        '
        'L_virtual_fragmentation
        '
        Me.L_virtual_fragmentation.Location = New System.Drawing.Point(10, 103)
        Me.L_virtual_fragmentation.Name = "L_virtual_fragmentation"
        Me.L_virtual_fragmentation.Size = New System.Drawing.Size(105, 20)
        Me.L_virtual_fragmentation.Text = "fragments (64k)"
        '
        'TB_Heap
        '
        Me.TB_Heap.Location = New System.Drawing.Point(116, 125)
        Me.TB_Heap.Name = "TB_Heap"
        Me.TB_Heap.ReadOnly = True
        Me.TB_Heap.Size = New System.Drawing.Size(200, 23)
        Me.TB_Heap.TabIndex = 12
        '
        'L_Heap
        '
        Me.L_Heap.Location = New System.Drawing.Point(10, 125)
        Me.L_Heap.Name = "L_Heap"
        Me.L_Heap.Size = New System.Drawing.Size(100, 20)
        Me.L_Heap.Text = "heap"
        '
        'TB_virtual_free
        '
        Me.TB_virtual_free.Location = New System.Drawing.Point(116, 81)
        Me.TB_virtual_free.Name = "TB_virtual_free"
        Me.TB_virtual_free.ReadOnly = True
        Me.TB_virtual_free.Size = New System.Drawing.Size(200, 23)
        Me.TB_virtual_free.TabIndex = 11
        '
        'L_virtual_free
        '
        Me.L_virtual_free.Location = New System.Drawing.Point(10, 81)
        Me.L_virtual_free.Name = "L_virtual_free"
        Me.L_virtual_free.Size = New System.Drawing.Size(100, 20)
        Me.L_virtual_free.Text = "free virtual"
        '
        'TB_usable
        '
        Me.TB_usable.Location = New System.Drawing.Point(67, 17)
        Me.TB_usable.Name = "TB_usable"
        Me.TB_usable.ReadOnly = True
        Me.TB_usable.Size = New System.Drawing.Size(118, 23)
        Me.TB_usable.TabIndex = 18
        '
        'L_usable
        '
        Me.L_usable.Location = New System.Drawing.Point(10, 17)
        Me.L_usable.Name = "L_usable"
        Me.L_usable.Size = New System.Drawing.Size(60, 20)
        Me.L_usable.Text = "usable"
        '
        'TB_physical
        '
        Me.TB_physical.Location = New System.Drawing.Point(67, 37)
        Me.TB_physical.Name = "TB_physical"
        Me.TB_physical.ReadOnly = True
        Me.TB_physical.Size = New System.Drawing.Size(118, 23)
        Me.TB_physical.TabIndex = 21
        '
        'L_physical
        '
        Me.L_physical.Location = New System.Drawing.Point(10, 37)
        Me.L_physical.Name = "L_physical"
        Me.L_physical.Size = New System.Drawing.Size(60, 20)
        Me.L_physical.Text = "physical"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(116, 169)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(92, 20)
        Me.BT_OK.TabIndex = 27
        Me.BT_OK.Text = "OK"
        '
        'L_Process
        '
        Me.L_Process.Location = New System.Drawing.Point(191, -2)
        Me.L_Process.Name = "L_Process"
        Me.L_Process.Size = New System.Drawing.Size(60, 18)
        Me.L_Process.Text = "process"
        '
        'LB_processes
        '
        Me.LB_processes.Location = New System.Drawing.Point(190, 14)
        Me.LB_processes.Name = "LB_processes"
        Me.LB_processes.Size = New System.Drawing.Size(126, 66)
        Me.LB_processes.TabIndex = 34
        '
        'TB_DLLs
        '
        Me.TB_DLLs.Location = New System.Drawing.Point(116, 147)
        Me.TB_DLLs.Name = "TB_DLLs"
        Me.TB_DLLs.ReadOnly = True
        Me.TB_DLLs.Size = New System.Drawing.Size(200, 23)
        Me.TB_DLLs.TabIndex = 36
        '
        'L_DLLs
        '
        Me.L_DLLs.Location = New System.Drawing.Point(10, 147)
        Me.L_DLLs.Name = "L_DLLs"
        Me.L_DLLs.Size = New System.Drawing.Size(100, 20)
        Me.L_DLLs.Text = "DLLs"
        '
        'TB_ObjStore
        '
        Me.TB_ObjStore.Location = New System.Drawing.Point(67, 58)
        Me.TB_ObjStore.Name = "TB_ObjStore"
        Me.TB_ObjStore.ReadOnly = True
        Me.TB_ObjStore.Size = New System.Drawing.Size(118, 23)
        Me.TB_ObjStore.TabIndex = 45
        '
        'L_ObjStore
        '
        Me.L_ObjStore.Location = New System.Drawing.Point(10, 58)
        Me.L_ObjStore.Name = "L_ObjStore"
        Me.L_ObjStore.Size = New System.Drawing.Size(60, 20)
        Me.L_ObjStore.Text = "ObjStore"
        '
        'RAM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(326, 199)
        Me.Controls.Add(Me.TB_ObjStore)
        Me.Controls.Add(Me.L_ObjStore)
        Me.Controls.Add(Me.TB_DLLs)
        Me.Controls.Add(Me.L_DLLs)
        Me.Controls.Add(Me.LB_processes)
        Me.Controls.Add(Me.L_Process)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_physical)
        Me.Controls.Add(Me.L_physical)
        Me.Controls.Add(Me.TB_usable)
        Me.Controls.Add(Me.L_usable)
        Me.Controls.Add(Me.TB_virtual_fragmentation)
        Me.Controls.Add(Me.L_virtual_fragmentation)
        Me.Controls.Add(Me.TB_Heap)
        Me.Controls.Add(Me.L_Heap)
        Me.Controls.Add(Me.TB_virtual_free)
        Me.Controls.Add(Me.L_virtual_free)
        Me.Name = "RAM"
        Me.Text = "RAM"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TB_virtual_fragmentation As System.Windows.Forms.TextBox
    Friend WithEvents L_virtual_fragmentation As System.Windows.Forms.Label
    Friend WithEvents TB_Heap As System.Windows.Forms.TextBox
    Friend WithEvents L_Heap As System.Windows.Forms.Label
    Friend WithEvents TB_virtual_free As System.Windows.Forms.TextBox
    Friend WithEvents L_virtual_free As System.Windows.Forms.Label
    Friend WithEvents TB_usable As System.Windows.Forms.TextBox
    Friend WithEvents L_usable As System.Windows.Forms.Label
    Friend WithEvents TB_physical As System.Windows.Forms.TextBox
    Friend WithEvents L_physical As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents L_Process As System.Windows.Forms.Label
    Friend WithEvents LB_processes As System.Windows.Forms.ListBox
    Friend WithEvents TB_DLLs As System.Windows.Forms.TextBox
    Friend WithEvents L_DLLs As System.Windows.Forms.Label
    Friend WithEvents TB_ObjStore As System.Windows.Forms.TextBox
    Friend WithEvents L_ObjStore As System.Windows.Forms.Label
End Class
