Public Class Dialog_Upload

    Private Sub Dialog_Upload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ListConnectedDrives(ComboBox_Drive)
    End Sub

    ''' <summary>
    ''' Reads every parameter of the drive's table from the drive, formatted by that table, with
    ''' progress. Returns False when cancelled or when a read failed (its code goes to InfoTip).
    ''' </summary>
    Friend Function UploadParameters(ByVal INV As DriveType) As Boolean
        Dim Group As Short, Index As Short, RtrnCode As Integer
        Dim Names As List(Of String) = ParameterNames(INV.Para)
        Dialog_Progress.ProgressBar.Minimum = 0
        Dialog_Progress.ProgressBar.Maximum = Names.Count
        Dialog_Progress.Text = "Uploading the parameters of " & INV.Desc & " ..."
        ' The progress window is disposed, not closed: Mono ignores Close on it while this modal
        ' dialog is the active form.
        Dialog_Progress.Show(Me)
        Application.DoEvents()
        For i As Integer = 0 To Names.Count - 1
            Dialog_Progress.ProgressBar.Value = i
            If Dialog_Progress.bCanceled Then
                Dialog_Progress.Dispose()
                MessageBox.Show("This action has been cancelled!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            DropGroupIndex(Names(i), Group, Index)
            RtrnCode = ReadDriveFunc(INV.Address, Group + 240, Index)
            If RtrnCode > &HFFFF& Then
                Dialog_Progress.Dispose()
                InfoTip(RtrnCode)
                Return False
            End If
            INV.Para(Group, Index).MemoryValue = FormatValue(INV.Para(Group, Index), RtrnCode)
            ' A 30 ms gap is kept between parameter reads.
            DelayMs(30)
        Next
        Dialog_Progress.Dispose()
        Return True
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If ComboBox_Drive.SelectedIndex < 0 Then Exit Sub
        Dim INV As DriveType = Drive(Val(Mid$(ComboBox_Drive.Text, 2, 3)))
        If Not UploadParameters(INV) Then Exit Sub
        Form_Main.SaveFileDialog.FileName = INV.Name & "-" & INV.Type & ".KE300"
        If Form_Main.SaveFileDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        SaveParameterFile(Form_Main.SaveFileDialog.FileName, INV)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
