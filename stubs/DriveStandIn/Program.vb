' Stand-in for the inverters on the serial line: answers Modbus RTU (functions 03 and 06) on
' stdin/stdout, which socat connects to a pseudo-terminal. Messages go to stderr only.
'
' DriveStandIn.exe [--data <folder>] address:model:power[:fault] ...
' e.g. mono DriveStandIn.exe --data src/Data 1:KE300:7.5 2:KE600:75

Imports System.Collections.Generic
Imports System.Globalization

Module Program

    ''' <summary>
    ''' The model names and their model codes (P7-10).
    ''' </summary>
    Private ReadOnly ModelCodes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"KE300", 30000}, {"KE300X", 30001}, {"KE300A", 40960},
        {"KE600", 60000}, {"KE300A-01", 40976}, {"KE300A-04", 41024}}

    ''' <summary>
    ''' The stand-in drives by bus address.
    ''' </summary>
    Private Drives As New Dictionary(Of Integer, Drive)

    ''' <summary>
    ''' Sets up the drives from the command line and answers requests until stdin ends.
    ''' Returns 2 when the command line is wrong.
    ''' </summary>
    Function Main(ByVal Args() As String) As Integer
        Dim DataFolder As String = IO.Path.Combine("src", "Data")
        Dim DriveArgs As New List(Of String)
        Dim i As Integer = 0
        Do While i < Args.Length
            If Args(i) = "--data" AndAlso i + 1 < Args.Length Then
                DataFolder = Args(i + 1)
                i += 2
            Else
                DriveArgs.Add(Args(i))
                i += 1
            End If
        Loop
        If DriveArgs.Count = 0 Then
            Console.Error.WriteLine("Usage: DriveStandIn.exe [--data <folder>] address:model:power[:fault] ...")
            Return 2
        End If

        Try
            For Each Arg As String In DriveArgs
                Dim NewDrive As Drive = ParseDrive(Arg, DataFolder)
                Drives(NewDrive.Address) = NewDrive
                Console.Error.WriteLine("DriveStandIn: drive " & Arg & " at address " & NewDrive.Address)
            Next
        Catch ex As Exception
            Console.Error.WriteLine("DriveStandIn: " & ex.Message)
            Return 2
        End Try

        Serve(Console.OpenStandardInput(), Console.OpenStandardOutput())
        Return 0
    End Function

    ''' <summary>
    ''' "1:KE300:7.5" or "1:KE300:7.5:0x10": address, model, power in kW and the fault it starts in.
    ''' </summary>
    Private Function ParseDrive(ByVal Arg As String, ByVal DataFolder As String) As Drive
        Dim Field() As String = Arg.Split(":"c)
        If Field.Length < 3 Or Field.Length > 4 Then Throw New ArgumentException("bad drive """ & Arg & """, expected address:model:power[:fault]")

        Dim Address As Integer = Integer.Parse(Field(0), CultureInfo.InvariantCulture)
        If Address < 1 Or Address > 247 Then Throw New ArgumentException("address " & Address & " is not in 1..247")

        Dim ModelCode As Integer
        If Not ModelCodes.TryGetValue(Field(1), ModelCode) Then Throw New ArgumentException("unknown model " & Field(1))

        Dim PowerTenths As Integer = CInt(Math.Round(Decimal.Parse(Field(2), NumberStyles.Float, CultureInfo.InvariantCulture) * 10, MidpointRounding.AwayFromZero))

        Dim Fault As Integer = 0
        If Field.Length = 4 Then
            If Field(3).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                Fault = Convert.ToInt32(Field(3).Substring(2), 16)
            Else
                Fault = Integer.Parse(Field(3), CultureInfo.InvariantCulture)
            End If
        End If

        Return New Drive(Address, Field(1).ToUpperInvariant(), ModelCode, PowerTenths, Fault, IO.Path.Combine(DataFolder, Field(1).ToUpperInvariant() & ".txt"))
    End Function

    ''' <summary>
    ''' Collects request bytes until stdin ends (or fails, as a pseudo-terminal does once its far
    ''' side is gone). Each request is 8 bytes; when the first 8 bytes fail the CRC, the first
    ''' byte is dropped and the next 8 are tried.
    ''' </summary>
    Private Sub Serve(ByVal Input As IO.Stream, ByVal Output As IO.Stream)
        Dim Buffer As New List(Of Byte)
        Dim Chunk(255) As Byte
        Do
            Dim Count As Integer
            Try
                Count = Input.Read(Chunk, 0, Chunk.Length)
            Catch ex As IO.IOException
                Count = 0
            End Try
            If Count <= 0 Then Exit Do
            For i As Integer = 0 To Count - 1
                Buffer.Add(Chunk(i))
            Next
            Do While Buffer.Count >= 8
                Dim Frame() As Byte = Buffer.GetRange(0, 8).ToArray()
                Dim CRC As Integer = CRC16(Frame, 6)
                If Frame(6) <> (CRC And &HFF) Or Frame(7) <> (CRC >> 8) Then
                    Buffer.RemoveAt(0)
                    Continue Do
                End If
                Buffer.RemoveRange(0, 8)
                Dim Reply() As Byte = Answer(Frame)
                If Reply IsNot Nothing Then
                    Output.Write(Reply, 0, Reply.Length)
                    Output.Flush()
                End If
            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Carries out one request and gives the reply frame, or Nothing when nobody answers
    ''' (broadcast, or no drive at that address).
    ''' </summary>
    Private Function Answer(ByVal Frame() As Byte) As Byte()
        Dim Address As Integer = Frame(0)
        Dim FuncCode As Byte = Frame(1)
        Dim Register As Integer = Frame(2) * 256 + Frame(3)
        Dim Value As Integer = Frame(4) * 256 + Frame(5)

        If Address = 0 Then
            If FuncCode = 6 Then
                For Each Listener As Drive In Drives.Values
                    Listener.Write(Register, Value)
                Next
            End If
            Return Nothing
        End If

        Dim Target As Drive = Nothing
        If Not Drives.TryGetValue(Address, Target) Then Return Nothing

        Select Case FuncCode
            Case 3
                If Value < 1 Or Value > 125 Then Return ExceptionReply(Frame, Drive.ExcIllegalValue)
                Dim Reply(4 + 2 * Value) As Byte
                Reply(0) = Frame(0) : Reply(1) = 3 : Reply(2) = CByte(2 * Value)
                For i As Integer = 0 To Value - 1
                    Dim Word As Integer
                    If Not Target.TryRead((Register + i) And &HFFFF, Word) Then Return ExceptionReply(Frame, Drive.ExcIllegalAddress)
                    Reply(3 + 2 * i) = CByte(Word >> 8)
                    Reply(4 + 2 * i) = CByte(Word And &HFF)
                Next
                Return WithCRC(Reply)
            Case 6
                Dim Code As Byte = Target.Write(Register, Value)
                If Code <> 0 Then Return ExceptionReply(Frame, Code)
                Return Frame
            Case Else
                Return ExceptionReply(Frame, Drive.ExcIllegalFunction)
        End Select
    End Function

    ''' <summary>
    ''' The exception reply: address, function or &amp;H80, code.
    ''' </summary>
    Private Function ExceptionReply(ByVal Frame() As Byte, ByVal Code As Byte) As Byte()
        Return WithCRC(New Byte() {Frame(0), CByte(Frame(1) Or &H80), Code, 0, 0})
    End Function

    ''' <summary>
    ''' Fills the last two bytes of a frame with the CRC of the rest, low byte first.
    ''' </summary>
    Private Function WithCRC(ByVal Frame() As Byte) As Byte()
        Dim CRC As Integer = CRC16(Frame, Frame.Length - 2)
        Frame(Frame.Length - 2) = CByte(CRC And &HFF)
        Frame(Frame.Length - 1) = CByte(CRC >> 8)
        Return Frame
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

End Module
