' Edits the simulation settings of one device entry in a shared list: Show fills each selector
' from the chosen entry, snapping stored values onto fixed choices, and OK copies the selections
' back into that entry and saves the whole list to file. Open the form through the Show overload
' that takes the list and index, because the OK handler relies on both fields it sets. Cancel only
' hides the form and leaves the list untouched.
Imports Pronto.ProntoModule
Imports System.Collections.Generic

Public Class BDMkeySim

	Private WithEvents FormReader As FormReader

#Region "New"
	Public Sub New()

		InitializeComponent()
		MyNew()
	End Sub

	Private Sub MyNew()
		Me.FormReader = New FormReader(Me, True)
		With Me.FormReader
			.LocalizeControls(BrailleDisplayMode.XmlFile, Nothing)
			.SetDefaultButton(BT_OK)
			.SetCancelButton(BT_Cancel)
		End With
	End Sub
#End Region

	Dim BTDeviceList As List(Of BrailleDisplayMode.BTDeviceProps)
	Dim SelectedDeviceIndex As Integer

	''' <summary>
	''' SelIndex must be a valid index into BtDevices; the form is already shown when the entry is
	''' read.
	''' </summary>
	Friend Overloads Sub Show(ByVal BtDevices As List(Of BrailleDisplayMode.BTDeviceProps), ByVal SelIndex As Integer)
		MyBase.Show()
		BTDeviceList = BtDevices
		SelectedDeviceIndex = SelIndex
		Dim Device As BrailleDisplayMode.BTDeviceProps = BtDevices(SelIndex)
		TB_Name.Text = Device.Name
		With LB_BrlSimProfile
			.BeginUpdate()
			.Items.Clear()
			For Each item As String In BrailleDisplayMode.keySim.BrlConverter.getNames
				.Items.Add(item)
				' Profile names match case-insensitively; when none matches, the first name is
				' selected below.
				If item.ToLower = Device.BrlSimProfile.ToLower Then
					Try
						.SelectedItem = item
					Catch ex As Exception
					End Try
				End If
			Next
			If .SelectedIndex < 0 Then
				Try
					.SelectedIndex = 0
				Catch ex As Exception
				End Try
			End If
			.EndUpdate()
		End With
		With LB_BrlSimDelay
			.BeginUpdate()
			.Items.Clear()
			' Offers the eight delays 30, 40, … 100, so a stored delay such as 45 matches none and
			' falls back to index 2 (50).
			For i As Integer = 30 To 100 Step 10
				.Items.Add(i)
				If i = Device.BrlSimDelay Then
					Try
						.SelectedItem = i
					Catch ex As Exception
					End Try
				End If
			Next
			If .SelectedIndex < 0 Then
				Try
					.SelectedIndex = 2
				Catch ex As Exception
				End Try
			End If
			.EndUpdate()
		End With
		With LB_BrlSimMaxsize
			.BeginUpdate()
			.Items.Clear()
			.Items.Add(1000)
			.Items.Add(5000)
			.Items.Add(10000)
			Try
				' The thresholds sit between the three choices, so a stored 3000 selects 5000 and
				' 8000 selects 10000.
				If Device.BrlSimMaxsize <= 2000 Then
					.SelectedIndex = 0
				ElseIf Device.BrlSimMaxsize <= 7000 Then
					.SelectedIndex = 1
				Else
					.SelectedIndex = 2
				End If
			Catch ex As Exception
			End Try
			.EndUpdate()
		End With

		With LB_HidSimKbdLayout
			.BeginUpdate()
			.Items.Clear()
			For Each item As String In BrailleDisplayMode.keySim.HidConverter.getNames
				.Items.Add(item)
				If item.ToLower = Device.HidSimKbdLayout.ToLower Then
					Try
						.SelectedItem = item
					Catch ex As Exception
					End Try
				End If
			Next
			If .SelectedIndex < 0 Then
				Try
					.SelectedIndex = 0
				Catch ex As Exception
				End Try
			End If
			.EndUpdate()
		End With
		With LB_HidSimDelay
			.BeginUpdate()
			.Items.Clear()
			For i As Integer = 30 To 100 Step 10
				.Items.Add(i)
				If i = Device.HidSimDelay Then
					Try
						.SelectedItem = i
					Catch ex As Exception
					End Try
				End If
			Next
			If .SelectedIndex < 0 Then
				Try
					' Fallback index 3 is a delay of 60, unlike the braille delay's default of 50.
					.SelectedIndex = 3
				Catch ex As Exception
				End Try
			End If
			.EndUpdate()
		End With
		With LB_HidSimMaxsize
			.BeginUpdate()
			.Items.Clear()
			.Items.Add(1000)
			.Items.Add(5000)
			.Items.Add(10000)
			Try
				If Device.HidSimMaxsize <= 2000 Then
					.SelectedIndex = 0
				ElseIf Device.HidSimMaxsize <= 7000 Then
					.SelectedIndex = 1
				Else
					.SelectedIndex = 2
				End If
			Catch ex As Exception
			End Try
			.EndUpdate()
		End With
		Me.FormReader.SetInitialFocus(TB_Name)
	End Sub

	Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
		With BTDeviceList(SelectedDeviceIndex)
			.BrlSimProfile = LB_BrlSimProfile.SelectedItem.ToString
			.BrlSimDelay = Integer.Parse(LB_BrlSimDelay.SelectedItem.ToString)
			' A disabled size selector leaves the stored size unchanged instead of writing the
			' snapped choice.
			If LB_BrlSimMaxsize.Enabled Then .BrlSimMaxsize = Integer.Parse(LB_BrlSimMaxsize.SelectedItem.ToString)
			.HidSimKbdLayout = LB_HidSimKbdLayout.SelectedItem.ToString
			.HidSimDelay = Integer.Parse(LB_HidSimDelay.SelectedItem.ToString)
			If LB_HidSimMaxsize.Enabled Then .HidSimMaxsize = Integer.Parse(LB_HidSimMaxsize.SelectedItem.ToString)
		End With
		' The full list is written, not just the edited entry.
		BrailleDisplayMode.BTDeviceProps.WriteToFile(BTDeviceList)
		' Hiding rather than closing lets the same form instance be shown again.
		Me.Hide()
	End Sub

	Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
		Me.Hide()
	End Sub

End Class
