''' <summary>
''' Port, baud rate, parity and stop bits for the bus. OK stores them in the Current* variables;
''' the caller opens the port with them (SetOnline) and reports a failure itself.
''' </summary>
Public Class Dialog_CommsSetting

    Private Sub Dialog_CommsSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The port list is read again each time, so a port plugged in since the last time shows.
        ComboBox_Port.Items.Clear()
        ComboBox_Port.Items.AddRange(SerialPort.GetPortNames())
        ComboBox_Port.Text = CurrentCommsIdx

        ' A rate that is not in the list is added, so OK keeps it rather than changing it.
        If ComboBox_Baud.Items.IndexOf(CStr(CurrentBaud)) < 0 Then ComboBox_Baud.Items.Add(CStr(CurrentBaud))
        ComboBox_Baud.SelectedIndex = ComboBox_Baud.Items.IndexOf(CStr(CurrentBaud))

        ' Mark and Space are not offered; they leave nothing selected and OK keeps them.
        Select Case CurrentParity
            Case Parity.None
                ComboBox_Parity.SelectedIndex = 0
            Case Parity.Odd
                ComboBox_Parity.SelectedIndex = 1
            Case Parity.Even
                ComboBox_Parity.SelectedIndex = 2
            Case Else
                ComboBox_Parity.SelectedIndex = -1
        End Select

        Select Case CurrentStopBits
            Case StopBits.One
                ComboBox_StopBits.SelectedIndex = 0
            Case StopBits.Two
                ComboBox_StopBits.SelectedIndex = 1
            Case Else
                ComboBox_StopBits.SelectedIndex = -1
        End Select
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Trim(ComboBox_Port.Text) = "" Then
            MessageBox.Show("Please choose or enter a port.", "Communication Settings", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ComboBox_Port.Focus()
            Exit Sub
        End If

        CurrentCommsIdx = Trim(ComboBox_Port.Text)
        If ComboBox_Baud.SelectedIndex >= 0 Then CurrentBaud = CInt(ComboBox_Baud.SelectedItem)
        Select Case ComboBox_Parity.SelectedIndex
            Case 0
                CurrentParity = Parity.None
            Case 1
                CurrentParity = Parity.Odd
            Case 2
                CurrentParity = Parity.Even
        End Select
        Select Case ComboBox_StopBits.SelectedIndex
            Case 0
                CurrentStopBits = StopBits.One
            Case 1
                CurrentStopBits = StopBits.Two
        End Select

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
