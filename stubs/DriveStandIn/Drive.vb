' Stand-in for one inverter on the bus: the registers it holds and how it answers reads and writes.

Imports System.Collections.Generic
Imports System.Globalization

''' <summary>
''' One stand-in drive: its parameters from the model's data file, the communication set value,
''' the run state and the fault code, and the running status computed from them.
''' </summary>
Public Class Drive

    Public Const ExcIllegalFunction As Byte = 1
    Public Const ExcIllegalAddress As Byte = 2
    Public Const ExcIllegalValue As Byte = 3

    Private Const StateForward As Integer = 1
    Private Const StateReverse As Integer = 2
    Private Const StateStopped As Integer = 3

    Public Address As Integer
    Public Model As String

    ''' <summary>
    ''' Parameter values by their EEPROM register, (&amp;HF0 + group) * 256 + index.
    ''' </summary>
    Private Paras As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' The communication set value, -10000..10000 (0.01 % of the maximum frequency).
    ''' </summary>
    Private SetValue As Integer
    Private RunState As Integer = StateStopped
    Private Jogging As Boolean
    Private FaultCode As Integer

    ''' <summary>
    ''' Loads the parameter rows of the model's data file and sets P7-00 (power in 0.1 kW) and
    ''' P7-10 (model code).
    ''' </summary>
    Public Sub New(ByVal Address As Integer, ByVal Model As String, ByVal ModelCode As Integer, ByVal PowerTenths As Integer, ByVal Fault As Integer, ByVal DataFile As String)
        Me.Address = Address
        Me.Model = Model
        FaultCode = Fault
        For Each Line As String In IO.File.ReadAllLines(DataFile)
            Dim Text As String = Line.Trim()
            If Text = "[Status]" Then Exit For
            If Text = "" OrElse Text.StartsWith(";") Then Continue For
            Dim Field() As String = Text.Split("|"c)
            If Field.Length < 7 Then Continue For
            Paras(ParaRegister(Field(0))) = RawDefault(Field(2), Val(Field(5)), Val(Field(6)))
        Next
        Paras(&HF700) = PowerTenths And &HFFFF
        Paras(&HF70A) = ModelCode
    End Sub

    ''' <summary>
    ''' "P0-10" gives &amp;HF00A: the group digit or letter (0-9, A-E, also b and d) and the index
    ''' after the dash.
    ''' </summary>
    Private Shared Function ParaRegister(ByVal Name As String) As Integer
        Dim Group As Integer = Convert.ToInt32(Name.Substring(1, 1), 16)
        Dim Index As Integer = Integer.Parse(Name.Substring(Name.IndexOf("-"c) + 1), CultureInfo.InvariantCulture)
        Return (&HF0 + Group) * 256 + Index
    End Function

    ''' <summary>
    ''' The raw register value of a default: decimal times Exponent, hex, or a digit string read
    ''' as a decimal number. Negative values become 16-bit two's complement.
    ''' </summary>
    Private Shared Function RawDefault(ByVal Text As String, ByVal Exponent As Integer, ByVal Style As Integer) As Integer
        Dim Raw As Long
        Select Case Style
            Case 1
                Raw = Convert.ToInt64(Text.Trim(), 16)
            Case 2
                Raw = Long.Parse(Text.Trim(), CultureInfo.InvariantCulture)
            Case Else
                Dim Value As Decimal = Decimal.Parse(Text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)
                If Exponent > 1 Then Value *= Exponent
                Raw = CLng(Math.Round(Value, MidpointRounding.AwayFromZero))
        End Select
        Return CInt(Raw And &HFFFF)
    End Function

    ''' <summary>
    ''' A parameter's raw value, 0 if the model doesn't have it.
    ''' </summary>
    Private Function Para(ByVal Register As Integer) As Integer
        Dim Value As Integer
        If Paras.TryGetValue(Register, Value) Then Return Value
        Return 0
    End Function

    ''' <summary>
    ''' The register a parameter is stored at: the RAM address group * 256 + index maps to the
    ''' EEPROM address (&amp;HF0 + group) * 256 + index. Other registers come back as they are.
    ''' </summary>
    Private Shared Function ParaKey(ByVal Register As Integer) As Integer
        If Register < &HF00 Then Return Register + &HF000
        Return Register
    End Function

    ''' <summary>
    ''' Reads one register. Returns False if the drive doesn't hold it (exception 02).
    ''' </summary>
    Public Function TryRead(ByVal Register As Integer, ByRef Value As Integer) As Boolean
        Select Case Register
            Case &H1000
                Value = SetValue And &HFFFF
            Case &H1001 To &H100B
                Value = StatusValue(Register) And &HFFFF
            Case &H3000
                Value = RunState
            Case &H8000
                Value = FaultCode And &HFFFF
            Case Else
                Return Paras.TryGetValue(ParaKey(Register), Value)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Writes one register. Returns 0, or the exception code to answer with.
    ''' </summary>
    Public Function Write(ByVal Register As Integer, ByVal Value As Integer) As Byte
        Select Case Register
            Case &H1000
                Dim Signed As Integer = If(Value >= &H8000, Value - &H10000, Value)
                If Signed < -10000 Or Signed > 10000 Then Return ExcIllegalValue
                SetValue = Signed
            Case &H2000
                Return Command(Value)
            Case Else
                Dim Key As Integer = ParaKey(Register)
                If Not Paras.ContainsKey(Key) Then Return ExcIllegalAddress
                Paras(Key) = Value
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Carries out a command written to &amp;H2000. A drive in fault stays stopped on run and jog.
    ''' </summary>
    Private Function Command(ByVal Value As Integer) As Byte
        Select Case Value
            Case 1 To 4
                If FaultCode <> 0 Then Return 0
                RunState = If(Value = 1 Or Value = 3, StateForward, StateReverse)
                Jogging = Value >= 3
            Case 5, 6
                RunState = StateStopped
                Jogging = False
            Case 7
                FaultCode = 0
            Case Else
                Return ExcIllegalValue
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' a * b / c in whole numbers, 0 when c is 0.
    ''' </summary>
    Private Shared Function Scale(ByVal a As Long, ByVal b As Long, ByVal c As Long) As Long
        If c = 0 Then Return 0
        Return a * b \ c
    End Function

    ''' <summary>
    ''' The running status &amp;H1001..&amp;H100B, computed from the run state, the set value and
    ''' the parameters.
    ''' </summary>
    Private Function StatusValue(ByVal Register As Integer) As Long
        Dim MaxFreq As Long = Para(&HF00A)
        Dim SetFreq As Long = Scale(Math.Abs(SetValue), MaxFreq, 10000)
        Dim RunFreq As Long = 0
        If RunState <> StateStopped Then RunFreq = If(Jogging, Para(&HF605), SetFreq)

        Select Case Register
            Case &H1001 : Return RunFreq
            Case &H1002 : Return SetFreq
            Case &H1003 : Return 5400
            Case &H1004 : Return Scale(Para(&HF102), RunFreq, MaxFreq)
            Case &H1005 : Return Scale(Para(&HF103), RunFreq, MaxFreq)
            Case &H1006 : Return Scale(Para(&HF700), RunFreq, MaxFreq)
            Case &H1007 : Return Scale(1000, RunFreq, MaxFreq)
            Case &H1008 : Return Scale(Para(&HF105), RunFreq, Para(&HF104))
            Case &H1009 : Return 0
            Case &H100A : Return If(RunState <> StateStopped, 1, 0)
            Case Else : Return SetValue
        End Select
    End Function

End Class
