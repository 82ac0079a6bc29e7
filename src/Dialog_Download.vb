''' <summary>
''' Loads a parameter file into CurrentEditDrive, lets each value be edited, saves it again, or
''' writes it to a chosen drive. The file's first line names the drive model, and that model's table
''' supplies every row. Each later line holds one name=value pair. LoadParameterFile fills both
''' CurrentEditDrive and the list. The double-click editor and DownloadParameters then work on
''' CurrentEditDrive, so a file must be loaded before either does anything; saving and downloading
''' exit while the list is empty. The target address is read from the drive combo's text.
''' </summary>
Public Class Dialog_Download

    Private Sub Dialog_Download_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ComboBox_Drive's text is where Button_Download_Click later reads the target address
        ' from.
        ListConnectedDrives(ComboBox_Drive)
    End Sub

    ''' <summary>
    ''' Asks for a parameter file and loads it into CurrentEditDrive and the list.
    ''' </summary>
    Public Sub Button_OpenFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_OpenFile.Click
        ' Cancelling the file dialog keeps the set already loaded.
        If Form_Main.OpenFileDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        Try
            LoadParameterFile(Form_Main.OpenFileDialog.FileName)
        Catch ex As Exception
            ' An empty file ends up here, because Lines(0) does not exist. CurrentEditDrive may
            ' already have been replaced by then, while the list still shows the earlier rows.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' CurrentEditDrive gets the table of the file's model with the file's values, and the list a
    ''' row per parameter, coloured as the main list colours them.
    ''' </summary>
    Friend Sub LoadParameterFile(ByVal FileName As String)
        Dim Lines() As String = IO.File.ReadAllLines(FileName)
        Dim Field() As String, Group As Short, Index As Short
        CurrentEditDrive = New DriveType
        CurrentEditDrive.Name = IO.Path.GetFileNameWithoutExtension(FileName)
        CurrentEditDrive.Type = Trim(Lines(0))
        CurrentEditDrive.Para = ReadParameterInfoFromFile(CurrentEditDrive.Type)
        For i As Integer = 1 To Lines.Length - 1
            Field = Lines(i).Split("="c)
            ' Blank lines, and lines such as "a=b=c" that split into three fields, are skipped.
            If Field.Length <> 2 Then Continue For
            ' DropGroupIndex turns the name into the Group and Index used to address the table.
            DropGroupIndex(Field(0), Group, Index)
            CurrentEditDrive.Para(Group, Index).MemoryValue = Field(1)
        Next

        ListView_Parameters.BeginUpdate()
        ListView_Parameters.Items.Clear()
        ' The rows follow the order ParameterNames gives, not the order of the file.
        For Each ParaName As String In ParameterNames(CurrentEditDrive.Para)
            DropGroupIndex(ParaName, Group, Index)
            Dim ParaItem As ListViewItem
            With CurrentEditDrive.Para(Group, Index)
                ' The column order matters: the editor takes the name from Text, and the value
                ' sits in SubItems(2).
                ParaItem = New ListViewItem(New String() {.ParaName, .Desc, .MemoryValue, .DefaultValue, .Common})
            End With
            ColourRow(ParaItem, Group, Index)
            ListView_Parameters.Items.Add(ParaItem)
        Next
        ListView_Parameters.EndUpdate()
    End Sub

    ''' <summary>
    ''' A value off its default shows MistyRose; read-only rows are never coloured.
    ''' </summary>
    Private Sub ColourRow(ByVal ParaItem As ListViewItem, ByVal Group As Short, ByVal Index As Short)
        With CurrentEditDrive.Para(Group, Index)
            ' Reserved rows keep the list's default colour.
            If .CanWrite = ENUM_RWState.RW_Reserved Then Exit Sub
            ' The comparison is on text, so "50" against a default of "50" shows White, while
            ' "50.0" shows MistyRose.
            ParaItem.BackColor = If(.MemoryValue = .DefaultValue, Color.White, Color.MistyRose)
        End With
    End Sub

    Private Sub ListView_Parameters_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView_Parameters.DoubleClick
        If ListView_Parameters.FocusedItem Is Nothing Then Exit Sub
        Dim Group As Short, Index As Short
        ' Dialog_EditParaFile edits the focused row and stores the result in CurrentEditDrive.
        If Dialog_EditParaFile.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' The row's first column holds the parameter name, so it yields the same Group and Index
        ' as at load time.
        DropGroupIndex(ListView_Parameters.FocusedItem.Text, Group, Index)
        ListView_Parameters.FocusedItem.SubItems(2).Text = CurrentEditDrive.Para(Group, Index).MemoryValue
        ColourRow(ListView_Parameters.FocusedItem, Group, Index)
    End Sub

    Private Sub ListView_Parameters_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListView_Parameters.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            ' Only Enter is handled; any other key reaches the list as usual.
            ListView_Parameters_DoubleClick(ListView_Parameters, New System.EventArgs)
            e.Handled = True
        End If
    End Sub

    Private Sub Button_SaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_SaveFile.Click
        If ListView_Parameters.Items.Count = 0 Then Exit Sub
        If Form_Main.SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
            SaveParameterFile(Form_Main.SaveFileDialog.FileName, CurrentEditDrive)
        End If
    End Sub

    ''' <summary>
    ''' Writes every writable parameter of the set to the drive at Address, with progress. Returns
    ''' how many writes failed, or -1 when cancelled.
    ''' </summary>
    Friend Function DownloadParameters(ByVal Address As Short) As Integer
        Dim Target As DriveType = CurrentEditDrive, Group As Short, Index As Short, Failed As Integer
        Target.Address = Address
        Dim Names As List(Of String) = ParameterNames(Target.Para)
        Dialog_Progress.ProgressBar.Minimum = 0
        Dialog_Progress.ProgressBar.Maximum = Names.Count
        Dialog_Progress.Text = "Downloading the parameters ..."
        ' The progress window is disposed, not closed: Mono ignores Close on it while this modal
        ' dialog is the active form.
        Dialog_Progress.Show(Me)
        ' Lets the progress window paint before the loop starts talking to the bus.
        Application.DoEvents()
        For i As Integer = 0 To Names.Count - 1
            Dialog_Progress.ProgressBar.Value = i
            ' Cancel is checked once before each parameter, so one write can still finish after
            ' the click.
            If Dialog_Progress.bCanceled Then
                Dialog_Progress.Dispose()
                MessageBox.Show("This action has been cancelled!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return -1
            End If
            DropGroupIndex(Names(i), Group, Index)
            ' Reserved parameters and empty values are skipped and are not counted as failures.
            If Target.Para(Group, Index).CanWrite = ENUM_RWState.RW_Reserved Or Target.Para(Group, Index).MemoryValue = "" Then Continue For
            ' A return code above &HFFFF counts as one failed write; the loop carries on with the
            ' next parameter.
            If WriteFuncToINV(Target, Group, Index, Target.Para(Group, Index).MemoryValue) > &HFFFF& Then Failed += 1
            ' Keeps a 30 ms gap between writes.
            DelayMs(30)
        Next
        Dialog_Progress.Dispose()
        Return Failed
    End Function

    Private Sub Button_Download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Download.Click
        If ComboBox_Drive.SelectedIndex < 0 Or ListView_Parameters.Items.Count = 0 Then Exit Sub
        ' "【005】Inverter5" gives "005", which is address 5.
        Dim Failed As Integer = DownloadParameters(Val(Mid$(ComboBox_Drive.Text, 2, 3)))
        ' -1 means cancelled, and that message has already been shown.
        If Failed < 0 Then Exit Sub
        ' The warning icon appears as soon as one write has failed.
        MessageBox.Show("The parameters have been downloaded to " & ComboBox_Drive.Text & "." & vbCrLf & _
                        CStr(Failed) & " write(s) failed.", "Download Parameters", MessageBoxButtons.OK, _
                        If(Failed = 0, MessageBoxIcon.Information, MessageBoxIcon.Warning))
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
