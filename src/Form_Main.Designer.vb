<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Main
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MenuStrip_Main As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuItem_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Toolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Statusbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_ControlBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_RunStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_AddDrive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_RemoveDrive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_Comms As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_Offline As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Online As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_Option As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_SoftwareHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_UserGuide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Web As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip_Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_Open As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_Upload As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Download As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_Comms As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_AddDrive As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_RemoveDrive As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_SelectStatusItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_Online As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_Offline As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton_Help As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents ListView_Parameters As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControl_CtrlPanel As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_ControlPanel As System.Windows.Forms.TabPage
    Friend WithEvents Panel_Logo As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList_MenuAndParaList As System.Windows.Forms.ImageList
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents StatusStrip_Statusbar As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents SerialPort As System.IO.Ports.SerialPort
    Friend WithEvents TabControl_RunStatus As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_RunStatus As System.Windows.Forms.TabPage
    Friend WithEvents ToolStripMenuItem_Monitor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_MonitorPara As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Upload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Download As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_DriveList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_ParaList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ListView_CurrentDrive As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList_Drive As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStrip_RunStatus As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_DeleteStatusItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_AddStatusItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_SetFlashSpeed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip_ParaList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_ShowDifferent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Refresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel_Control As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox_ControlDrive As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_SetCommsValue As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_RunStopControl As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button_RunREV As System.Windows.Forms.Button
    Friend WithEvents Button_StopFree As System.Windows.Forms.Button
    Friend WithEvents Button_Reset As System.Windows.Forms.Button
    Friend WithEvents Button_StopRamp As System.Windows.Forms.Button
    Friend WithEvents Button_JogFWD As System.Windows.Forms.Button
    Friend WithEvents Button_JogREV As System.Windows.Forms.Button
    Friend WithEvents Button_RunFWD As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComboBox_CommsValueName As System.Windows.Forms.ComboBox
    Friend WithEvents NumericUpDown_SetValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_SetValue As System.Windows.Forms.Button
    Friend WithEvents TextBox_CommsValueDesc As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComboBox_ControlDriveAddress As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip_DriveList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ListView_RunStatus As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader_StatusIndex As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader_StatusName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader_StatusValue1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ComboBox_MonitorDrive1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label_SelectMonitorDrive As System.Windows.Forms.Label
    Friend WithEvents TreeView_DriveList As System.Windows.Forms.TreeView
    Friend WithEvents Timer_ReadStatus As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel_CommsSetting As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel_AlarmText As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel_OnOffLineImage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel_CurrentDrive As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel_RunStopStatus As System.Windows.Forms.ToolStripStatusLabel
End Class
