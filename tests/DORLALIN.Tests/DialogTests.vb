''' <summary>
''' The communication settings, the search range and its progress, and the monitoring set-up.
''' </summary>
Public Class DialogTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Bus As StandIn

    Public Sub New(ByVal Bus As StandIn)
        Me.Bus = Bus
    End Sub

    ''' <summary>
    ''' Builds the queued answer for the communication settings window: it picks the port and baud,
    ''' parity entry 2 and stop-bits entry 0, which the status label below expects as 8-E-1, then
    ''' presses OK or Cancel as Press says.
    ''' </summary>
    Private Shared Function Settings(ByVal Port As String, ByVal Baud As String, ByVal Press As String) As Reply
        Return New Reply("Dialog_CommsSetting", Sub(W)
                                                     Dim Comms As Dialog_CommsSetting = W
                                                     Comms.ComboBox_Port.Text = Port
                                                     Comms.ComboBox_Baud.SelectedItem = Baud
                                                     Comms.ComboBox_Parity.SelectedIndex = 2
                                                     Comms.ComboBox_StopBits.SelectedIndex = 0
                                                     If Press = "OK" Then Comms.OK_Button.PerformClick() Else Comms.Cancel_Button.PerformClick()
                                                 End Sub)
    End Function

    <Fact>
    Public Sub CommunicationSettingsApplyOnOkKeepOnCancelAndReportABadPort()
        ' Each answer is queued before the click that opens its modal window, because ShowDialog
        ' blocks until the queued handler closes it.
        OnUi(Sub()
                 Try
                     ' Online, OK opens the port again with the new settings.
                     Answer(Settings(Bus.Port, "19200", "OK"))
                     Main().ToolStripMenuItem_Comms.PerformClick()
                     Assert.Equal(Bus.Port & ",19200BPS,8-E-1", Main().ToolStripStatusLabel_CommsSetting.Text)
                     Assert.Equal(30000, ReadDriveFunc(1, 247, 10))

                     ' Cancel must leave the port and baud that the previous OK set, although a
                     ' different port and 4800 were entered.
                     Answer(Settings("/nonexistent", "4800", "Cancel"))
                     Main().ToolStripMenuItem_Comms.PerformClick()
                     Assert.Equal(Bus.Port, CurrentCommsIdx)
                     Assert.Equal(19200, CurrentBaud)

                     ' A port that can't be opened gets SetOnline's error.
                     Answer(Settings("/nonexistent", "9600", "OK"), New Reply("Error"))
                     Main().ToolStripMenuItem_Comms.PerformClick()
                     Assert.Equal("Error", Seen(Seen.Count - 1))
                     Assert.False(Main().SerialPort.IsOpen)
                 Finally
                     ' Whatever fails above, the port is opened again, so later tests sharing the
                     ' fixture start online.
                     Bus.GoOnline()
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub SearchRangeKeepsTheLastAddressNotBelowTheFirst()
        OnUi(Sub()
                 Dim Highest As Decimal
                 Answer(New Reply("Dialog_AddDrive", Sub(W)
                                                          Dim Range As Dialog_AddDrive = W
                                                          ' To is set to 20 before From is raised to 30; the
                                                          ' dialog is expected to pull To up to 30, so the
                                                          ' range never runs backwards.
                                                          Range.NumericUpDown_To.Value = 20
                                                          Range.NumericUpDown_From.Value = 30
                                                          Highest = Range.NumericUpDown_To.Maximum
                                                          Range.OK_Button.PerformClick()
                                                      End Sub))
                 Forms.Dialog_AddDrive.ShowDialog()
                 Assert.Equal(30S, SearchAddressFrom)
                 Assert.Equal(30S, SearchAddressTo)
                 ' The highest address offered is 247, the last address the search range allows.
                 Assert.Equal(247D, Highest)
             End Sub)
    End Sub

    <Fact>
    Public Sub CancelDuringTheSearchClearsTheList()
        OnUi(Sub()
                 Answer(New Reply("Dialog_AddDrive", Sub(W)
                                                          Dim Range As Dialog_AddDrive = W
                                                          Range.NumericUpDown_From.Value = 1
                                                          Range.NumericUpDown_To.Value = 247
                                                          Range.OK_Button.PerformClick()
                                                      End Sub),
                        New Reply("Dialog_Progress", Sub(W) CType(W, Dialog_Progress).Cancel_Button.PerformClick()),
                        New Reply("Warning"))
                 Main().ToolStripButton_AddDrive.PerformClick()
                 Assert.Equal("Warning", Seen(Seen.Count - 1))
                 Assert.Equal(0, Main().TreeView_DriveList.Nodes(0).Nodes.Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub MonitoringSetUpListsTheTickedItemsWithLiveValues()
        OnUi(Sub()
                 Bus.Search()
                 Answer(New Reply("Dialog_MonitorSet", Sub(W)
                                                            Dim Monitor As Dialog_MonitorSet = W
                                                            For i As Integer = 0 To Monitor.CheckedListBox_Status.Items.Count - 1
                                                                Monitor.CheckedListBox_Status.SetItemChecked(i, i < 7)
                                                            Next
                                                            ' Entry 7 is expected to become StatusFlashSpeed 7,
                                                            ' the fastest rate, 50 Hz.
                                                            Monitor.ComboBox_Rate.SelectedIndex = 7
                                                            Monitor.OK_Button.PerformClick()
                                                        End Sub))
                 Main().ToolStripButton_SelectStatusItem.PerformClick()
                 Try
                     Assert.Equal(7, Main().ListView_RunStatus.Items.Count)
                     Assert.Equal(7S, StatusFlashSpeed)
                     Assert.True(WaitFor(Function() Main().ListView_RunStatus.Items(2).SubItems(2).Text = "540.0"))
                 Finally
                     ' Stops the status timer, so it does not keep polling the bus during other
                     ' tests.
                     Main().Timer_ReadStatus.Enabled = False
                 End Try
             End Sub)
    End Sub

End Class
