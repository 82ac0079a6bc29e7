' Sets up the main form's starting communication and drive defaults when it loads, and handles the
' menu bar. The menus show or hide toolbars, the status bar and split panels, open the
' parameter-file, comms, drive and about dialogs, and switch between online and offline. SetOnline
' is the only place shown that reopens the serial port from CurrentCommsIdx, CurrentBaud,
' CurrentParity and CurrentStopBits, and it also brings the menu checks, toolbar buttons and
' status labels into line with IsOffline. Timer_ReadStatus is turned off while the file dialog is
' open and when the form closes, so no status polling runs while the port or the dialogs are in
' use.
Imports System.IO.Ports

Partial Public Class Form_Main
    Inherits System.Windows.Forms.Form

#Region "Private Functions"

    ''' <summary>
    ''' Runs once from Form_Main_Load, before any handler below can use these fields, and only fills
    ''' in values in memory; no port is opened here.
    ''' </summary>
    Private Sub InitVars()

        ' Slots 0 to 14 match groups P0 to PE, so code that indexes this table by group number
        ' needs slot 10 to be group PA.
        KE300GroupName(0) = "P0 - Basic function group"
        KE300GroupName(1) = "P1 - Motor parameter group"
        KE300GroupName(2) = "P2 - Vector control parameter group"
        KE300GroupName(3) = "P3 - V/F control parameter group"
        KE300GroupName(4) = "P4 - Input terminal  group"
        KE300GroupName(5) = "P5 - Output terminal group"
        KE300GroupName(6) = "P6 - Start and stop control parameter group"
        KE300GroupName(7) = "P7 - HMI group"
        KE300GroupName(8) = "P8 - Enhanced Function group"
        KE300GroupName(9) = "P9 - Fault and protection group"
        KE300GroupName(10) = "PA - PID function group"
        KE300GroupName(11) = "Pb - Wobble frequency,fixed length,counting parameter group"
        KE300GroupName(12) = "PC - Multi-step command and simple PLC parameters group"
        KE300GroupName(13) = "Pd - Communication group"
        KE300GroupName(14) = "PE - Reserved parameter group"

        nCurrentMode = 2
        nCommPriority = 10

        bJustStartup = True

        bCOMMNeedInit = False
        ' SetOnline copies these values onto the port when the user first goes online, unless they
        ' have been changed before then.
        CurrentCommsIdx = "COM1"
        CurrentBaud = 9600
        CurrentParity = Parity.None
        CurrentStopBits = StopBits.Two

        WriteToRAM = False

        ' Drive slot 0 is the "All" entry at address 0, and its port fields copy the SerialPort
        ' component's properties as they are at load time, so they can differ from the Current
        ' defaults set just above.
        Drive(0) = New DriveType
        With Drive(0)
            .Name = "All"
            .Type = "KE300 & KE600"
            .Address = 0
            .Desc = "【000】All"
            .CommsIdx = SerialPort.PortName
            .baud = SerialPort.BaudRate
            .Parity = SerialPort.Parity
            .StopBits = SerialPort.StopBits
        End With
    End Sub

#End Region

#Region "Form Ctrl"

    ''' <summary>
    ''' The timer is stopped first so no status read starts after the port closes, and the port is
    ''' closed only when it is open.
    ''' </summary>
    Private Sub Form_Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Timer_ReadStatus.Enabled = False

        IsOffline = True

        If SerialPort.IsOpen Then
            SerialPort.Close()
        End If

        ' Wait for close the serial port
        Delayms(1000)

    End Sub

    Private Sub Form_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Init variebles
        InitVars()
    End Sub

#End Region

#Region "Menus"
    ''' <summary>
    ''' The timer's earlier state is saved and restored rather than simply turned back on, so
    ''' polling that was off before the dialog stays off afterwards.
    ''' </summary>
    Private Sub ToolStripMenuItem_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Open.Click

        Dim PreviousTimerState As Boolean
        PreviousTimerState = Timer_ReadStatus.Enabled
        Timer_ReadStatus.Enabled = False

        Dialog_Download.ListView_Parameters.Items.Clear()
        ' Calls the dialog's open-file handler directly, so the file is picked and the list filled
        ' before the dialog is shown as a modal window.
        Dialog_Download.Button_OpenFile_Click(Dialog_Download.Button_OpenFile, New System.EventArgs)
        Dialog_Download.Text = "Open Parameter File"
        Dialog_Download.ShowDialog()

        Timer_ReadStatus.Enabled = PreviousTimerState

    End Sub

    Private Sub ToolStripMenuItem_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Exit.Click

        ' Close raises FormClosing, which stops the timer, closes the port and waits; End then
        ' ends the whole application.
        Close()

        End

    End Sub

    ''' <summary>
    ''' This handler and the view toggles after it all work the same way: unchecked hides or
    ''' collapses the control, and any other check state shows it.
    ''' </summary>
    Private Sub ToolStripMenuItem_Toolbar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Toolbar.CheckedChanged
        If ToolStripMenuItem_Toolbar.CheckState = CheckState.Unchecked Then
            ToolStrip_Toolbar.Visible = False
        Else
            ToolStrip_Toolbar.Visible = True
        End If
    End Sub

    Private Sub ToolStripMenuItem_Statusbar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Statusbar.CheckedChanged
        If ToolStripMenuItem_Statusbar.CheckState = CheckState.Unchecked Then
            StatusStrip_Statusbar.Visible = False
        Else
            StatusStrip_Statusbar.Visible = True
        End If
    End Sub

    Private Sub ToolStripMenuItem_ControlBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_ControlBar.CheckedChanged
        If ToolStripMenuItem_ControlBar.CheckState = CheckState.Unchecked Then
            SplitContainer1.Panel2Collapsed = True
        Else
            SplitContainer1.Panel2Collapsed = False
        End If
    End Sub

    Private Sub ToolStripMenuItem_RunStatus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_RunStatus.CheckedChanged
        If ToolStripMenuItem_RunStatus.CheckState = CheckState.Unchecked Then
            SplitContainer3.Panel2Collapsed = True
        Else
            SplitContainer3.Panel2Collapsed = False
        End If
    End Sub

    Private Sub ToolStripMenuItem_DriveList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_DriveList.CheckedChanged
        If ToolStripMenuItem_DriveList.CheckState = CheckState.Unchecked Then
            SplitContainer2.Panel1Collapsed = True
        Else
            SplitContainer2.Panel1Collapsed = False
        End If
    End Sub

    Private Sub ToolStripMenuItem_ParaList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_ParaList.CheckedChanged
        If ToolStripMenuItem_ParaList.CheckState = CheckState.Unchecked Then
            SplitContainer3.Panel1Collapsed = True
        Else
            SplitContainer3.Panel1Collapsed = False
        End If
    End Sub

    ''' <summary>
    ''' Passes the toolbar button as the sender, so the menu item and the toolbar button follow one
    ''' code path.
    ''' </summary>
    Private Sub ToolStripMenuItem_AddDrive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddDrive.Click
        ToolStripButton_AddDrive_Click(ToolStripButton_AddDrive, New System.EventArgs)
    End Sub

    Private Sub ToolStripMenuItem_SelectDrive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dialog_MonitorSet.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only when already online is the port reopened, so new settings take effect at once; while
    ''' offline, OK changes nothing on the port.
    ''' </summary>
    Private Sub ToolStripMenuItem_Comms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Comms.Click
        If Dialog_CommsSetting.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If IsOffline = False Then
                SetOnline(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the item is unchecked; the flags set here are set again by SetOnline(False),
    ''' which also closes the port and clears the comms label.
    ''' </summary>
    Private Sub ToolStripMenuItem_Offline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Offline.Click
        If ToolStripMenuItem_Offline.CheckState = CheckState.Unchecked Then
            ToolStripMenuItem_Offline.Checked = True
            ToolStripMenuItem_Online.Checked = False
            ToolStripButton_Offline.Visible = True
            ToolStripButton_Online.Visible = False
            IsOffline = True
            SetOnline(False)

        End If
    End Sub

    ''' <summary>
    ''' The item is checked before the dialog opens; on any result other than OK, the checks go back
    ''' to offline and IsOffline is left as it was.
    ''' </summary>
    Private Sub ToolStripMenuItem_Online_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Online.Click

        If ToolStripMenuItem_Online.CheckState = CheckState.Unchecked Then

            ToolStripMenuItem_Online.Checked = True

            Dialog_CommsSetting.ShowDialog()
            If Dialog_CommsSetting.DialogResult = Windows.Forms.DialogResult.OK Then
                ToolStripMenuItem_Offline.Checked = False
                ToolStripButton_Online.Visible = True
                ToolStripButton_Offline.Visible = False
                IsOffline = False
                SetOnline(True)
            Else
                ToolStripMenuItem_Online.Checked = False
                ToolStripMenuItem_Offline.Checked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the port was reopened or closed, and False after showing the error for any
    ''' exception, such as a port name that cannot be opened.
    ''' </summary>
    Public Function SetOnline(ByVal bVal As Boolean) As Boolean

        Dim sParity As String

        Try
            IsOffline = Not bVal
            If bVal = True Then
                ToolStripMenuItem_Offline.Checked = False
                ToolStripMenuItem_Online.Checked = True

                ToolStripButton_Online.Visible = True
                ToolStripButton_Offline.Visible = False

                ToolStripStatusLabel_OnOffLineImage.BackColor = Color.Lime
                ToolStripStatusLabel_OnOffLineImage.Text = "【Online】"

                IsOffline = False

                ' The port is closed before its settings change because SerialPort rejects a new
                ' PortName while it is open; Close on a port that is already closed does nothing.
                SerialPort.Close()

                With SerialPort
                    .PortName = CurrentCommsIdx
                    .BaudRate = CurrentBaud
                    .Parity = CurrentParity
                    .StopBits = CurrentStopBits
                End With

                ' The menu, buttons, status label and IsOffline are set before this call, so if
                ' Open throws they still show online and only the False return reports the
                ' failure.
                SerialPort.Open()

                ' Parity values other than None, Even and Odd keep the starting "N".
                sParity = "N"
                Select Case CurrentParity
                    Case Parity.None

                        sParity = "N"
                    Case Parity.Even
                        sParity = "E"
                    Case Parity.Odd
                        sParity = "O"
                End Select

                ' CStr gives the stop-bits enum's number, so the defaults show as
                ' "COM1,9600BPS,8-N-2"; the 8 data bits are fixed text and are not read from the
                ' port.
                ToolStripStatusLabel_CommsSetting.Text = CurrentCommsIdx + "," + _
                                                        CStr(CurrentBaud) + "BPS,8-" + _
                                                        sParity + "-" + _
                                                        CStr(CurrentStopBits)
            Else
                ToolStripMenuItem_Online.Checked = False
                ToolStripMenuItem_Offline.Checked = True

                ToolStripButton_Offline.Visible = True
                ToolStripButton_Online.Visible = False

                ToolStripStatusLabel_OnOffLineImage.BackColor = Color.Red
                ToolStripStatusLabel_OnOffLineImage.Text = "【Offline】"

                IsOffline = True

                ' Offline always closes the port and clears the comms label, whatever the port's
                ' state was before.
                SerialPort.Close()

                ToolStripStatusLabel_CommsSetting.Text = ""

            End If

            Return True

        Catch Ex As Exception
            ' The handler covers both branches, so an error while closing is reported the same way
            ' as an error while opening.
            MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

    End Function

    Private Sub ToolStripMenuItem_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_About.Click
        AboutBox.ShowDialog()
    End Sub
#End Region

End Class
