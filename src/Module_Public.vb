''' <summary>
''' The types and the program state that the forms share, and the drive link: Modbus RTU over
''' Form_Main.SerialPort, one register read (03) or written (06) at a time.
''' </summary>
Module Module_Public

#Region "Types"
    Public Enum ENUM_ParaStyle
        ParaStyle_0 = 0     'Decimal, scaled by Exponent
        ParaStyle_1 = 1     'Hex, padded to the length of the default
        ParaStyle_2 = 2     'Digit string, padded to the pattern of the default
    End Enum

    Public Enum ENUM_RWState
        RW_Running = 0      'Writable while running
        RW_Stopped = 1      'Writable when stopped
        RW_Reserved = 2     'Read-only
    End Enum

    Public Structure Parameter
        Public ParaName As String
        Public Desc As String
        Public MemoryValue As String
        Public DefaultValue As String
        Public Common As String
        Public Min As String
        Public Max As String
        Public CanWrite As ENUM_RWState
        Public Style As ENUM_ParaStyle
        Public Exponent As Integer
        Public Addr As String
    End Structure

    Public Structure DriveType
        Public Name As String
        Public Type As String
        Public Address As Short
        Public Desc As String
        Public CommsIdx As String
        Public baud As Integer
        Public Parity As Parity
        Public StopBits As StopBits
        Public Power As Single
        Public Para(,) As Parameter
        Public Status() As Parameter
        Public isRunning As Boolean
        Public isActive As Boolean
    End Structure
#End Region

#Region "Program state"
    ' Slot 15 stays empty: the group loops stop at the first empty name.
    Public KE300GroupName(15) As String
    Public nCurrentMode As Short
    Public nCommPriority As Short
    Public bJustStartup As Boolean
    Public bCOMMNeedInit As Boolean

    Public CurrentCommsIdx As String
    Public CurrentBaud As Integer
    Public CurrentParity As Parity
    Public CurrentStopBits As StopBits
    Public WriteToRAM As Boolean
    Public IsOffline As Boolean = True
    Public nRetryCount As Short = 3

    ' One entry per bus address; entry 0 is the broadcast address "All".
    Public Drive(247) As DriveType
    Public DriveCount As Short
    Public CurrentDrive As DriveType
    Public CurrentControlDrive As DriveType
    Public CurrentEditDrive As DriveType
    Public CurrentStatusFlashDrive As DriveType
    Public ControlDriveAddress As Short
    Public MonitorAddress1 As Short
    Public SearchAddressFrom As Short = 1
    Public SearchAddressTo As Short = 247

    ' No group has the number -1, so the first ShowFuncCodeList always draws its list.
    Public nFuncCurrentGroup As Short = -1
    Public StatusItemsSelectedChanged As Boolean
    Public StatusFlashEnabled As Boolean
    ' 0 none, 1 to 7 for 1, 2, 5, 10, 16, 25 and 50 Hz, as the status timer numbers them.
    Public StatusFlashSpeed As Short = 3

    Public sWorkPath As String = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar
#End Region

    ''' <summary>
    ''' Waits while the forms keep handling their events, so a Cancel click is seen.
    ''' </summary>
    Public Sub DelayMs(ByVal ms As Integer)
        Dim Watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do While Watch.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
    End Sub

    ''' <summary>
    ''' Fills a drop-down list with the connected inverters, as the drive tree holds them.
    ''' </summary>
    Public Sub ListConnectedDrives(ByVal Box As ComboBox)
        Box.Items.Clear()
        For Each DriveNode As TreeNode In Form_Main.TreeView_DriveList.Nodes(0).Nodes
            Box.Items.Add(CType(DriveNode.Tag, DriveType).Desc)
        Next
        If Box.Items.Count > 0 Then Box.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Hands a document or a web address to the machine's opener. Mono's shell execute never falls
    ''' back to xdg-open for a file that is not a program, so xdg-open is called directly there.
    ''' </summary>
    Public Sub ShellOpen(ByVal Target As String)
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            Process.Start(Target)
        Else
            Process.Start("xdg-open", """" & Target & """")
        End If
    End Sub

#Region "Drive link"
    ' Return codes above the 16-bit range.
    Public Const RTN_NoValue As Integer = &H10000      'A reply with no value: exception, bad frame or CRC
    Public Const RTN_NoReply As Integer = &H30000      'Nothing came back before the time-out
    Public Const RTN_PortClosed As Integer = &H50000   'The port is not open, nothing was sent
    Private Const ReplyTimeout As Integer = 100         'ms

    ''' <summary>
    ''' Reads register Hi * 256 + Lo: a value from 0 to 65535, or a return code above it.
    ''' </summary>
    Public Function ReadDriveFunc(ByVal Address As Short, ByVal Hi As Integer, ByVal Lo As Integer) As Integer
        Return Transfer(Address, 3, Hi * 256 + Lo, 1)
    End Function

    ''' <summary>
    ''' Writes a value to a register, both given as hex text, such as "2000" and "0001".
    ''' </summary>
    Public Function WriteControlWord(ByVal Address As Short, ByVal Register As String, ByVal Value As String) As Integer
        Return Transfer(Address, 6, CInt(Val("&H" & Register & "&")), CInt(Val("&H" & Value & "&")))
    End Function

    ''' <summary>
    ''' Writes the text shown for a parameter back as its raw value: to (Group + 240) * 256 + Index,
    ''' or to Group * 256 + Index when WriteToRAM is set. Group 16 is the communication set value at
    ''' &amp;H1000. A written parameter keeps the text as its MemoryValue.
    ''' </summary>
    Public Function WriteFuncToINV(ByVal INV As DriveType, ByVal Group As Short, ByVal Index As Short, ByVal Text As String) As Integer
        Dim Register As Integer = Group * 256 + Index
        Dim Raw As Integer
        If Group = 16 Then
            Raw = CInt(Val(Text))
        Else
            Raw = TextToRaw(INV.Para(Group, Index), Text)
            If Not WriteToRAM Then Register += 240 * 256
        End If
        Dim RtrnCode As Integer = Transfer(INV.Address, 6, Register, Raw And &HFFFF)
        If Group <> 16 And RtrnCode <= &HFFFF Then INV.Para(Group, Index).MemoryValue = Text
        Return RtrnCode
    End Function

    ''' <summary>
    ''' The reverse of GenValue: decimals are scaled by Exponent, hex and digit strings read as
    ''' they are written. No Exponent writes the number as it is.
    ''' </summary>
    Private Function TextToRaw(ByVal Para As Parameter, ByVal Text As String) As Integer
        Select Case Para.Style
            Case ENUM_ParaStyle.ParaStyle_1
                Return CInt(Val("&H" & Trim(Text) & "&"))
            Case ENUM_ParaStyle.ParaStyle_2
                Return CInt(Val(Text))
            Case Else
                If Para.Exponent = 0 Then Return CInt(Val(Text))
                Return CInt(Math.Round(Val(Text) * Para.Exponent))
        End Select
    End Function

    ''' <summary>
    ''' Sends one request frame and checks the reply for address, function and CRC. Address 0 is
    ''' broadcast: nothing is awaited, a write counts as done and returns the value sent.
    ''' </summary>
    Private Function Transfer(ByVal Address As Short, ByVal FuncCode As Byte, ByVal Register As Integer, ByVal Value As Integer) As Integer
        Dim Port As SerialPort = Form_Main.SerialPort
        If Not Port.IsOpen Then Return RTN_PortClosed

        Dim Frame() As Byte = {CByte(Address), FuncCode, CByte(Register >> 8), CByte(Register And &HFF), _
                               CByte(Value >> 8), CByte(Value And &HFF), 0, 0}
        Dim CRC As Integer = CRC16(Frame, 6)
        Frame(6) = CByte(CRC And &HFF)
        Frame(7) = CByte(CRC >> 8)
        Port.DiscardInBuffer()
        Port.Write(Frame, 0, Frame.Length)
        If Address = 0 Then Return If(FuncCode = 6, Value, RTN_NoReply)

        ' An exception reply is 5 bytes long; a read reply 7 and a write echo 8.
        Dim Reply(7) As Byte, Count As Integer, Length As Integer = 5
        Port.ReadTimeout = ReplyTimeout
        Try
            Do While Count < Length
                Count += Port.Read(Reply, Count, Length - Count)
                If Count >= 2 AndAlso Reply(1) = FuncCode Then Length = If(FuncCode = 3, 7, 8)
            Loop
        Catch ex As TimeoutException
            Return If(Count = 0, RTN_NoReply, RTN_NoValue)
        End Try

        CRC = CRC16(Reply, Length - 2)
        If Reply(0) <> Address Or Reply(1) <> FuncCode Or _
           Reply(Length - 2) <> (CRC And &HFF) Or Reply(Length - 1) <> (CRC >> 8) Then Return RTN_NoValue
        If FuncCode = 3 Then
            If Reply(2) <> 2 Then Return RTN_NoValue
            Return Reply(3) * 256 + Reply(4)
        End If
        Return Reply(4) * 256 + Reply(5)
    End Function

    ''' <summary>
    ''' Modbus CRC-16 (polynomial &amp;HA001, start &amp;HFFFF) of the first Length bytes.
    ''' </summary>
    Private Function CRC16(ByVal Data() As Byte, ByVal Length As Integer) As Integer
        Dim CRC As Integer = &HFFFF
        For i As Integer = 0 To Length - 1
            CRC = CRC Xor Data(i)
            For Bit As Integer = 1 To 8
                If (CRC And 1) = 1 Then
                    CRC = (CRC >> 1) Xor &HA001
                Else
                    CRC >>= 1
                End If
            Next
        Next
        Return CRC
    End Function

    ''' <summary>
    ''' Tells the user which failure a return code above &amp;HFFFF stands for.
    ''' </summary>
    Public Sub InfoTip(ByVal RtrnCode As Integer)
        Dim Msg As String
        Select Case RtrnCode
            Case RTN_NoValue
                Msg = "The inverter refused the request or its reply was damaged (exception, frame or CRC error)."
            Case RTN_NoReply
                Msg = "The inverter did not reply in time." & vbCrLf & _
                      "Please check the communication cable or make sure the communication setting is correct."
            Case RTN_PortClosed
                Msg = "The serial port is not open. Please switch to 【Online】 first."
            Case Else
                Msg = "Communication error, code " & Hex(RtrnCode) & "."
        End Select
        MessageBox.Show(Msg, "Communication Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
#End Region

End Module
