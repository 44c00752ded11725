Imports ProntoLib
Imports Pronto.Tools

Public Class RAM

    ''' <summary>
    ''' Wraps a process snapshot entry so the list box can hold it and display its name with its
    ''' memory base in hex.
    ''' </summary>
    Private Class MyProcess
        Public Proc As Processes.PROCESSENTRY32
        Friend Sub New(ByVal processentry As Processes.PROCESSENTRY32)
            Proc = processentry
        End Sub
        Public Function name() As String
            Return Processes.GetProcessName(Proc)
        End Function
        Public Overrides Function ToString() As String
            Return Processes.GetProcessName(Proc) & " (0x" & Hex(Proc.th32MemoryBase) & ")"
        End Function
    End Class

    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Set during Show so that selecting notetaker.exe in update_processes does not cause a second
    ''' refresh through SelectedIndexChanged.
    ''' </summary>
    Private FLAG_updating As Boolean = False

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyNew()
    End Sub

    ''' <summary>
    ''' Localizes the controls from RAM.xml and maps both the default and cancel keys to BT_OK.
    ''' </summary>
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("RAM.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_OK)
        End With
    End Sub

    Public Overloads Sub Show()
        MyBase.Show()

        FLAG_updating = True
        update_processes()
        update_TextBoxes()
        ' The usable box is enabled only when notetaker.exe was selected, so focus goes there only
        ' in that case.
        If (TB_usable.Enabled) Then
            TB_usable.Focus()
        Else
            LB_processes.Focus()
        End If
        FLAG_updating = False
    End Sub

    ''' <summary>
    ''' Any loss of activation dismisses the dialog.
    ''' </summary>
    Private Sub RAM_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.Close()
    End Sub

    Private Sub update_processes()
        LB_processes.Items.Clear()
        Dim selected_one As MyProcess = Nothing
        Dim selected_one_name As String = ""
        For Each p As Processes.PROCESSENTRY32 In Processes.GetProcessList()
            LB_processes.Items.Add(New MyProcess(p))
        Next
        ' Exit For stops at the first match, so with duplicates the earliest listed entry wins;
        ' with no match nothing is selected.
        For Each p As MyProcess In LB_processes.Items
            If (p.name.ToLower = "notetaker.exe") Then
                Try
                    LB_processes.SelectedItem = p
                    Exit For
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    Private Sub update_TextBoxes()
        Dim Proc As MyProcess = Nothing
        Try
            Proc = LB_processes.SelectedItem
        Catch ex As Exception
        End Try
        ' With no selection the first listed process is used; an empty list leaves the boxes
        ' unchanged.
        If (Proc Is Nothing And LB_processes.Items.Count > 0) Then
            Proc = LB_processes.Items(0)
        End If
        If (Proc Is Nothing) Then Exit Sub

        If (Proc.name.ToLower = "notetaker.exe") Then
            TB_physical.Enabled = True
            TB_usable.Enabled = True
            TB_ObjStore.Enabled = True
            Dim usable_size As Int64 = Memory.FreeRamInKb
            ' FreeRamInKb is scaled from kilobytes to bytes for MegaByte_String.
            TB_usable.Text = MegaByte_String(usable_size * 1024)
            Dim PhTotal As Long
            Dim PhAvail As Long
            Memory.PhysicalRam(PhTotal, PhAvail)
            TB_physical.Text = MegaByte_String(PhAvail) & " (" & MegaByte_String(PhTotal) & ")"
            Dim ObTotal, ObUsed As Long
            ObjectStore.StoreInformation(ObTotal, ObUsed)
            TB_ObjStore.Text = MegaByte_String(ObUsed) & " (" & MegaByte_String(ObTotal) & ")"
        Else
            TB_physical.Enabled = False
            TB_usable.Enabled = False
            TB_ObjStore.Enabled = False
        End If

        Dim DLLs As Long
        Dim HeapSize As Long
        Dim FreeSize As Long
        Dim SnippSize As Long
        Dim list As New List(Of Long)
        ' GetSizes fills the four sizes and the list by reference; the list is summarized by
        ' Fragmentation_String.
        Tools.VirtualMemory.GetSizes(Proc.Proc, DLLs, HeapSize, FreeSize, SnippSize, list)
        TB_virtual_free.Text = MegaByte_String(FreeSize) & " (+ " & MegaByte_String(SnippSize) & " snippets)"
        TB_virtual_fragmentation.Text = Fragmentation_String(list)
        TB_Heap.Text = MegaByte_String(HeapSize)
        TB_DLLs.Text = MegaByte_String(DLLs)
    End Sub

    ''' <summary>
    ''' Converts bytes to megabytes with two decimals, e.g. 1572864 gives 1.50MB, using
    ''' MyCultureInfo's number format.
    ''' </summary>
    Private Function MegaByte_String(ByVal value As Long) As String
        Dim MB As Double = value / 1024 / 1024
        Return MB.ToString("F2", MyCultureInfo) & "MB"
    End Function

    ''' <summary>
    ''' Groups sizes by whole 64 KB blocks into runs, e.g. {131072, 131072, 196608} gives blocks 2,
    ''' 2, 3 and the text "2*2, 3".
    ''' </summary>
    Private Function Fragmentation_String(ByVal list As List(Of Long)) As String
        Dim out As String = ""
        ' Sorting makes equal block counts adjacent so they can be counted as runs.
        list.Sort()
        Dim reps As Integer = 0
        Dim block As UInteger = 0
        For Each e As UInteger In list
            If (blocks(e) <> blocks(block)) Then
                ' Sizes under 64 KB have 0 blocks and are dropped here once a larger group
                ' follows.
                If (blocks(block) > 0) Then
                    If (reps = 0) Then
                        'Keine Ausgabe
                    ElseIf (reps = 1) Then
                        out += blocks(block) & ", "
                    Else
                        out += reps.ToString & "*" & blocks(block) & ", "
                    End If
                End If
                block = e
                reps = 1
            Else
                reps += 1
            End If
        Next
        ' The last run is written after the loop; an empty list leaves reps at 0 and takes the
        ' Else branch.
        If (reps = 1) Then
            out &= blocks(block)
        Else
            out += reps.ToString & "*" & blocks(block)
        End If
        Return out
    End Function

    ''' <summary>
    ''' Integer division into whole 64 KB units, e.g. 196607 gives 2.
    ''' </summary>
    Private Function blocks(ByVal value As UInteger) As Integer
        Return value \ 65536
    End Function

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Me.Close()
    End Sub

    Private Sub LB_processes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LB_processes.SelectedIndexChanged
        If (Not FLAG_updating) Then
            update_TextBoxes()
        End If
    End Sub
End Class
