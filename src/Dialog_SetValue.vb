''' <summary>
''' A modal dialog for viewing and editing one drive parameter, chosen by the focused row of the
''' main form's parameter list. On first activation it resolves that row's code into group M and
''' index P, then fills name, description, current and default values, and range from
''' CurrentDrive.Para(M, P). It also decides whether editing is allowed: not when offline, not for
''' reserved parameters, and not for stop-only parameters while the drive runs. Min or Max text
''' starting with "P" names another parameter whose live value is read from the drive. OK checks the
''' characters against the parameter's style, checks the range, formats the text through GetShowStr,
''' updates the list row and passes the value to WriteFuncToINV.
''' </summary>
Public Class Dialog_SetValue

    ''' <summary>
    ''' Activated fires each time the form regains focus, so this flag makes population run once per
    ''' load; without it, returning to the dialog would overwrite what the user typed. Load resets
    ''' it to False.
    ''' </summary>
    Private isnotFirst As Boolean
    ''' <summary>
    ''' Group and index filled by DropGroupIndex in Activated; every other method indexes
    ''' CurrentDrive.Para with them, so Activated must run before OK is pressed.
    ''' </summary>
    Dim M As Short, P As Short
    Private mMax, mMin As Double
    Private newVal As Double

    ''' <summary>
    ''' Reads the fields M and P rather than Group and Index. For decimal style, Exponent picks the
    ''' decimal places: Exponent 100 with "12.5" gives "12.50", and any other exponent returns the
    ''' input unchanged. Hex is padded to the length of DefaultValue, so "a" with default "0000"
    ''' gives "000A", and lengths outside 1 to 4 give "". Binary style pads with zeros by the
    ''' DefaultValue pattern, so "101" with "00000" gives "00101". Unknown styles give "".
    ''' </summary>
    Private Function GetShowStr(ByVal Group As Short, ByVal Index As Short, ByVal InputText As String) As String
        Dim ShowStr As String = ""
        Dim DecValue As Single
        Dim HexValue As Integer
        Dim DigitValue As Integer
        Select Case CurrentDrive.Para(M, P).Style
            '0:DEC; 1:Hex; 2:BIN
            Case ENUM_ParaStyle.ParaStyle_0
                DecValue = Val(InputText)
                Select Case CurrentDrive.Para(M, P).Exponent
                    Case 1
                        ShowStr = Format(DecValue, "####0")
                    Case 10
                        ShowStr = Format(DecValue, "####0.0")
                    Case 100
                        ShowStr = Format(DecValue, "####0.00")
                    Case 1000
                        ShowStr = Format(DecValue, "####0.000")
                    Case 10000
                        ShowStr = Format(DecValue, "####0.0000")
                    Case Else
                        ShowStr = InputText
                End Select
            Case ENUM_ParaStyle.ParaStyle_1
                ' The trailing "&" makes Val read a Long, so "FFFF" becomes 65535 rather than a
                ' negative 16-bit value.
                HexValue = Val("&H" & InputText & "&")
                Select Case Len(CurrentDrive.Para(M, P).DefaultValue)
                    Case 1
                        ShowStr = UCase(HexValue.ToString("X1"))
                    Case 2
                        ShowStr = UCase(HexValue.ToString("X2"))
                    Case 3
                        ShowStr = UCase(HexValue.ToString("X3"))
                    Case 4
                        ShowStr = UCase(HexValue.ToString("X4"))
                End Select
            Case ENUM_ParaStyle.ParaStyle_2
                DigitValue = Val(InputText)
                Select Case CurrentDrive.Para(M, P).DefaultValue
                    Case "0"
                        ShowStr = Format(DigitValue, "0")
                    Case "00"
                        ShowStr = Format(DigitValue, "00")
                    Case "000"
                        ShowStr = Format(DigitValue, "000")
                    Case "0000"
                        ShowStr = Format(DigitValue, "0000")
                    Case "00000"
                        ShowStr = Format(DigitValue, "00000")
                    Case Else
                        ShowStr = InputText
                End Select
            Case Else
                ShowStr = ""
        End Select
        Return ShowStr
    End Function

    ''' <summary>
    ''' Sets only the first editability state from IsOffline; Activated repeats and refines it per
    ''' parameter.
    ''' </summary>
    Private Sub Dialog_SetValue_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        isnotFirst = False
        If IsOffline Then
            Me.TextBox_CurrentValue.ReadOnly = True
            Me.OK_Button.Enabled = False
        Else
            Me.TextBox_CurrentValue.ReadOnly = False
            Me.OK_Button.Enabled = True
        End If

    End Sub

    Private Sub Dialog_SetValue_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If isnotFirst Then Exit Sub
        isnotFirst = True
        '传递过来的参数反算成组、序值
        Dim RefGroup, RefIndex As Short
        Dim RefValue As Integer
        Dim ParaCode As String
        ' Assumes the main list has a focused item when the dialog opens.
        ParaCode = Trim(Form_Main.ListView_Parameters.FocusedItem.Text)
        DropGroupIndex(ParaCode, M, P)
        GroupBox_SetValue.Text = CurrentDrive.Para(M, P).ParaName
        Label_Desc.Text = CurrentDrive.Para(M, P).Desc
        TextBox_CurrentValue.Text = CurrentDrive.Para(M, P).MemoryValue
        TextBox_DefaultValue.Text = CurrentDrive.Para(M, P).DefaultValue
        Label_Common.Text = CurrentDrive.Para(M, P).Common & vbCrLf & vbCrLf
        ' A checked box means the write is not RAM-only; OK copies the box back into the shared
        ' WriteToRAM flag.
        CheckBox_EEPROM.Checked = WriteToRAM = False

        If IsOffline Then
            Me.Text = "View Parameter Detail Information in 【Offline】state"
            TextBox_CurrentValue.ReadOnly = True
            OK_Button.Enabled = False
        Else
            OK_Button.Enabled = True
            ' Reserved parameters are always read-only, and RW_Stopped ones are read-only only
            ' while CurrentDrive.isRunning is true. OK stays enabled in both cases.
            If CurrentDrive.Para(M, P).CanWrite = ENUM_RWState.RW_Reserved Then
                Me.Text = "Read-Only"
                TextBox_CurrentValue.ReadOnly = True
            ElseIf CurrentDrive.Para(M, P).CanWrite = ENUM_RWState.RW_Stopped And CurrentDrive.isRunning Then
                TextBox_CurrentValue.ReadOnly = True
                Me.Text = "No editor when running"
            Else
                Me.Text = "Edit Parameter【Online】"
                TextBox_CurrentValue.ReadOnly = False
                TextBox_CurrentValue.Focus()
                TextBox_CurrentValue.SelectAll()
            End If
        End If

        '绘制范围和默认值
        If Microsoft.VisualBasic.Left(Trim(CurrentDrive.Para(M, P).Min), 1) = "P" Then
            ' The referenced parameter's value is read with the group offset by 240, so a
            ' reference to group 3 reads group 243. Results above 65535 are not shown, and
            ' TextBox_Min keeps its prior text.
            DropGroupIndex(Trim(CurrentDrive.Para(M, P).Min), RefGroup, RefIndex)
            RefValue = ReadDriveFunc(CurrentDrive.Address, RefGroup + 240, RefIndex)
            If RefValue <= 65535 Then
                TextBox_Min.Text = GenValue(RefGroup, RefIndex, RefValue)
            End If
        Else
            TextBox_Min.Text = CurrentDrive.Para(M, P).Min
        End If
        If Microsoft.VisualBasic.Left(Trim(CurrentDrive.Para(M, P).Max), 1) = "P" Then
            DropGroupIndex(Trim(CurrentDrive.Para(M, P).Max), RefGroup, RefIndex)
            RefValue = ReadDriveFunc(CurrentDrive.Address, RefGroup + 240, RefIndex)
            If RefValue <= 65535 Then
                TextBox_Max.Text = GenValue(RefGroup, RefIndex, RefValue)
            End If
        Else '特殊情况的处理
            ' Parameters 6-8 and 6-9 have a maximum of 1000 minus the other's current value. If
            ' 6-9 reads 300, the maximum shown for 6-8 is GenValue(6, 8, 700). Both branches
            ' format through 6-8's settings.
            If M = 6 And P = 8 Then
                RefValue = ReadDriveFunc(CurrentDrive.Address, 246, 9)
                If RefValue <= 65535 Then
                    TextBox_Max.Text = GenValue(6, 8, 1000 - RefValue)
                End If
            ElseIf M = 6 And P = 9 Then
                RefValue = ReadDriveFunc(CurrentDrive.Address, 246, 8)
                If RefValue <= 65535 Then
                    TextBox_Max.Text = GenValue(6, 8, 1000 - RefValue)
                End If
            Else
                TextBox_Max.Text = CurrentDrive.Para(M, P).Max
            End If
        End If

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim sChar As String, wValue As String
        Dim k As Short, RtrnCode As Integer

        Select Case CurrentDrive.Para(M, P).Style
            '0:DEC; 1:Hex; 2:BIN
            Case ENUM_ParaStyle.ParaStyle_0
                ' Empty text skips the loop and passes the character check.
                For k = 1 To Len(Me.TextBox_CurrentValue.Text)
                    sChar = Mid(Me.TextBox_CurrentValue.Text, k, 1)
                    If ((Asc(sChar) > 57 Or Asc(sChar) < 48) And sChar <> "." And sChar <> "-") Then
                        MessageBox.Show("You should enter point,minus or arabic numerals 0～9!", "Invalid Character", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        TextBox_CurrentValue.Focus()
                        TextBox_CurrentValue.SelectAll()
                        Exit Sub
                    End If
                Next
            Case ENUM_ParaStyle.ParaStyle_1
                For k = 1 To Len(TextBox_CurrentValue.Text)
                    sChar = Mid(TextBox_CurrentValue.Text, k, 1)
                    If Not ((Asc(sChar) <= 57 And Asc(sChar) >= 48) Or (Asc(sChar) <= 70 And Asc(sChar) >= 65) Or (Asc(sChar) <= 102 And Asc(sChar) >= 97)) Then
                        MessageBox.Show("You should enter arabic numerals 0～9, capital A～F or lowercase a～f!", "Invalid Character", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        TextBox_CurrentValue.Focus()
                        TextBox_CurrentValue.SelectAll()
                        Exit Sub
                    End If
                Next
            Case ENUM_ParaStyle.ParaStyle_2
                For k = 1 To Len(Me.TextBox_CurrentValue.Text)
                    sChar = Mid(Me.TextBox_CurrentValue.Text, k, 1)
                    If (Asc(sChar) > 57 Or Asc(sChar) < 48) Then
                        MessageBox.Show("You should enter arabic numerals 0～9!", "Invalid Character", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        TextBox_CurrentValue.Focus()
                        TextBox_CurrentValue.SelectAll()
                        Exit Sub
                    End If
                Next
        End Select
        ' Compared unrounded; hex text is read as hex, as GetShowStr reads it.
        If CurrentDrive.Para(M, P).Style = ENUM_ParaStyle.ParaStyle_1 Then
            ' Value and bounds are parsed the same way, so a Max of "FF" compares as 255 against
            ' the entered hex.
            newVal = Val("&H" & Trim(Me.TextBox_CurrentValue.Text) & "&")
            mMax = Val("&H" & Trim(Me.TextBox_Max.Text) & "&")
            mMin = Val("&H" & Trim(Me.TextBox_Min.Text) & "&")
        Else
            newVal = Val(Trim(Me.TextBox_CurrentValue.Text))
            mMax = Val(Trim(Me.TextBox_Max.Text))
            mMin = Val(Trim(Me.TextBox_Min.Text))
        End If
        ' Empty input gives Val 0 but is let through here; the write at 205 is then skipped and
        ' the dialog still closes with OK.
        If (newVal > mMax Or newVal < mMin) AndAlso Trim(TextBox_CurrentValue.Text) <> "" Then
            MessageBox.Show("Value entered is outside the range for this parameter." & vbCrLf & "Please try again!", "Value Outside Range", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Me.TextBox_CurrentValue.Focus()
            Me.TextBox_CurrentValue.SelectAll()
            Exit Sub
        End If
        ' The formatted string is both displayed and written, so a decimal entry "5" with Exponent
        ' 10 is stored as "5.0".
        wValue = GetShowStr(M, P, Trim(TextBox_CurrentValue.Text))
        If CurrentDrive.Para(M, P).CanWrite <> ENUM_RWState.RW_Reserved Then
            If TextBox_CurrentValue.Text <> "" Then
                WriteToRAM = (CheckBox_EEPROM.Checked = False)
                ' Column 2 of the row shows the value, and Tag keeps the same string.
                Form_Main.ListView_Parameters.FocusedItem.SubItems(2).Text = wValue
                Form_Main.ListView_Parameters.FocusedItem.Tag = wValue    'FocusedRow
                RtrnCode = WriteFuncToINV(CurrentDrive, M, P, wValue)
                ' Only return codes above &HFFFF are reported through InfoTip; the dialog closes
                ' with OK either way.
                If RtrnCode > &HFFFF& Then InfoTip(RtrnCode)
            End If
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without writing and leaves the shared WriteToRAM flag unchanged.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


End Class
