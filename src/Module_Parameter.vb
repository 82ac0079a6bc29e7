''' <summary>
''' The parameter and running-status tables of each model, read from Data\&lt;model&gt;.txt beside
''' the program, and the formatting of raw register values as the lists show them.
''' </summary>
Module Module_Parameter

    ''' <summary>
    ''' Reads the rows of a model's data file, "Name|Desc|Default|Min|Max|Exponent|Style|CanWrite|
    ''' Setting range": the parameter rows, or the status rows after the line "[Status]", whose name
    ''' is their register in hex.
    ''' </summary>
    Private Function ReadDataRows(ByVal DriveCode As String, ByVal StatusRows As Boolean) As List(Of Parameter)
        Dim Rows As New List(Of Parameter), InStatus As Boolean
        For Each Line As String In IO.File.ReadAllLines(IO.Path.Combine(sWorkPath, "Data", DriveCode & ".txt"))
            If Line = "[Status]" Then InStatus = True : Continue For
            If Line = "" Or Line.StartsWith(";") Or InStatus <> StatusRows Then Continue For
            Dim Field() As String = Line.Split("|"c)
            Dim Row As New Parameter
            With Row
                .ParaName = Field(0) : .Addr = Field(0)
                .Desc = Field(1) : .DefaultValue = Field(2)
                .Min = Field(3) : .Max = Field(4)
                .Exponent = CInt(Val(Field(5)))
                .Style = CInt(Val(Field(6)))
                .CanWrite = CInt(Val(Field(7)))
                .Common = Field(8)
            End With
            Rows.Add(Row)
        Next
        Return Rows
    End Function

    ''' <summary>
    ''' The parameter table of a model, stored at (group, index).
    ''' </summary>
    Public Function ReadParameterInfoFromFile(ByVal DriveCode As String) As Parameter(,)
        Dim Paras(255, 100) As Parameter, Group As Short, Index As Short
        For Each Row As Parameter In ReadDataRows(DriveCode, False)
            DropGroupIndex(Row.ParaName, Group, Index)
            Paras(Group, Index) = Row
        Next
        Return Paras
    End Function

    ''' <summary>
    ''' The running-status items of a model, in 40 slots that are read in blocks of 8.
    ''' </summary>
    Public Function InitialStatusArray(ByVal DriveCode As String) As Parameter()
        Dim Items(39) As Parameter
        ReadDataRows(DriveCode, True).CopyTo(Items)
        Return Items
    End Function

    ''' <summary>
    ''' "P0-05" gives group 0 and index 5; the letters A to E (also b and d) give groups 10 to 14.
    ''' </summary>
    Public Sub DropGroupIndex(ByVal ParaName As String, ByRef Group As Short, ByRef Index As Short)
        Group = Convert.ToInt16(Mid(ParaName, 2, 1), 16)
        Index = CShort(Val(Mid(ParaName, 4)))
    End Sub

    ''' <summary>
    ''' A raw register value as the lists show it, by CurrentDrive's table.
    ''' </summary>
    Public Function GenValue(ByVal Group As Short, ByVal Index As Short, ByVal Raw As Integer) As String
        Return FormatValue(CurrentDrive.Para(Group, Index), Raw)
    End Function

    ''' <summary>
    ''' Decimals are divided by Exponent and keep as many places as it has zeros; a negative minimum
    ''' reads the value as signed. Hex and digit strings are padded to the default's length, so the
    ''' default value gives exactly the DefaultValue text.
    ''' </summary>
    Public Function FormatValue(ByVal Para As Parameter, ByVal Raw As Integer) As String
        Select Case Para.Style
            Case ENUM_ParaStyle.ParaStyle_1
                Return Raw.ToString("X" & Len(Para.DefaultValue))
            Case ENUM_ParaStyle.ParaStyle_2
                Return Raw.ToString(New String("0"c, Len(Para.DefaultValue)))
            Case Else
                If Raw > &H7FFF And Val(Para.Min) < 0 Then Raw -= &H10000
                If Para.Exponent <= 1 Then Return CStr(Raw)
                Return (Raw / Para.Exponent).ToString("F" & Len(CStr(Para.Exponent)) - 1, Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary>
    ''' Reads the described status items of block 1 to 4 (slots 0-7, 8-15, ...) into their
    ''' MemoryValue, and returns the code of the last read.
    ''' </summary>
    Public Function ReadStatusPara(ByVal INV As DriveType, ByVal Block As Short) As Integer
        Dim RtrnCode As Integer, Register As Integer
        For i As Integer = (Block - 1) * 8 To Block * 8 - 1
            If INV.Status(i).Desc = "" Then Continue For
            Register = CInt(Val("&H" & INV.Status(i).Addr & "&"))
            RtrnCode = ReadDriveFunc(INV.Address, Register >> 8, Register And &HFF)
            If RtrnCode <= &HFFFF Then INV.Status(i).MemoryValue = FormatValue(INV.Status(i), RtrnCode)
        Next
        Return RtrnCode
    End Function

    ''' <summary>
    ''' The names of the parameters a table holds, group by group, as "P0-00".
    ''' </summary>
    Public Function ParameterNames(ByVal Paras(,) As Parameter) As List(Of String)
        Dim Names As New List(Of String)
        For Each Para As Parameter In Paras
            If Para.Desc <> "" Then Names.Add(Para.ParaName)
        Next
        Return Names
    End Function

    ''' <summary>
    ''' Writes a parameter file (*.KE300): the model code, then "P0-00=value" for each parameter,
    ''' with the value as the lists show it.
    ''' </summary>
    Public Sub SaveParameterFile(ByVal FileName As String, ByVal INV As DriveType)
        Dim Lines As New List(Of String), Group As Short, Index As Short
        Lines.Add(INV.Type)
        For Each Name As String In ParameterNames(INV.Para)
            DropGroupIndex(Name, Group, Index)
            Lines.Add(Name & "=" & INV.Para(Group, Index).MemoryValue)
        Next
        IO.File.WriteAllLines(FileName, Lines.ToArray())
    End Sub

End Module
