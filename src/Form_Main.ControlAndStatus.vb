' Form_Main's control-panel and status-monitoring handlers, driven by one shared pending-command
' value, ControlCMD. Button and key handlers only queue a command, and only when none is pending.
' Timer_ReadStatus_Tick executes it through WriteControlCMD, which clears it afterwards. The same
' tick polls the current drive's run state and fault code, then calls ReadStatus every N ticks,
' with N set by StatusFlashSpeed. Dialogs that talk to drives pause the timer while they are open.
' Removing a drive keeps the tree, both drive combo boxes and DriveCount in step.
Partial Public Class Form_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enter behaves like a double-click on the list, and no key is handled while the progress
    ''' dialog is visible.
    ''' </summary>
    Private Sub ListView_Parameters_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListView_Parameters.KeyPress
        If Dialog_Progress.Visible Then Exit Sub
        If e.KeyChar = Chr(Keys.Enter) Then
            ListView_Parameters_DoubleClick(ListView_Parameters, New System.EventArgs)
        End If
        ' Marked handled for every key, not only Enter, so no keystroke reaches the list's default
        ' key processing.
        e.Handled = True
    End Sub

    Private Sub ToolStripMenuItem_DeleteStatusItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_DeleteStatusItem.Click
        ' Only the first selected row is removed; with no selection nothing happens.
        If ListView_RunStatus.SelectedItems.Count = 0 Then Exit Sub
        ListView_RunStatus.Items.RemoveAt(ListView_RunStatus.SelectedItems(0).Index)
    End Sub

    Private Sub ToolStripMenuItem_AddStatusItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddStatusItem.Click
        ' Index 0 or empty text means no drive is monitored, so the dialog is not opened. Start()
        ' afterwards runs even if the timer was stopped before, unlike the upload and download
        ' handlers, which restore the previous state.
        If ComboBox_MonitorDrive1.SelectedIndex = 0 Or ComboBox_MonitorDrive1.Text = "" Then Exit Sub
        Me.Timer_ReadStatus.Stop()
        Dialog_MonitorSet.ShowDialog()
        Me.Timer_ReadStatus.Start()
    End Sub

    ''' <summary>
    ''' Opens the same monitor dialog as adding a status item, with the same guard and timer pause.
    ''' </summary>
    Private Sub ToolStripMenuItem_SetFlashSpeed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_SetFlashSpeed.Click
        If ComboBox_MonitorDrive1.SelectedIndex = 0 Or ComboBox_MonitorDrive1.Text = "" Then Exit Sub
        Me.Timer_ReadStatus.Stop()
        Dialog_MonitorSet.ShowDialog()
        Me.Timer_ReadStatus.Start()
    End Sub

    ''' <summary>
    ''' ControlWord is ByRef, so setting it to 0 clears the caller's ControlCMD, which frees the
    ''' buttons to queue a new command. Each command writes one value to register "2000" and retries
    ''' while the return code is above &amp;HFFFF. Afterwards function 48 is read to update
    ''' isRunning and the run label: 1 is forward, 2 is reverse, 3 is stopped. Any other value
    ''' leaves both unchanged.
    ''' </summary>
    Private Sub WriteControlCMD(ByVal ControlDriveAddress As Short, ByRef ControlWord As Short)
        Dim RtrnCode As Integer
        Dim i As Byte = 1
        ' Offline returns before ControlWord is cleared, so the command stays pending.
        If IsOffline Then Exit Sub

        ' i starts at 1, so at most nRetryCount writes are tried. For example, with nRetryCount =
        ' 3, three failed writes end the loop and execution falls through to the state read.
        Do While i <= nRetryCount
            Select Case ControlWord
                ' IsIdl returns at once and leaves ControlWord as it is.
                Case IsIdl
                    Exit Sub
                Case RunFWD
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0001")
                Case RunREV
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0002")
                Case JogFWD
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0003")
                Case JogREV
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0004")
                Case StopFree
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0005")
                Case StopRamp
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0006")
                    ' A successful ramp stop returns here with the label already set, so it skips
                    ' the function 48 read.
                    If RtrnCode <= &HFFFF& Then
                        ToolStripStatusLabel_RunStopStatus.Text = "Inverter " & ControlDriveAddress & ": Stopped"
                        ControlWord = 0
                        Exit Sub
                    End If
                Case Reset
                    RtrnCode = WriteControlWord(ControlDriveAddress, "2000", "0007")
                Case SetCommsValue
                    Dim StrSetValue As String = Trim(NumericUpDown_SetValue.Text)
                    ' Writes the trimmed text of the set-value box to function 16, 0 on
                    ' CurrentControlDrive. The tick sets CurrentControlDrive from the same address
                    ' just before calling.
                    RtrnCode = WriteFuncToINV(CurrentControlDrive, 16, 0, StrSetValue)
            End Select

            ' RTN_PortClosed ends the command at once, with no retry and no run-state read.
            If RtrnCode = RTN_PortClosed Then
                ControlWord = 0
                Exit Sub
            End If

            i += 1
            ' Any return code up to &HFFFF counts as success and ends the retries. Larger values
            ' are failure codes.
            If RtrnCode <= &HFFFF& Then Exit Do
        Loop
        ' Cleared even when every retry failed, so a failed command is dropped rather than tried
        ' again on the next tick.
        ControlWord = 0

        Select Case ReadDriveFunc(ControlDriveAddress, 48, 0)
            Case 1
                Drive(ControlDriveAddress).isRunning = True
                ToolStripStatusLabel_RunStopStatus.Text = "Inverter " & ControlDriveAddress & ": Running Forward"
            Case 2
                Drive(ControlDriveAddress).isRunning = True
                ToolStripStatusLabel_RunStopStatus.Text = "Inverter " & ControlDriveAddress & ": Running Reverse"
            Case 3
                Drive(ControlDriveAddress).isRunning = False
                ToolStripStatusLabel_RunStopStatus.Text = "Inverter " & ControlDriveAddress & ": Stopped"
        End Select
    End Sub

    Private Sub ComboBox_ControlDriveAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_ControlDriveAddress.TextChanged
        ' Items begin with a bracketed three-digit address, so Mid$ from character 2 takes those
        ' digits. For example, "【012】…" gives "012", and Val turns it into 12.
        ControlDriveAddress = Val(Mid$(ComboBox_ControlDriveAddress.SelectedItem, 2, 3))
        CurrentControlDrive = Drive(ControlDriveAddress)
    End Sub

    Private Sub ComboBox_ControlDriveAddress_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_ControlDriveAddress.SelectedIndexChanged
        ControlDriveAddress = Val(Mid$(ComboBox_ControlDriveAddress.SelectedItem, 2, 3))
        CurrentControlDrive = Drive(ControlDriveAddress)

        ' Address 0 is treated as broadcast and flagged in red. Any other address clears the
        ' label.
        If ControlDriveAddress = 0 Then
            Me.ToolStripStatusLabel_RunStopStatus.Text = "The current operation mode is broadcast!"
            Me.ToolStripStatusLabel_RunStopStatus.ForeColor = Color.Red
        Else
            Me.ToolStripStatusLabel_RunStopStatus.Text = ""
            Me.ToolStripStatusLabel_RunStopStatus.ForeColor = Color.Black
        End If
    End Sub

    Private Sub Button_SetValue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_SetValue.Click
        ' A nonzero ControlCMD converts to True, so a click is ignored while an earlier command is
        ' still waiting for the timer.
        If ControlCMD Then Exit Sub
        ControlCMD = SetCommsValue
    End Sub

    Private Sub NumericUpDown_SetValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumericUpDown_SetValue.KeyPress
        ' Enter acts as a click on Set and moves focus to the button. Other keys pass through to
        ' the control.
        If e.KeyChar = Chr(Keys.Enter) Then 'Chr(13)
            Button_SetValue_Click(Button_SetValue, New EventArgs)
            Button_SetValue.Focus()
            e.Handled = True
        End If
    End Sub

    Private Sub Button_RunFWD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_RunFWD.Click
        If ControlCMD Then Exit Sub
        ControlCMD = RunFWD
    End Sub

    Private Sub Button_StopFree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_StopFree.Click
        If ControlCMD Then Exit Sub
        ControlCMD = StopFree
    End Sub

    Private Sub Button_StopRamp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_StopRamp.Click
        If ControlCMD Then Exit Sub
        ControlCMD = StopRamp
    End Sub

    Private Sub Button_Reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Reset.Click
        If ControlCMD Then Exit Sub
        ControlCMD = Reset
    End Sub

    Private Sub Button_RunREV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_RunREV.Click
        If ControlCMD Then Exit Sub
        ControlCMD = RunREV
    End Sub

    ''' <summary>
    ''' Jogging lasts while the button is held. MouseDown queues the jog, and MouseUp queues the
    ''' stop.
    ''' </summary>
    Private Sub Button_JogFWD_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button_JogFWD.MouseDown
        If ControlCMD Then Exit Sub
        ControlCMD = JogFWD
    End Sub

    Private Sub Button_JogFWD_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button_JogFWD.MouseUp
        ' Sets StopRamp without the pending check, overriding any queued command. Tag = 1 makes
        ' the next tick force StopRamp again, in case ControlCMD changed in between.
        ControlCMD = StopRamp
        Button_JogFWD.Tag = 1
    End Sub

    Private Sub Button_JogREV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button_JogREV.MouseDown
        If ControlCMD Then Exit Sub
        ControlCMD = JogREV
    End Sub

    Private Sub Button_JogREV_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button_JogREV.MouseUp
        ControlCMD = StopRamp
        Button_JogREV.Tag = 1
    End Sub

    Private Sub TabPage_ControlPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPage_ControlPanel.SizeChanged
        ' Keeps the control panel at least 800 pixels wide. Otherwise it matches the tab width.
        If TabPage_ControlPanel.Width < 800 Then
            Panel_Control.Width = 800
        Else
            Panel_Control.Width = TabPage_ControlPanel.Width
        End If
    End Sub

    Private Sub Panel_Logo_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel_Logo.MouseClick
        ' Only the left button opens the vendor site.
        If e.Button = Windows.Forms.MouseButtons.Left Then ShellOpen("http://en.drive-vendor.example")
    End Sub

    Private Sub ToolStripMenuItem_Web_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Web.Click
        ShellOpen("http://en.drive-vendor.example")
    End Sub

    Private Sub ToolStripMenuItem_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Edit.Click
        ListView_Parameters_DoubleClick(ListView_Parameters, New System.EventArgs)
    End Sub

    Private Sub ToolStripMenuItem_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Refresh.Click
        ' Unchecking the filter first raises CheckStateChanged, which restores the full parameter
        ' list from ParaList before the values are refreshed.
        ToolStripMenuItem_ShowDifferent.Checked = False
        RefreshValues(True)
    End Sub

    ''' <summary>
    ''' Snapshot of every parameter row, taken when the filter is switched on and used to restore
    ''' the list when it is switched off.
    ''' </summary>
    Dim ParaList() As ListViewItem
    Private Sub ToolStripMenuItem_ShowDifferent_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_ShowDifferent.CheckStateChanged
        Select Case ToolStripMenuItem_ShowDifferent.CheckState
            Case CheckState.Checked
                ' ReDim (Count) makes Count + 1 slots, so the last slot stays Nothing and ends the
                ' restore loop below.
                ReDim ParaList(ListView_Parameters.Items.Count)
                Dim i As Short
                For i = 0 To ListView_Parameters.Items.Count - 1
                    ParaList(i) = ListView_Parameters.Items.Item(i)
                Next
                ListView_Parameters.BeginUpdate()
                ' Iterates over an ArrayList copy because removing items from the live collection
                ' while enumerating it would throw. Rows with a white background are dropped,
                ' leaving only the differently coloured rows.
                For Each lvItem As ListViewItem In New ArrayList(ListView_Parameters.Items)
                    Select Case lvItem.BackColor
                        Case Color.White
                            lvItem.Remove()
                    End Select
                Next
                ListView_Parameters.EndUpdate()

            Case CheckState.Unchecked
                ' Rows are re-added in snapshot order until the first empty slot is reached.
                ListView_Parameters.Items.Clear()
                ListView_Parameters.BeginUpdate()
                Dim i As Short = 0
                Do While Not ParaList(i) Is Nothing
                    ListView_Parameters.Items.Add(ParaList(i))
                    i += 1
                Loop
                ListView_Parameters.EndUpdate()
        End Select
    End Sub

    Private Sub ToolStripButton_Upload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Upload.Click
        ' Saves and restores the timer state, so a timer that was off stays off after the dialog
        ' closes.
        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False
        Dialog_Upload.ShowDialog()
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub

    Private Sub ToolStripButton_RemoveDrive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_RemoveDrive.Click
        ' Only level-1 nodes (children of the root) are drives, and each one's Tag holds its
        ' DriveType.
        If TreeView_DriveList.SelectedNode Is Nothing OrElse TreeView_DriveList.SelectedNode.Level <> 1 Then Exit Sub
        Dim INV As DriveType = TreeView_DriveList.SelectedNode.Tag
        Dim DriveIdx As Integer

        ' FindString matches on a Desc prefix. Moving the selection to index 0 before removal
        ' raises SelectedIndexChanged, so the control address and status label follow the change.
        DriveIdx = ComboBox_ControlDriveAddress.FindString(INV.Desc)
        If ComboBox_ControlDriveAddress.SelectedIndex = DriveIdx Then ComboBox_ControlDriveAddress.SelectedIndex = 0
        ComboBox_ControlDriveAddress.Items.RemoveAt(DriveIdx)
        DriveIdx = ComboBox_MonitorDrive1.FindString(INV.Desc)
        ' In a single-line If, every statement after Then, including the list clear, runs only
        ' when the removed drive was the monitored one.
        If ComboBox_MonitorDrive1.SelectedIndex = DriveIdx Then ComboBox_MonitorDrive1.SelectedIndex = 0 : ListView_RunStatus.Items.Clear()
        ComboBox_MonitorDrive1.Items.RemoveAt(DriveIdx)
        If INV.Address = CurrentDrive.Address Then ListView_Parameters.Items.Clear() : ListView_CurrentDrive.Items.Item(0).Text = "【000】Inverter0:Disconnected" : ToolStripStatusLabel_CurrentDrive.Text = "【000】Inverter0:Disconnected"
        TreeView_DriveList.SelectedNode.Remove()

        DriveCount -= 1
        TreeView_DriveList.Nodes.Item(0).Text = "Connected Inverter【" & DriveCount.ToString("D") & "】"
        ' When the last drive is removed, every list and combo is emptied, the labels show
        ' disconnected, and polling stops.
        If DriveCount = 0 Then ListView_Parameters.Items.Clear() : ComboBox_ControlDriveAddress.Items.Clear() : ComboBox_MonitorDrive1.Items.Clear() : Timer_ReadStatus.Enabled = False : ListView_RunStatus.Items.Clear() : ListView_CurrentDrive.Items.Item(0).Text = "【000】Inverter0:Disconnected" : ToolStripStatusLabel_CurrentDrive.Text = "【000】Inverter0:Disconnected"
    End Sub

    Private Sub ToolStripMenuItem_Upload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Upload.Click
        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False
        Dialog_Upload.ShowDialog()
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub

    ''' <summary>
    ''' Same steps as the toolbar remove button.
    ''' </summary>
    Private Sub ToolStripMenuItem_RemoveDrive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_RemoveDrive.Click
        If TreeView_DriveList.SelectedNode Is Nothing OrElse TreeView_DriveList.SelectedNode.Level <> 1 Then Exit Sub
        Dim INV As DriveType = TreeView_DriveList.SelectedNode.Tag
        Dim DriveIdx As Integer

        DriveIdx = ComboBox_ControlDriveAddress.FindString(INV.Desc)
        If ComboBox_ControlDriveAddress.SelectedIndex = DriveIdx Then ComboBox_ControlDriveAddress.SelectedIndex = 0
        ComboBox_ControlDriveAddress.Items.RemoveAt(DriveIdx)
        DriveIdx = ComboBox_MonitorDrive1.FindString(INV.Desc)
        If ComboBox_MonitorDrive1.SelectedIndex = DriveIdx Then ComboBox_MonitorDrive1.SelectedIndex = 0 : ListView_RunStatus.Items.Clear()
        ComboBox_MonitorDrive1.Items.RemoveAt(DriveIdx)
        If INV.Address = CurrentDrive.Address Then ListView_Parameters.Items.Clear() : ListView_CurrentDrive.Items.Item(0).Text = "【000】Inverter0:Disconnected" : ToolStripStatusLabel_CurrentDrive.Text = "【000】Inverter0:Disconnected"
        TreeView_DriveList.SelectedNode.Remove()

        DriveCount -= 1
        TreeView_DriveList.Nodes.Item(0).Text = "Connected Inverter【" & DriveCount.ToString("D") & "】"
        If DriveCount = 0 Then ListView_Parameters.Items.Clear() : ComboBox_ControlDriveAddress.Items.Clear() : ComboBox_MonitorDrive1.Items.Clear() : Timer_ReadStatus.Enabled = False : ListView_RunStatus.Items.Clear() : ListView_CurrentDrive.Items.Item(0).Text = "【000】Inverter0:Disconnected" : ToolStripStatusLabel_CurrentDrive.Text = "【000】Inverter0:Disconnected"
    End Sub

    Private Sub ToolStripMenuItem_MonitorPara_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_MonitorPara.Click
        ' Same guard and timer pause as the other monitor-dialog items.
        If ComboBox_MonitorDrive1.SelectedIndex = 0 Or ComboBox_MonitorDrive1.Text = "" Then Exit Sub
        Me.Timer_ReadStatus.Stop()
        Dialog_MonitorSet.ShowDialog()
        Me.Timer_ReadStatus.Start()
    End Sub

    Private Sub ToolStripButton_Download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Download.Click
        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False
        ' Clears the dialog's list first, so entries from an earlier download are not shown again.
        Dialog_Download.ListView_Parameters.Items.Clear()
        Dialog_Download.ShowDialog()
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub

    ''' <summary>
    ''' Handles both TextChanged and SelectedIndexChanged. StatusItemsSelectedChanged is set after
    ''' the rows are built, so the second event does not rebuild them.
    ''' </summary>
    Private Sub ComboBox_MonitorDrive1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_MonitorDrive1.TextChanged, ComboBox_MonitorDrive1.SelectedIndexChanged
        ' Index 0 means no drive is monitored: values are blanked and Drive(0) becomes the flash
        ' target.
        If Me.ComboBox_MonitorDrive1.SelectedIndex = 0 Then
            Dim i As Short
            For i = 0 To ListView_RunStatus.Items.Count - 1
                ListView_RunStatus.Items(i).SubItems(2).Text = ""
            Next
            CurrentStatusFlashDrive = Drive(0)
        Else
            If Not StatusItemsSelectedChanged Then
                Dim nDriveAddress As Short = Val(Mid$(ComboBox_MonitorDrive1.SelectedItem, 2, 3))
                Dim lvItem As ListViewItem

                Me.ListView_RunStatus.Items.Clear()
                Dim i As Short = 0
                ' Builds at most five rows, Status(0) to Status(4), and stops at the first empty
                ' Desc. Each row's Tag keeps its Status index for ReadStatus.
                Do While i <= 4 And Drive(nDriveAddress).Status(i).Desc <> ""
                    lvItem = New ListViewItem(New String() {Drive(nDriveAddress).Status(i).Addr, Drive(nDriveAddress).Status(i).Desc, ""})
                    lvItem.Tag = i
                    lvItem.Name = "Status" & i
                    ListView_RunStatus.Items.Add(lvItem)
                    i += 1
                Loop
                StatusItemsSelectedChanged = True
            End If

            ' Parses the address from Text rather than SelectedItem. Setting StatusFlashEnabled
            ' makes the next tick read the values at once.
            MonitorAddress1 = Val(Mid(ComboBox_MonitorDrive1.Text, 2, 3))
            CurrentStatusFlashDrive = Drive(MonitorAddress1)
            StatusFlashEnabled = True
        End If
    End Sub

    Private Sub Timer_ReadStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_ReadStatus.Tick
        If IsOffline Then Exit Sub

        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        ' The timer is off while the tick works, so no other tick runs during it, even while the
        ' error box below pumps messages.
        Timer_ReadStatus.Enabled = False

        ' A released jog button turns into a ramp stop, whatever command was pending.
        If Button_JogFWD.Tag = 1 Then ControlCMD = StopRamp : Button_JogFWD.Tag = 0
        If Button_JogREV.Tag = 1 Then ControlCMD = StopRamp : Button_JogREV.Tag = 0
        If ControlCMD Then
            ' Re-reads the control address from the combo so the command goes to the drive that is
            ' selected now.
            ControlDriveAddress = Val(Mid$(ComboBox_ControlDriveAddress.SelectedItem, 2, 3))
            CurrentControlDrive = Drive(ControlDriveAddress)
            WriteControlCMD(ControlDriveAddress, ControlCMD)
        End If

        Static sFlashTimer As Short     'For the Block Flashing 
        ' Counts ticks from 1 to 51 and wraps: 51 resets to 0, and the increment makes it 1.
        If sFlashTimer > 50 Then sFlashTimer = 0
        sFlashTimer = sFlashTimer + 1

        Static sRefreshValuesTrigger As Short
        ' Alternates between 1 and 0 on each tick, which makes the comm-failure label blink.
        sRefreshValuesTrigger = sRefreshValuesTrigger + 1
        If sRefreshValuesTrigger > 1 Then sRefreshValuesTrigger = 0

        ' Keeps the last flash speed, so a change of speed forces an immediate status read.
        Static StatusFlashFrq As Short

        Dim nStatusCode As Integer
        Try
            'Read the running status
            nStatusCode = ReadDriveFunc(CurrentDrive.Address, 48, 0)
            ' Codes other than 1, 2 and 3, including comm failures, leave isRunning unchanged.
            Select Case nStatusCode
                Case 1
                    CurrentDrive.isRunning = True
                Case 2
                    CurrentDrive.isRunning = True
                Case 3
                    CurrentDrive.isRunning = False
            End Select

            'Read the fault status
            ToolStripStatusLabel_AlarmText.BackColor = ToolStripStatusLabel_CommsSetting.BackColor
            ' Function 128 gives 0 when healthy, RTN_NoReply when the link failed, and otherwise a
            ' fault code shown as four hex digits. A comm failure leaves isActive unchanged.
            nStatusCode = ReadDriveFunc(CurrentDrive.Address, 128, 0)
            Select Case nStatusCode
                Case 0 'Status ok
                    CurrentDrive.isActive = True
                    ToolStripStatusLabel_AlarmText.Text = ""
                Case RTN_NoReply   'CommEstablished fails
                    ToolStripStatusLabel_AlarmText.Text = "The communication with <" & CurrentDrive.Desc & "> is failed!"
                    ' On ticks where the trigger is 1 the label turns yellow, and on the others it
                    ' returns to the normal background.
                    If sRefreshValuesTrigger = 1 Then
                        ToolStripStatusLabel_AlarmText.ForeColor = Color.Red
                        ToolStripStatusLabel_AlarmText.BackColor = Color.Yellow
                    Else
                        ToolStripStatusLabel_AlarmText.BackColor = ToolStripStatusLabel_CommsSetting.BackColor
                        ToolStripStatusLabel_AlarmText.ForeColor = Color.Red
                    End If
                Case Else   'Fault or Trip
                    CurrentDrive.isActive = False
                    ' The fault code is shown as four hex digits. For example, 26 becomes "001A".
                    ToolStripStatusLabel_AlarmText.Text = "<" & CurrentDrive.Desc & "> is in fault state, Code: " & nStatusCode.ToString("X4")
            End Select

            'Set the Flash Frequency
            If StatusFlashSpeed <> StatusFlashFrq Then StatusFlashEnabled = True
            StatusFlashFrq = StatusFlashSpeed

            ' Each speed picks the tick count that triggers a read. Because a read resets
            ' sFlashTimer to 0, speed 3 reads every 10 ticks: the counter climbs 1 to 10 and then
            ' fires. Speed 0 holds the counter at 0 and never reads.
            Select Case StatusFlashSpeed
                Case 0 'Not flash
                    sFlashTimer = 0
                    StatusFlashEnabled = False
                Case 1 '1Hz
                    If sFlashTimer = 50 Then StatusFlashEnabled = True
                Case 2 '2Hz
                    If sFlashTimer = 25 Then StatusFlashEnabled = True
                Case 3 '5Hz
                    If sFlashTimer = 10 Then StatusFlashEnabled = True
                Case 4 '10Hz
                    If sFlashTimer = 5 Then StatusFlashEnabled = True
                Case 5 '16Hz
                    If sFlashTimer = 3 Then StatusFlashEnabled = True
                Case 6 '25Hz
                    If sFlashTimer = 2 Then StatusFlashEnabled = True
                Case 7 '50Hz
                    If sFlashTimer = 1 Then StatusFlashEnabled = True
            End Select

            If Me.ComboBox_MonitorDrive1.Text = "【None】" Then StatusFlashEnabled = False
            ' nStatusCode still holds the fault read here, so no values are read while the link is
            ' failing. After a read the counter restarts.
            If StatusFlashEnabled And nStatusCode <> RTN_NoReply Then ReadStatus() : sFlashTimer = 0 : StatusFlashEnabled = False

        Catch ex As Exception
            ' The error is shown, and the timer's saved state is still restored below.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Err.Clear()
        End Try

        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub

    ''' <summary>
    ''' Rows are grouped into four Tag bands, and each band needed is fetched once through
    ''' ReadStatusPara, groups 1 to 4. The fetched MemoryValue for each row's Tag index is then
    ''' copied into the value column.
    ''' </summary>
    Private Sub ReadStatus()
        If ListView_RunStatus.Items.Count > 0 Then
            Dim bStatus As Boolean
            Dim bAlarm As Boolean
            Dim bHardFilter As Boolean
            Dim bSoftFilter As Boolean

            For Each StatusItem As ListViewItem In ListView_RunStatus.Items
                ' Rows built by the monitor combo have Tags 0 to 4, so they only ever request
                ' group 1.
                If StatusItem.Tag <= 7 Then
                    bStatus = True
                ElseIf StatusItem.Tag > 7 And StatusItem.Tag <= 15 Then
                    bAlarm = True
                ElseIf StatusItem.Tag > 15 And StatusItem.Tag <= 23 Then
                    bHardFilter = True
                ElseIf StatusItem.Tag > 24 And StatusItem.Tag <= 32 Then
                    bSoftFilter = True
                End If
            Next

            If bStatus Then ReadStatusPara(Drive(MonitorAddress1), 1)
            If bAlarm Then ReadStatusPara(Drive(MonitorAddress1), 2)
            If bHardFilter Then ReadStatusPara(Drive(MonitorAddress1), 3)
            If bSoftFilter Then ReadStatusPara(Drive(MonitorAddress1), 4)

            ListView_RunStatus.BeginUpdate()
            For Each StatusItem As ListViewItem In ListView_RunStatus.Items
                ' Address 0 means no monitored drive, so every value cell is blanked.
                If MonitorAddress1 Then
                    Dim iTag As Short
                    iTag = StatusItem.Tag
                    ' The text is written only when it changed, which avoids needless redraws.
                    If StatusItem.SubItems(2).Text <> Drive(MonitorAddress1).Status(iTag).MemoryValue Then
                        StatusItem.SubItems(2).Text = Drive(MonitorAddress1).Status(iTag).MemoryValue
                    End If
                Else
                    StatusItem.SubItems(2).Text = ""
                End If
            Next
            ListView_RunStatus.EndUpdate()
        End If
    End Sub

    Private Sub ToolStripMenuItem_UserGuide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_UserGuide.Click
        ' sWorkPath is joined directly to the file name, so it must end with a path separator.
        Dim FileName As String = sWorkPath & "KE300 User's Manual.pdf"
        ShellOpen(FileName)
    End Sub

    Private Sub ToolStripMenuItem_SoftwareHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_SoftwareHelp.Click
        ' Opens the program's own user guide from the working folder.
        Dim FileName As String = sWorkPath & "MIC V3.0 User Guide.pdf"
        ShellOpen(FileName)
    End Sub

    Private Sub ToolStripMenuItem_Download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Download.Click
        ' Same pause, clear and restore as the toolbar download button.
        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False
        Dialog_Download.ListView_Parameters.Items.Clear()
        Dialog_Download.ShowDialog()
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub

    Private Sub ToolStripButton_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Help.Click
        ' Same help file as the Software Help menu item.
        Dim FileName As String = sWorkPath & "MIC V3.0 User Guide.pdf"
        ShellOpen(FileName)
    End Sub
End Class
