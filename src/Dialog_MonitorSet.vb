''' <summary>
''' Chooses which status items of the monitored drive Form_Main.ListView_RunStatus lists, and how
''' often they are read (StatusFlashSpeed, numbered as in Timer_ReadStatus_Tick).
''' </summary>
Public Class Dialog_MonitorSet

    ' The Status slot index of each entry in CheckedListBox_Status, in list order.
    Private ItemSlot(39) As Short

    Private Sub Dialog_MonitorSet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox_Rate.SelectedIndex = StatusFlashSpeed
        CheckedListBox_Status.Items.Clear()
        ' Drive(0), "All", has no status items.
        If Drive(MonitorAddress1).Status Is Nothing Then Exit Sub

        ' The slots the status list shows now; each row's Tag is its slot index.
        Dim Shown(39) As Boolean
        For Each StatusItem As ListViewItem In Form_Main.ListView_RunStatus.Items
            Shown(StatusItem.Tag) = True
        Next
        For i As Short = 0 To 39
            With Drive(MonitorAddress1).Status(i)
                If .Desc <> "" Then
                    ItemSlot(CheckedListBox_Status.Items.Count) = i
                    CheckedListBox_Status.Items.Add(.Addr & "  " & .Desc, Shown(i))
                End If
            End With
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' With no drive there is nothing to list, so only the rate is taken.
        If Drive(MonitorAddress1).Status IsNot Nothing Then
            Dim i As Short
            Dim lvItem As ListViewItem
            With Form_Main.ListView_RunStatus
                .BeginUpdate()
                .Items.Clear()
                ' The rows are made as ComboBox_MonitorDrive1_TextChanged makes them.
                For Each idx As Integer In CheckedListBox_Status.CheckedIndices
                    i = ItemSlot(idx)
                    lvItem = New ListViewItem(New String() {Drive(MonitorAddress1).Status(i).Addr, Drive(MonitorAddress1).Status(i).Desc, ""})
                    lvItem.Tag = i
                    lvItem.Name = "Status" & i
                    .Items.Add(lvItem)
                Next
                .EndUpdate()
            End With
            StatusItemsSelectedChanged = True
        End If
        StatusFlashSpeed = CShort(ComboBox_Rate.SelectedIndex)

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
