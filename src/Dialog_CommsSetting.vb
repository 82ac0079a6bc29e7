''' <summary>
''' Port, baud rate, parity and stop bits for the bus. OK stores them in the Current* variables;
''' the caller opens the port with them (SetOnline) and reports a failure itself.
''' </summary>
Public Class Dialog_CommsSetting

    ' The parity list follows the Parity values (None, Odd, Even); the stop-bit list starts at
    ' StopBits.One.
    Private Sub Dialog_CommsSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboBox_Port.Items.Clear()
        ComboBox_Port.Items.AddRange(SerialPort.GetPortNames())
        ComboBox_Port.Text = CurrentCommsIdx
        ComboBox_Baud.SelectedItem = CStr(CurrentBaud)
        ComboBox_Parity.SelectedIndex = CurrentParity
        ComboBox_StopBits.SelectedIndex = CurrentStopBits - StopBits.One
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        CurrentCommsIdx = Trim(ComboBox_Port.Text)
        CurrentBaud = CInt(ComboBox_Baud.SelectedItem)
        CurrentParity = ComboBox_Parity.SelectedIndex
        CurrentStopBits = ComboBox_StopBits.SelectedIndex + StopBits.One
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
