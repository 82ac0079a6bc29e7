''' <summary>
''' The drive link: Modbus frames and their return codes, the text-to-raw conversion of writes, and
''' run control from the control panel.
''' </summary>
Public Class LinkTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly Bus As StandIn

    Public Sub New(ByVal Bus As StandIn)
        Me.Bus = Bus
    End Sub

    <Fact>
    Public Sub ReturnCodesTellValueNoValueNoReplyAndClosedPort()
        OnUi(Sub()
                 Assert.Equal(30000, ReadDriveFunc(1, 247, 10))
                 Assert.Equal(60000, ReadDriveFunc(2, 247, 10))
                 ' An exception reply for a register the drive doesn't hold.
                 Assert.Equal(&H10000, ReadDriveFunc(1, &H55, 0))
                 ' No drive at address 9.
                 Assert.Equal(&H30000, ReadDriveFunc(9, 247, 10))
                 Main().SerialPort.Close()
                 Try
                     Assert.Equal(&H50000, ReadDriveFunc(1, 247, 10))
                 Finally
                     Bus.GoOnline()
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub WritesTurnTheShownTextIntoTheRawValueByStyle()
        OnUi(Sub()
                 Dim INV As New DriveType With {.Address = 1, .Para = ReadParameterInfoFromFile("KE300")}
                 WriteToRAM = False
                 ' Decimal, by Exponent 100; the drive holds it and the table keeps the text.
                 Assert.Equal(1234, WriteFuncToINV(INV, 0, 3, "12.34"))
                 Assert.Equal(1234, ReadDriveFunc(1, 240, 3))
                 Assert.Equal("12.34", INV.Para(0, 3).MemoryValue)
                 ' Hex, digit string, and a negative decimal as its two's complement.
                 Assert.Equal(&HAB, WriteFuncToINV(INV, 7, 2, "00AB"))
                 Assert.Equal(101, WriteFuncToINV(INV, 4, 4, "00101"))
                 Assert.Equal(&H10000 - 10, WriteFuncToINV(INV, 5, 2, "-1.0"))
             End Sub)
    End Sub

    <Fact>
    Public Sub ControlPanelRunsStopsAndSetsTheValueOfTheChosenDrive()
        OnUi(Sub()
                 Bus.Search()
                 Dim Window As Form_Main = Main()
                 Window.ComboBox_ControlDriveAddress.SelectedIndex = 1
                 Window.Timer_ReadStatus.Enabled = True
                 Try
                     Window.Button_RunFWD.PerformClick()
                     Assert.True(WaitFor(Function() Window.ToolStripStatusLabel_RunStopStatus.Text = "Inverter 1: Running Forward"))
                     Assert.Equal(1, ReadDriveFunc(1, 48, 0))

                     Window.NumericUpDown_SetValue.Value = -2500
                     Window.Button_SetValue.PerformClick()
                     Assert.True(WaitFor(Function() ReadDriveFunc(1, 16, 0) = &H10000 - 2500))

                     Window.Button_StopRamp.PerformClick()
                     Assert.True(WaitFor(Function() Window.ToolStripStatusLabel_RunStopStatus.Text = "Inverter 1: Stopped"))
                     Assert.Equal(3, ReadDriveFunc(1, 48, 0))

                     ' "【000】All" is the broadcast address: every drive carries out the command.
                     Window.ComboBox_ControlDriveAddress.SelectedIndex = 0
                     Window.Button_RunREV.PerformClick()
                     Assert.True(WaitFor(Function() ReadDriveFunc(1, 48, 0) = 2 And ReadDriveFunc(2, 48, 0) = 2))
                     Window.Button_StopFree.PerformClick()
                     Assert.True(WaitFor(Function() ReadDriveFunc(1, 48, 0) = 3 And ReadDriveFunc(2, 48, 0) = 3))
                 Finally
                     Window.Timer_ReadStatus.Enabled = False
                 End Try
             End Sub)
    End Sub

End Class
