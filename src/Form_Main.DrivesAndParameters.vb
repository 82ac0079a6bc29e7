' Runs the drive-list tree and the parameter list on the main form. A scan polls each serial
' address in a chosen range for a model code, loads that model's parameter table, and adds a tree
' node, combo entries and one child node per function group. Opening a group node, by double-click
' or by the context-menu refresh, sets CurrentDrive and fills the list through ShowFuncCodeList.
' RefreshValues then reads live values row by row through FlushItem. State shared across handlers
' includes CurrentDrive, DriveCount, the Drive array, the ShowFuncCodeList cache, LastNodeIdx and
' the status timer, which long operations pause while they talk to the drives. While
' Dialog_Progress is visible, tree and list clicks are ignored.
Partial Public Class Form_Main
    Inherits System.Windows.Forms.Form
#Region "Components Events"
    ''' <summary>
    ''' 在线操作，扫描通讯上的变频器。
    ''' 与之搭配使用的控件为：Dialog_Progress。
    ''' </summary>
    Private Sub ToolStripButton_AddDrive_Click( _
        ByVal sender As Object, ByVal e As System.EventArgs _
    ) Handles ToolStripButton_AddDrive.Click
        Dim DriveAddress         As Short
        ' DriveCode starts as "KE300", but every address that passes the model check overwrites
        ' it, because each accepted code has its own Case below.
        Dim DriveCode            As String = "KE300"
        Dim StatusCode           As Integer
        Dim StatusVal            As String
        Dim TestResult           As DialogResult
        ' One NewDrive is reused for every detected address. Each field is assigned below before
        ' it is stored into Drive and into the tree node Tag.
        Dim NewDrive             As DriveType = Nothing
        Dim KE300Paras(,)        As Parameter
        Dim DriveStatus()        As Parameter
        ' FuncGroupIndex starts at zero and is set back to zero after each detected drive, so
        ' every drive's group nodes are numbered from 0.
        Dim FuncGroupIndex       As Short
        Dim FuncGroupCode        As String
        ' 在线操作
        If IsOffline Then
            ' 询问用户是否上线
            TestResult = MessageBox.Show( _
                "In order to perform this action, the program needs to switch to 【Online】." & vbCrLf & _
                "OK to proceed?", "【Offline】", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
            )
            ' 用户选择否，终止交互
            If Not TestResult = vbYes Then GoTo StayOffline
            ' 用户选择是，继续检查通讯情况
            Dialog_CommsSetting.ShowDialog()
            ' Cancelling the comms dialog goes to StayOffline, just like answering No. The form,
            ' the lists and the timer are left untouched.
            If Not Dialog_CommsSetting.DialogResult = DialogResult.OK Then GoTo StayOffline
            ' 使用刚刚选择的通讯设置，进行通讯测试
            ' 如果失败，切回离线状态，返回
            If Not SetOnline(True) Then
                SetOnline(False)
                Exit Sub
            End If
        End If
        ' 已经上线，可以进行正式的自动搜索
        Dialog_AddDrive.ShowDialog()
        ' Cancelling the address-range dialog ends here, before the timer is paused or any list is
        ' cleared, so an aborted search keeps the current drive list.
        If Not Dialog_AddDrive.DialogResult = DialogResult.OK Then Exit Sub
        ' The timer state saved here is restored once the loop ends. When drives are found and the
        ' first one is selected, the timer is later switched on regardless.
        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False ' 开始扫描之后，停止“状态监视定时器”
        ' 初始化进度条件，显示操作对话
        Dialog_Progress.ProgressBar.Minimum = SearchAddressFrom
        Dialog_Progress.ProgressBar.Maximum = SearchAddressTo
        Dialog_Progress.Show(Me)
        ' DoEvents lets the modeless progress dialog paint before the polling loop starts.
        Application.DoEvents()
        ' 进行扫描和检测任务
        DriveCount = 0
        ' 清空所有的控件信息
        ComboBox_MonitorDrive1.Items.Clear()
        ' Index 0 of the monitor combo is always "None" and index 0 of the control combo is "All".
        ' This is why, after the scan, the first drive is selected at index 1 in one and the
        ' control combo is set to index 0.
        ComboBox_MonitorDrive1.Items.Add("【None】")
        ComboBox_ControlDriveAddress.Items.Clear()
        ComboBox_ControlDriveAddress.Items.Add("【000】All")
        ' Only the children of the single root node are cleared. The root stays and later receives
        ' the drive count in its text.
        TreeView_DriveList.Nodes(0).Nodes.Clear()
        For DriveAddress = SearchAddressFrom To SearchAddressTo
            ' 更新进度条信息
            Dialog_Progress.ProgressBar.Value = DriveAddress
            Dialog_Progress.Text = "Searching address【" & CStr(DriveAddress) & _
                "】, 【" & CStr(DriveCount) & "】inverter(s) have been detected"
            ' 如果用户主动取消了扫描，清空列表并终止。
            If Dialog_Progress.bCanceled Then
                DriveCount = 0
                ComboBox_MonitorDrive1.Items.Clear()
                ComboBox_MonitorDrive1.Items.Add("【None】")
                ComboBox_ControlDriveAddress.Items.Clear()
                TreeView_DriveList.Nodes(0).Nodes.Clear()
                Dialog_Progress.Close()
                MessageBox.Show( _
                    "This action has been cancelled." & vbCrLf & _
                    "The inverter list will be clear!", _
                    "Warning", MessageBoxButtons.OK, MessageBoxIcon.Hand _
                )
                Exit Sub
            End If
            ' 对当前地址进行读取，并检查是否有变频器
            StatusCode = ReadDriveFunc(DriveAddress, 247, 10)
            If StatusCode >= 65536 Then GoTo nextdrive
            Select Case StatusCode
                ' The empty Case lets these six codes continue past the Select. Any other reply
                ' skips to nextdrive without adding anything.
                Case 30000, 30001, 60000, 40960, 40976, 41024
                Case Else
                    GoTo nextdrive
            End Select
            ' 取机型代码
            ' Group 12 takes its standard name for each drive; only a KE300A-01 renames it below.
            KE300GroupName(12) = "PC - Multi-step command and simple PLC parameters group"
            Select Case StatusCode
                Case 30000 : DriveCode = "KE300"
                Case 30001 : DriveCode = "KE300X"
                Case 40960 : DriveCode = "KE300A"
                Case 60000 : DriveCode = "KE600"
                ' This writes into the shared KE300GroupName table, which the group loop below
                ' reads for this drive's group nodes.
                Case 40976 : DriveCode = "KE300A-01" : KE300GroupName(12) = "PC - Special parameters group for solar pump inverter"
                Case 41024 : DriveCode = "KE300A-04"
            End Select

            ' 取功率
            Dim CurPower As Single = ReadDriveFunc(DriveAddress, 247, 0) / 10
            ' 取状态
            StatusCode = ReadDriveFunc(DriveAddress, 128, 0)
            If StatusCode = 0 Then
                StatusVal = "Healthy"
            Else
                StatusVal = "Fault"
            End If
            ' 读取参数配置
            KE300Paras = ReadParameterInfoFromFile(DriveCode)
            ' 根据功率调整电流电压设定最大值
            ' 如果当前机型的功率大于 55KW 则修改相应参数。KE300 在此要求上做精确范围定义的阈值是 55KW
            If CurPower > 55 Then
                KE300Paras(1, 3).Exponent = 10 ' 精度改为 10 倍精度
                KE300Paras(1, 6).Exponent = 10000 ' 精度 0.01*10000 = 100, 注意有些功率没有小数点
                KE300Paras(1, 7).Exponent = 10000 ' 精度 0.01*10000 = 100, 注意有些功率没有小数点
                KE300Paras(1, 8).Exponent = 1000  ' 精度 0.1*1000  = 100
                KE300Paras(1, 9).Exponent = 100   ' 精度 1*100   = 100
                KE300Paras(1, 10).Exponent = 10   ' 将原来精度放大 10 倍。KE300 在此要求上的扩大是 10 倍
            End If
            ' 读取状态配置
            DriveStatus = InitialStatusArray(DriveCode)
            ' 创建一个 DriveType 类型的实例。并将此实例与新添加的控件绑定
            NewDrive.Name = "Inverter" & CStr(DriveAddress)
            NewDrive.Type = DriveCode
            NewDrive.Address = DriveAddress
            NewDrive.Desc = "【" & DriveAddress.ToString("D3") & "】Inverter" & CStr(DriveAddress) & "-" & DriveCode
            NewDrive.Power = CurPower
            ' Each drive records the serial port name, baud rate, parity and stop bits that were
            ' in use when it answered the scan.
            NewDrive.CommsIdx = SerialPort.PortName
            NewDrive.baud = SerialPort.BaudRate
            NewDrive.Parity = SerialPort.Parity
            NewDrive.StopBits = SerialPort.StopBits
            NewDrive.Para = KE300Paras
            NewDrive.Status = DriveStatus
            ' 将驱动器总数进行更新
            DriveCount += 1
            ' 添加到驱动器结构中
            Drive(DriveAddress) = NewDrive
            ' 添加到图形界面中
            ' a) 添加到状态监视列表
            Dim NewNode = New TreeNode(NewDrive.Desc & ":" & StatusVal)
            NewNode.Name = "Drive" & CStr(DriveAddress)
            NewNode.Tag = NewDrive
            TreeView_DriveList.Nodes(0).Nodes.Add(NewNode)
            ' b) 添加到驱动器选择下拉列表
            ComboBox_MonitorDrive1.Items.Add(NewDrive.Desc)
            ComboBox_ControlDriveAddress.Items.Add(NewDrive.Desc)
            ' c) 更新组参数字符串
            Do While (Not KE300GroupName(FuncGroupIndex) = "")
                ' 遍历每一个参数组，并创建他们的名称
                FuncGroupCode = KE300GroupName(FuncGroupIndex)
                ' 添加到函数组参数组中
                Dim NewFuncGroupNode = New TreeNode(FuncGroupCode)
                NewFuncGroupNode.Name = NewNode.Name & "M" & CStr(FuncGroupIndex)
                ' The group index is stored as a string Tag and converted back to a Short when
                ' passed to ShowFuncCodeList, where it becomes the first index into the Para
                ' table.
                NewFuncGroupNode.Tag = CStr(FuncGroupIndex)
                NewFuncGroupNode.SelectedImageIndex = 0
                NewFuncGroupNode.ImageIndex = 0
                ' LastNode is the drive node added just above, so the group nodes always attach to
                ' the drive currently being added.
                TreeView_DriveList.Nodes(0).LastNode.Nodes.Add(NewFuncGroupNode)
                ' 遍历下一组
                FuncGroupIndex += 1
            Loop
            FuncGroupIndex = 0
' Both detected and skipped addresses pass through this 30 ms delay before the next address is
' polled.
nextdrive:  DelayMs(30)
        Next
        Dialog_Progress.Close()
        Timer_ReadStatus.Enabled = PreviousTimerState ' 扫描完毕，恢复“状态监视定时器”
        If DriveCount = 0 Then
            ' 如果没有检查到变频器，复位在线状态显示
            MessageBox.Show("Failed to detect the inverter! " & vbCrLf & _
                "Please check the communication cable or make sure the communication setting is correct.", _
                "Connected Inverter【0】", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' When nothing is found, the control combo loses even its "All" entry and status-item
            ' selection is disabled. The monitor combo keeps only "None".
            ComboBox_ControlDriveAddress.Items.Clear()
            ToolStripButton_SelectStatusItem.Enabled = False
            Exit Sub
        Else
            ' 扫描到变频器，显示信息
            MessageBox.Show( _
                CStr(DriveCount) & " inverter(s) have been detected." & vbCrLf & _
                "P0 Group parameters of the first inverter will be automatically displayed in the parameters list." & vbCrLf & _
                "You can click on the inverter or function group icon on the left side to display the other parameters.", _
                "Connected Inverter【" & CStr(DriveCount) & "】", MessageBoxButtons.OK, MessageBoxIcon.Information _
            )
            ToolStripButton_SelectStatusItem.Enabled = True
            TreeView_DriveList.Nodes(0).Text = "Connected Inverter【" & DriveCount.ToString("D") & "】"
            ' CollapseAll closes every node. The first group is then given the open icon by hand,
            ' because it is selected, not expanded.
            TreeView_DriveList.CollapseAll()
            ' 如果节点树中有节点，选择第一个节点
            If TreeView_DriveList.Nodes(0).Nodes.Count() > 0 Then
                ' FirstNode.FirstNode is group 0 of the first drive node, which is the P0 group
                ' named in the message. Since addresses are scanned in ascending order, the first
                ' drive node is the lowest address found.
                TreeView_DriveList.SelectedNode = TreeView_DriveList.Nodes(0).FirstNode.FirstNode
                CurrentDrive = CType(TreeView_DriveList.Nodes(0).FirstNode.Tag, DriveType)
                ' Parent.Text is the drive node's text, including its health word, so the
                ' current-drive label shows the same text as the tree.
                ListView_CurrentDrive.Items(0).Text = TreeView_DriveList.SelectedNode.Parent.Text
                ToolStripStatusLabel_CurrentDrive.Text = ListView_CurrentDrive.Items(0).Text
                ' 设置第一个节点的的选中图标为展开(1)
                TreeView_DriveList.Nodes(0).FirstNode.FirstNode.ImageIndex = 1
                TreeView_DriveList.Nodes(0).FirstNode.FirstNode.SelectedImageIndex = 1
                ' 选择第一个驱动器
                ComboBox_MonitorDrive1.SelectedIndex = 1
                ComboBox_ControlDriveAddress.SelectedIndex = 0
                ' 在参数列表窗口绘制参数
                ListView_Parameters.BeginUpdate()
                ' ForceRefresh is False here, so ShowFuncCodeList skips the rebuild only if its
                ' cached group and table already match.
                ShowFuncCodeList( _
                    CType(TreeView_DriveList.Nodes(0).FirstNode.Tag, DriveType), _
                    CType(TreeView_DriveList.Nodes(0).FirstNode.FirstNode.Tag, Short), _
                    False)
                ' RefreshValues reads from CurrentDrive, so CurrentDrive must be assigned before
                ' this call, as it is above.
                RefreshValues(True)
                ListView_Parameters.EndUpdate()
                ' 启动状态定时器
                Timer_ReadStatus.Enabled = True
            End If
        End If
' This label is reached only when the user declines to go online or cancels the comms dialog.
StayOffline:
    End Sub
    Private Sub TreeView_DriveList_AfterCollapse( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs _
    ) Handles TreeView_DriveList.AfterCollapse
        ' 设置树节点的图标为折叠(0)
        e.Node.ImageIndex = 0
        e.Node.SelectedImageIndex = 0
    End Sub
    Private Sub TreeView_DriveList_AfterExpand( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs _
    ) Handles TreeView_DriveList.AfterExpand
        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
    End Sub
    Private Sub TreeView_DriveList_NodeMouseDoubleClick( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs _
    ) Handles TreeView_DriveList.NodeMouseDoubleClick
        ' Levels are 0 for the root, 1 for a drive and 2 for a function group. Only group nodes
        ' open a parameter list.
        If e.Node.Level < 2 Then Exit Sub
        ' While a scan or refresh shows the progress dialog, double-clicks are ignored, so the
        ' list and CurrentDrive cannot change under a running loop.
        If Dialog_Progress.Visible Then Exit Sub
        ' CollapseAll resets the icons of expanded nodes through the collapse handler. The chosen
        ' group then gets the open icon explicitly.
        TreeView_DriveList.CollapseAll()
        TreeView_DriveList.SelectedNode = e.Node
        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
        ' This resets the icon of the sibling at the previously opened position, where this drive
        ' has one. It has to happen before LastNodeIdx is overwritten on the next line.
        If LastNodeIdx < e.Node.Parent.Nodes.Count Then
            e.Node.Parent.Nodes(LastNodeIdx).ImageIndex = 0
            e.Node.Parent.Nodes(LastNodeIdx).SelectedImageIndex = 0
        End If
        LastNodeIdx = e.Node.Index
        ' CurrentDrive comes from the parent drive node, so later refreshes, FlushItem reads and
        ' edits all target this drive.
        CurrentDrive = CType(e.Node.Parent.Tag, DriveType)
        ListView_CurrentDrive.Items(0).Text = e.Node.Parent.Text
        ToolStripStatusLabel_CurrentDrive.Text = ListView_CurrentDrive.Items(0).Text
        ToolStripMenuItem_ShowDifferent.Checked = False
        ListView_Parameters.BeginUpdate()
        ShowFuncCodeList( _
            CType(e.Node.Parent.Tag, DriveType), _
            CType(e.Node.Tag, Short), _
            False)
        ' 如果点击是驱动器节点，则显示此驱动器的值；如果是参数组节点，则只显示参数组的值。
        ' 同时检查传进来的节点对应的是驱动器还是参数组，Level(0)是列表、Level(1)是驱动器
        If e.Node.Parent.Parent.Index = 0 Then
            Dim TestResult As DialogResult
            Dim bOnline As Boolean
            If IsOffline Then
                TestResult = MessageBox.Show( _
                    "In order to perform this action, the program needs to switch to 【Online】." & vbCrLf & _
                    "OK to proceed?" & vbCrLf & vbCrLf & _
                    "Click on 【Yes】 to refresh the current value of this function group." & vbCrLf & _
                    "Click on 【No】 to view the detailed information of the parameters", _
                    "【Offline】", MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
                )
                ' Answering No skips the read. The list then shows the MemoryValue texts already
                ' stored in the drive's table.
                If TestResult = vbYes Then
                    Dialog_CommsSetting.ShowDialog()
                    If Dialog_CommsSetting.DialogResult = DialogResult.OK Then
                        bOnline = SetOnline(True)
                        If bOnline = False Then
                            SetOnline(False)
                        Else
                            RefreshValues(True)
                        End If
                    End If
                End If
            Else
                ' When already online, every row is reread with ForceRefresh True, so each row is
                ' redrawn and recoloured even if its value is unchanged.
                RefreshValues(True)
            End If
        End If
        ' No path in this handler leaves early after BeginUpdate, so this EndUpdate always pairs
        ' with it, including after the offline prompts.
        ListView_Parameters.EndUpdate()
    End Sub
    Private Sub TreeView_DriveList_NodeMouseClick( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs _
    ) Handles TreeView_DriveList.NodeMouseClick
        If Dialog_Progress.Visible Then Exit Sub
        ' Selecting the clicked node here is what lets "Remove this inverter" and "Refresh This
        ' Function Group" act on the right-clicked node through SelectedNode.
        TreeView_DriveList.SelectedNode = e.Node
        ' The remove actions are enabled only for drive nodes. The Count test is always true
        ' whenever a level-1 node exists.
        If e.Node.Level = 1 And TreeView_DriveList.Nodes(0).Nodes.Count > 0 Then
            ToolStripButton_RemoveDrive.Enabled = True
            ToolStripMenuItem_RemoveDrive.Enabled = True
        Else
            ToolStripButton_RemoveDrive.Enabled = False
            ToolStripMenuItem_RemoveDrive.Enabled = False
        End If
        ' 如果按下鼠标右键，根据节点情况，弹出不同的菜单
        If e.Button = MouseButtons.Right Then
            ' The menu is rebuilt on every right click according to the node level. ItemClicked
            ' matches these exact texts, so any wording change must be made in both places.
            ContextMenuStrip_DriveList.Items.Clear()
            If e.Node.Level = 0 Then
                ContextMenuStrip_DriveList.Items.Add("Search Connected Inverter")
                ContextMenuStrip_DriveList.Items.Add("-")
                ContextMenuStrip_DriveList.Items.Add("Remove All Inverters")
            ElseIf e.Node.Level = 1 Then
                ContextMenuStrip_DriveList.Items.Add("Remove this inverter")
                ContextMenuStrip_DriveList.Items.Add("-")
                ContextMenuStrip_DriveList.Items.Add("Upload Parameters From Inverter")
                ContextMenuStrip_DriveList.Items.Add("Download Parameters To Inverter")
            ElseIf e.Node.Level = 2 Then
                ContextMenuStrip_DriveList.Items.Add("Refresh This Function Group")
            End If
        End If
    End Sub
    Private Sub ContextMenuStrip_DriveList_ItemClicked( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs _
    ) Handles ContextMenuStrip_DriveList.ItemClicked
        ' This local Drive shadows the Drive indexed during the scan, within this handler only.
        Dim Drive As DriveType, DriveIdx As Integer, MenuItem As String = e.ClickedItem.Text
        Select Case MenuItem
            Case "Remove All Inverters"
                ' Remove All clears the nodes under the root and sets the root text to a count of
                ' zero. It also empties the parameter list and both combos and stops the status
                ' timer.
                TreeView_DriveList.Nodes(0).Nodes.Clear()
                DriveCount = 0
                TreeView_DriveList.Nodes(0).Text = "Connected Inverter【" & DriveCount.ToString("D") & "】"
                ListView_Parameters.Items.Clear()
                ComboBox_ControlDriveAddress.Items.Clear()
                ComboBox_MonitorDrive1.Items.Clear()
                Timer_ReadStatus.Enabled = False
            Case "Search Connected Inverter"
                ' Searching reruns the toolbar handler, which clears and rebuilds every list
                ' itself.
                ToolStripButton_AddDrive_Click(ToolStripButton_AddDrive, New System.EventArgs)
            Case "Remove this inverter"
                Drive = CType(TreeView_DriveList.SelectedNode.Tag, DriveType)
                ' FindString matches by prefix. Because every Desc starts with its padded address,
                ' the first match is this drive's entry. If that entry is selected, the selection
                ' moves to entry 0 before the removal.
                DriveIdx = ComboBox_ControlDriveAddress.FindString(Drive.Desc)
                If ComboBox_ControlDriveAddress.SelectedIndex = DriveIdx Then
                    ComboBox_ControlDriveAddress.SelectedIndex = 0
                End If
                ComboBox_ControlDriveAddress.Items.RemoveAt(DriveIdx)
                DriveIdx = ComboBox_MonitorDrive1.FindString(Drive.Desc)
                If ComboBox_MonitorDrive1.SelectedIndex = DriveIdx Then
                    ComboBox_MonitorDrive1.SelectedIndex = 0
                    ListView_RunStatus.Items.Clear()
                End If
                ComboBox_MonitorDrive1.Items.RemoveAt(DriveIdx)
                ' Drives are compared by address. If the removed drive is the one whose group is
                ' shown, the list is emptied and the labels show a disconnected placeholder.
                If Drive.Address = CurrentDrive.Address Then
                    ListView_Parameters.Items.Clear()
                    ListView_CurrentDrive.Items(0).Text = "【000】Inverter0:Disconnected"
                    ToolStripStatusLabel_CurrentDrive.Text = "【000】Inverter0:Disconnected"
                End If
                TreeView_DriveList.SelectedNode.Remove()
                DriveCount -= 1
                TreeView_DriveList.Nodes(0).Text = "Connected Inverter【" & DriveCount.ToString("D") & "】"
                ' Removing the last drive resets everything Remove All resets, and additionally
                ' clears the run-status list and both current-drive labels.
                If DriveCount = 0 Then
                    ListView_Parameters.Items.Clear()
                    ComboBox_ControlDriveAddress.Items.Clear()
                    ComboBox_MonitorDrive1.Items.Clear()
                    Timer_ReadStatus.Enabled = False
                    ListView_RunStatus.Items.Clear()
                    ListView_CurrentDrive.Items(0).Text = "【000】Inverter0:Disconnected"
                    ToolStripStatusLabel_CurrentDrive.Text = "【000】Inverter0:Disconnected"
                End If
            Case "Upload Parameters From Inverter"
                ToolStripButton_Upload_Click(ToolStripButton_Upload, New System.EventArgs)
            Case "Download Parameters To Inverter"
                ToolStripButton_Download_Click(ToolStripButton_Download, New System.EventArgs)
            Case "Refresh This Function Group"
                ' Refresh reuses the double-click handler with a synthetic left double-click on
                ' the selected node. That node is at level 2 because this item is offered only for
                ' group nodes.
                TreeView_DriveList_NodeMouseDoubleClick(Me.TreeView_DriveList, New TreeNodeMouseClickEventArgs(TreeView_DriveList.SelectedNode, MouseButtons.Left, 2, 1, 1))
        End Select
    End Sub
    Private Sub ToolStripButton_Open_Click( _
            ByVal sender As Object, ByVal e As EventArgs _
        ) Handles ToolStripButton_Open.Click
        Dim PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False
        Dialog_Download.ListView_Parameters.Items.Clear()
        ' The file picker runs first, by calling Dialog_Download's own open-file handler directly.
        ' The dialog is then shown with an "Open" title, and the saved timer state is restored
        ' after it closes.
        Dialog_Download.Button_OpenFile_Click(Dialog_Download.Button_OpenFile, New EventArgs())
        Dialog_Download.Text = "Open Parameter File"
        Dialog_Download.ShowDialog()
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub
    Private Sub ToolStripButton_Comms_Click( _
            ByVal sender As Object, ByVal e As EventArgs _
        ) Handles ToolStripButton_Comms.Click
        ' SetOnline(True) is called again only if the form was already online when the settings
        ' were confirmed. An offline form stays offline.
        If Dialog_CommsSetting.ShowDialog() = DialogResult.OK Then
            If Not IsOffline Then SetOnline(True)
        End If
    End Sub
    Private Sub ToolStripButton_SelectStatusItem_Click( _
            ByVal sender As Object, ByVal e As EventArgs _
        ) Handles ToolStripButton_SelectStatusItem.Click
        ' Stop status checking timer.
        Timer_ReadStatus.Stop()
        ' Show the configuration dialog to setup status registers and bits.
        Dialog_MonitorSet.ShowDialog()
        ' Resume status checking timer.
        Timer_ReadStatus.Start()
    End Sub
    Private Sub ToolStripButton_Online_Click( _
            ByVal sender As Object, ByVal e As EventArgs _
        ) Handles ToolStripButton_Online.Click
        ToolStripMenuItem_Offline_Click(ToolStripMenuItem_Offline, New System.EventArgs)
    End Sub
    Private Sub ToolStripButton_Offline_Click( _
                   ByVal sender As Object, ByVal e As EventArgs _
               ) Handles ToolStripButton_Offline.Click
        ToolStripMenuItem_Online_Click(ToolStripMenuItem_Online, New EventArgs())
    End Sub
#End Region
#Region "Parameter list"
    Private Sub ShowFuncCodeList( _
        ByVal SelectedDrive As DriveType, ByVal Group As Short, ByVal ForceRefresh As Boolean _
    )
        ' The list is kept only while it shows this group of this drive's own table. Pass
        ' ForceRefresh as True to rebuild it anyway.
        If (Group = nFuncCurrentGroup) And (SelectedDrive.Para Is FuncCurrentPara) And (Not ForceRefresh) Then Exit Sub
        nFuncCurrentGroup = Group
        FuncCurrentPara = SelectedDrive.Para
        Dim FuncCodeCount As Short, ParaItem As ListViewItem
        ListView_Parameters.Items.Clear()
        FuncCodeCount = 0
        ' Rows of a group are added up to the first entry with an empty Desc, so each group in the
        ' table must end with such an entry. The columns are code, description, current value,
        ' default and common, which makes SubItems(2) the current-value column.
        Do While Not SelectedDrive.Para(Group, FuncCodeCount).Desc = ""
            With SelectedDrive.Para(Group, FuncCodeCount)
                ParaItem = New ListViewItem( _
                    New String() { _
                        .ParaName, .Desc, .MemoryValue, .DefaultValue, .Common} _
                )
            End With
            ' RW_Running, RW_Stopped and RW_Reserved get state images 2, 3 and 4. Any other
            ' CanWrite value leaves the row without a state image.
            Select Case SelectedDrive.Para(Group, FuncCodeCount).CanWrite
                Case ENUM_RWState.RW_Running
                    ParaItem.StateImageIndex = 2
                Case ENUM_RWState.RW_Stopped
                    ParaItem.StateImageIndex = 3
                Case ENUM_RWState.RW_Reserved
                    ParaItem.StateImageIndex = 4
            End Select
            ListView_Parameters.Items.Add(ParaItem)
            FuncCodeCount += 1
        Loop
    End Sub

    Public Sub RefreshValues(ByVal ForceRefresh As Boolean)
        ' No running parameters, if no parameters there
        If ListView_Parameters.Items.Count <= 0 Then Exit Sub
        If IsOffline Then
            Dim TestResult = MessageBox.Show( _
                "In order to perform this action, the program needs to switch to 【Online】." & vbCrLf & _
                "OK to proceed?", "【Offline】", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
            )
            ' Unlike the tree and edit handlers, Yes here calls SetOnline(True) directly without
            ' first showing the comms dialog.
            If TestResult = DialogResult.Yes Then
                If SetOnline(True) = False Then
                    SetOnline(False)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If
        Dim FuncCodeCount As Short, PreviousTimerState As Boolean = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False
        Dialog_Progress.ProgressBar.Minimum = 0
        ' Maximum is the row count, while Value runs from 0 to Count - 1 in the loop below.
        Dialog_Progress.ProgressBar.Maximum = ListView_Parameters.Items.Count
        Dialog_Progress.Show(Me)
        Application.DoEvents()
        ' Rows are read one at a time in list order, each through FlushItem against CurrentDrive,
        ' with a 30 ms pause between reads.
        For FuncCodeCount = 0 To ListView_Parameters.Items.Count - 1
            Dialog_Progress.Text = "Refreshing the current function group ..."
            Dialog_Progress.ProgressBar.Value = FuncCodeCount
            ' After a cancel, the Close and timer restore after the loop still run. Rows already
            ' read keep their new values and the remaining rows keep their old ones.
            If Dialog_Progress.bCanceled Then
                Dialog_Progress.Close()
                MessageBox.Show("This action has been cancelled!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit For
            End If
            FlushItem(CurrentDrive, FuncCodeCount, ForceRefresh)
            DelayMs(30)
        Next
        Dialog_Progress.Close()
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub

    Private Sub FlushItem(ByVal SelectedDrive As DriveType, ByVal idx As Short, ByVal ForceRefresh As Boolean)
        Dim GroupIndex As Short, ParaIndex As Short
        ' This guard rejects indices beyond the row count before the error handler is installed.
        If idx > ListView_Parameters.Items.Count Then Exit Sub
        ' From here on, any runtime error jumps to ReadFailed and is cleared. The row is then left
        ' as it was and RefreshValues moves on to the next row.
        On Error GoTo ReadFailed
        Dim ParaValue As Integer
        Dim ParaCode As String = ListView_Parameters.Items(idx).Text
        ' GroupIndex and ParaIndex are used as set by DropGroupIndex from the row's parameter
        ' code. They index the drive's table and form the register address.
        DropGroupIndex(ParaCode, GroupIndex, ParaIndex)
        ' The register group is the table group plus 240, so group 0 is read as 240 and group 12
        ' as 252.
        Dim FuncGroup As Short = GroupIndex + 240
        Dim FuncIndex As Short = ParaIndex
        Dim RetryCount As Short = 0
        ' The body runs at least once and repeats only while the reading is above 65535 and fewer
        ' than nRetryCount reads have been made. With nRetryCount 3 and every read failing, there
        ' are 3 reads and the last failing value is kept.
        Do
            ParaValue = ReadDriveFunc(SelectedDrive.Address, FuncGroup, FuncIndex)
            RetryCount += 1
        Loop Until RetryCount >= nRetryCount Or ParaValue <= 65535
        ' RTN_NoValue means no value was read. The row then keeps its old text, colour and Tag.
        If ParaValue = RTN_NoValue Then Exit Sub
        ' Tag caches the last raw value shown in this row. An unchanged reading skips the redraw
        ' unless ForceRefresh is set.
        If Not ForceRefresh And ListView_Parameters.Items(idx).Tag = ParaValue Then Exit Sub
        ListView_Parameters.Items(idx).Tag = ParaValue
        ' The text GenValue builds from the raw reading is stored in the drive's table as well as
        ' shown, so ShowFuncCodeList and the colour test below both use the new value.
        SelectedDrive.Para(GroupIndex, ParaIndex).MemoryValue = GenValue(GroupIndex, ParaIndex, ParaValue)
        ListView_Parameters.Items(idx).SubItems(2).Text = SelectedDrive.Para(GroupIndex, ParaIndex).MemoryValue
        ' Read-only rows are never coloured and keep whatever background they already had.
        If SelectedDrive.Para(GroupIndex, ParaIndex).CanWrite = ENUM_RWState.RW_Reserved Then Exit Sub
        ' Current and default values are compared as stored text. A differing value marks the row
        ' MistyRose; an equal value sets it back to White.
        If Not SelectedDrive.Para(GroupIndex, ParaIndex).MemoryValue = SelectedDrive.Para(GroupIndex, ParaIndex).DefaultValue Then
            ListView_Parameters.Items(idx).BackColor = Color.MistyRose
            Exit Sub
        End If
        ListView_Parameters.Items(idx).BackColor = Color.White
        Exit Sub
' Execution reaches here only through a runtime error after On Error was set.
ReadFailed:
        Err.Clear()
    End Sub

    Private Sub ListView_Parameters_MouseClick( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs _
    ) Handles ListView_Parameters.MouseClick
        If Dialog_Progress.Visible Then Exit Sub
        ' Only a right click changes the menu items. Edit, Refresh and ShowDifferent are enabled
        ' only while the list has rows.
        If e.Button = MouseButtons.Right Then
            If ListView_Parameters.Items.Count = 0 Then
                ToolStripMenuItem_Edit.Enabled = False
                ToolStripMenuItem_Refresh.Enabled = False
                ToolStripMenuItem_ShowDifferent.Enabled = False
            Else
                ToolStripMenuItem_Edit.Enabled = True
                ToolStripMenuItem_Refresh.Enabled = True
                ToolStripMenuItem_ShowDifferent.Enabled = True
            End If
        End If
    End Sub

    Private Sub ListView_Parameters_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView_Parameters.DoubleClick
        If Dialog_Progress.Visible Then Exit Sub
        If ListView_Parameters.Items.Count <= 0 Then Exit Sub

        Dim Group As Short, Idx As Short, bOnline As Boolean, PreviousTimerState As Boolean
        ' Whatever the answer, and whether or not going online succeeds, execution continues to
        ' the edit dialog. The prompt text says No only shows the parameter details.
        If IsOffline Then
            Dim TestResult = MessageBox.Show( _
                "In order to perform this action, the program needs to switch to 【Online】." & vbCrLf & _
                "OK to proceed?" & vbCrLf & vbCrLf & _
                "Click on 【Yes】 to edit the parameter." & vbCrLf & _
                "Click on 【No】 to view the detailed information of the parameter", _
                "【Offline】", MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 _
            )
            If TestResult = vbYes Then
                Dialog_CommsSetting.ShowDialog()
                If Dialog_CommsSetting.DialogResult = DialogResult.OK Then
                    ' The port is configured from CurrentCommsIdx, CurrentBaud, CurrentParity and
                    ' CurrentStopBits before SetOnline(True) is tried.
                    With SerialPort
                        .PortName = CurrentCommsIdx
                        .BaudRate = CurrentBaud
                        .Parity = CurrentParity
                        .StopBits = CurrentStopBits
                    End With
                    bOnline = SetOnline(True)
                    If bOnline = False Then
                        SetOnline(False)
                    End If
                End If
            End If
        End If
        ' SelectedItems(0) is the double-clicked row. Its code gives Group and Idx, which are used
        ' after the dialog to redraw that row from CurrentDrive's table.
        DropGroupIndex(ListView_Parameters.SelectedItems(0).Text, Group, Idx)
        PreviousTimerState = Timer_ReadStatus.Enabled : Timer_ReadStatus.Enabled = False
        Dialog_SetValue.ShowDialog()
        If Dialog_SetValue.DialogResult = DialogResult.OK Then
            ' Only OK redraws the row. The shown value is taken back from CurrentDrive's table,
            ' and the colour follows the same rule as FlushItem, with reserved rows left
            ' uncoloured.
            ListView_Parameters.SelectedItems(0).SubItems(2).Text = CurrentDrive.Para(Group, Idx).MemoryValue
            If Not CurrentDrive.Para(Group, Idx).CanWrite = ENUM_RWState.RW_Reserved Then
                If Not CurrentDrive.Para(Group, Idx).MemoryValue = CurrentDrive.Para(Group, Idx).DefaultValue Then
                    ListView_Parameters.SelectedItems(0).BackColor = Color.MistyRose
                Else
                    ListView_Parameters.SelectedItems(0).BackColor = Color.White
                End If
            End If
        End If
        Timer_ReadStatus.Enabled = PreviousTimerState
    End Sub
#End Region
End Class
