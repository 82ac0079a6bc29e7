''' <summary>
''' A modal dialog for viewing and editing the value of one drive parameter held in
''' CurrentEditDrive.Para. On first activation it takes the parameter code from the focused row of
''' Dialog_Download's list, resolves it into the M and P fields with DropGroupIndex, and fills in
''' the name, description, current, default and range boxes. OK checks the typed characters against
''' the parameter's style, checks the value against the range, reformats it with GetShowStr and
''' stores it in MemoryValue. It also stores the EEPROM choice back into WriteToRAM. Every other
''' method reads M and P, so the Activated setup has to run before OK.
''' </summary>
Public Class Dialog_EditParaFile
    ''' <summary>
    ''' Activated fires each time the dialog regains focus, so this flag lets the boxes be filled
    ''' only once and keeps later activations from overwriting what the user typed; Load resets it
    ''' for each opening.
    ''' </summary>
    Private isnotFirst As Boolean
#Region "Dim Local/Private variable"
    ''' <summary>
    ''' Group and index of the parameter being edited, set by DropGroupIndex in Activated and used
    ''' as the Para subscripts everywhere else.
    ''' </summary>
    Private M As Short
    Private P As Short
    ''' <summary>
    ''' Working values for the range check in OK; they hold hex-parsed numbers when the parameter is
    ''' hex style.
    ''' </summary>
    Private mMax As Double
    Private mMin As Double
    Private newVal As Double
#End Region

#Region "Form Operations"
    ''' <summary>
    ''' The Group and Index arguments are ignored and the fields M and P are used instead. Style 0
    ''' rounds to the number of decimals given by Exponent, so Exponent 100 with "3.456" gives
    ''' "3.46". Any other Exponent returns the input unchanged, and an unknown style returns "".
    ''' </summary>
    Private Function GetShowStr(ByVal Group As Short, ByVal Index As Short, ByVal InputText As String) As String
        Dim DecValue As Single
        Dim ShowStr As String = ""
        Dim HexValue As Integer, DigitValue As Integer

        Select Case CurrentEditDrive.Para(M, P).Style
            Case ENUM_ParaStyle.ParaStyle_0
                DecValue = CSng(Val(InputText))
                Select Case CurrentEditDrive.Para(M, P).Exponent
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

            Case ENUM_ParaStyle.ParaStyle_1       'Hex
                ' The "&H" prefix and "&" suffix make Val read the text as a hexadecimal Long. The
                ' digit width comes from the length of DefaultValue, so default "0000" with input
                ' "1a" gives "001A". A default length outside 1 to 4 leaves ShowStr as "".
                HexValue = CInt(Val("&H" & InputText & "&"))
                Select Case Len(CurrentEditDrive.Para(M, P).DefaultValue)
                    Case 1
                        ShowStr = UCase(HexValue.ToString("X1"))
                    Case 2
                        ShowStr = UCase(HexValue.ToString("X2"))
                    Case 3
                        ShowStr = UCase(HexValue.ToString("X3"))
                    Case 4
                        ShowStr = UCase(HexValue.ToString("X4"))
                End Select

            Case ENUM_ParaStyle.ParaStyle_2       'Bin
                ' The digits are zero-padded to the width of DefaultValue when it is one to five
                ' zeros, so default "0000" with "101" gives "0101"; any other default returns the
                ' input as typed.
                DigitValue = CInt(Val(InputText))
                Select Case CurrentEditDrive.Para(M, P).DefaultValue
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

    Private Sub Dialog_EditParaFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clearing the flag here makes each new showing of the form refill its boxes in Activated.
        isnotFirst = False
    End Sub
    Private Sub Dialog_EditParaFile_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If isnotFirst Then Exit Sub
        isnotFirst = True
        Dim RefGroup As Short, RefIndex As Short

        Dim ParaCode As String
        ParaCode = Trim(Dialog_Download.ListView_Parameters.FocusedItem.Text)    'the para num selected
        ' DropGroupIndex writes the group and index into M and P by reference, and every later
        ' Para lookup depends on it.
        DropGroupIndex(ParaCode, M, P)                                           'Get the M,P index

        GroupBox_SetValue.Text = CurrentEditDrive.Para(M, P).ParaName
        Label_Desc.Text = CurrentEditDrive.Para(M, P).Desc
        TextBox_CurrentValue.Text = CurrentEditDrive.Para(M, P).MemoryValue
        TextBox_DefaultValue.Text = CurrentEditDrive.Para(M, P).DefaultValue
        Label_Common.Text = CurrentEditDrive.Para(M, P).Common
        ' The checkbox shows the inverse of WriteToRAM, so a checked box means the value goes to
        ' EEPROM.
        CheckBox_EEPROM.Checked = Not WriteToRAM

        ' Reserved parameters are shown read-only; OK still runs for them but skips storing the
        ' value.
        If CurrentEditDrive.Para(M, P).CanWrite = ENUM_RWState.RW_Reserved Then
            Me.Text = "Read-Only"
            TextBox_CurrentValue.ReadOnly = True
        Else
            Me.Text = "Edit Parameter File"
            TextBox_CurrentValue.ReadOnly = False
            TextBox_CurrentValue.Focus()               'Make TextBox_Current get focus
            TextBox_CurrentValue.SelectAll()           'enabled functions of short key "CTRL+A"
        End If

        '*******************Minimum value********************
        If Microsoft.VisualBasic.Left(Trim(CurrentEditDrive.Para(M, P).Min), 1) = "P" Then
            ' A Min that starts with "P" is another parameter's code, and that parameter's current
            ' memory value becomes the lower limit.
            DropGroupIndex(Trim(CurrentEditDrive.Para(M, P).Min), RefGroup, RefIndex)
            TextBox_Min.Text = CurrentEditDrive.Para(RefGroup, RefIndex).MemoryValue
        Else
            TextBox_Min.Text = CurrentEditDrive.Para(M, P).Min
        End If

        '*******************Maximum value********************
        If Microsoft.VisualBasic.Left(Trim(CurrentEditDrive.Para(M, P).Max), 1) = "P" Then
            ' Likewise, a Max that starts with "P" takes its limit from the referenced parameter's
            ' current memory value.
            DropGroupIndex(Trim(CurrentEditDrive.Para(M, P).Max), RefGroup, RefIndex)
            TextBox_Max.Text = CurrentEditDrive.Para(RefGroup, RefIndex).MemoryValue
        Else
            ' Parameters 6,8 and 6,9 share a total of 100, so each one's maximum is 100 minus the
            ' other's current value; if 6,9 holds 30.0, the maximum shown for 6,8 is "70.0".
            If M = 6 And P = 8 Then
                TextBox_Max.Text = Format(100 - Val(CurrentEditDrive.Para(6, 9).MemoryValue), "###0.0")
            ElseIf M = 6 And P = 9 Then
                TextBox_Max.Text = Format(100 - Val(CurrentEditDrive.Para(6, 8).MemoryValue), "###0.0")
            Else
                TextBox_Max.Text = CurrentEditDrive.Para(M, P).Max
            End If
        End If

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim sChar As String
        Dim lIndex As Short

        ' The characters are checked according to style. Empty text passes every loop because the
        ' loop runs zero times.
        Select Case CurrentEditDrive.Para(M, P).Style
            Case ENUM_ParaStyle.ParaStyle_0
                For lIndex = 1 To Len(TextBox_CurrentValue.Text)
                    sChar = Mid(TextBox_CurrentValue.Text, lIndex, 1)
                    ' Decimal style accepts digits, "." and "-" at any position.
                    If ((Asc(sChar) > 57) Or (Asc(sChar) < 48)) And sChar <> "." And sChar <> "-" Then
                        MessageBox.Show("You should enter point,minus or arabic numerals 0～9!", _
                                        "Invalid Character", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        TextBox_CurrentValue.Focus()               'Make TextBox_Current get focus
                        TextBox_CurrentValue.SelectAll()           'enabled functions of short key "CTRL+A"
                        Exit Sub
                    End If
                Next lIndex
            Case ENUM_ParaStyle.ParaStyle_1
                For lIndex = 1 To Len(TextBox_CurrentValue.Text)
                    sChar = Mid(TextBox_CurrentValue.Text, lIndex, 1)
                    ' Hex style accepts character codes 48–57, 65–70 and 97–102, that is 0–9, A–F
                    ' and a–f.
                    If Not ((Asc(sChar) <= 57 And Asc(sChar) >= 48) Or (Asc(sChar) <= 70 And Asc(sChar) >= 65) Or (Asc(sChar) <= 102 And Asc(sChar) >= 97)) Then
                        MessageBox.Show("You should enter arabic numerals 0～9, capital A～F or lowercase a～f!", _
                                        "Invalid Character", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        TextBox_CurrentValue.Focus()               'Make TextBox_Current get focus
                        TextBox_CurrentValue.SelectAll()           'enabled functions of short key "CTRL+A"
                        Exit Sub
                    End If
                Next lIndex
            Case ENUM_ParaStyle.ParaStyle_2
                For lIndex = 1 To Len(TextBox_CurrentValue.Text)
                    sChar = Mid(TextBox_CurrentValue.Text, lIndex, 1)
                    ' Style 2 accepts only the digits 0–9.
                    If Asc(sChar) > 57 Or Asc(sChar) < 48 Then
                        MessageBox.Show("You should enter arabic numerals 0～9!", _
                                        "Invalid Character", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        TextBox_CurrentValue.Focus()               'Make TextBox_Current get focus
                        TextBox_CurrentValue.SelectAll()           'enabled functions of short key "CTRL+A"
                        Exit Sub
                    End If
                Next lIndex
        End Select

        '======判断数值在范围内部
        ' Compared unrounded; hex text is read as hex, as GetShowStr reads it.
        If CurrentEditDrive.Para(M, P).Style = ENUM_ParaStyle.ParaStyle_1 Then
            ' Min and Max are read the same way, so hex limits must also be written as hex text.
            newVal = Val("&H" & Trim(TextBox_CurrentValue.Text) & "&")
            mMax = Val("&H" & Trim(TextBox_Max.Text) & "&")
            mMin = Val("&H" & Trim(TextBox_Min.Text) & "&")
        Else
            newVal = Val(Trim(TextBox_CurrentValue.Text))
            mMax = Val(Trim(TextBox_Max.Text))
            mMin = Val(Trim(TextBox_Min.Text))
        End If

        ' Empty text reads as 0 and can fall below the minimum, but the message is suppressed, so
        ' with a range of 10–20 and an empty box the dialog still closes with OK.
        If (newVal > mMax) Or (newVal < mMin) Then

            If Trim(TextBox_CurrentValue.Text) <> "" Then
                MessageBox.Show("Value entered is outside the range for this parameter." & vbCrLf & "Please try again!", _
                                "Value Outside Range", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                TextBox_CurrentValue.Focus()               'Make TextBox_Current get focus
                TextBox_CurrentValue.SelectAll()           'enabled functions of short key "CTRL+A"
                Exit Sub
            End If
        End If

        Dim wValue As String
        ' The stored value is the formatted string, so with Exponent 10 an entry of "5" is saved
        ' as "5.0".
        wValue = GetShowStr(M, P, Trim(TextBox_CurrentValue.Text))

        If Not CurrentEditDrive.Para(M, P).CanWrite = ENUM_RWState.RW_Reserved Then
            ' An empty box leaves the existing MemoryValue unchanged.
            If TextBox_CurrentValue.Text <> "" Then
                CurrentEditDrive.Para(M, P).MemoryValue = wValue
            End If
        End If

        ' The EEPROM choice is saved only on OK; Cancel leaves WriteToRAM as it was.
        WriteToRAM = Not CheckBox_EEPROM.Checked
        ' The OK result lets the caller tell a confirmed edit from a cancelled one.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel closes without touching MemoryValue or WriteToRAM.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

End Class
