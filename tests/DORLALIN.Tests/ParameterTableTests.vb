''' <summary>
''' The model tables and the formatting of raw values, without a drive.
''' </summary>
Public Class ParameterTableTests

    <Fact>
    Public Sub DropGroupIndexReadsEachGroupLetter()
        ' Group and Index receive the output, so they are declared before the calls.
        Dim Group As Short, Index As Short
        ' Letters A to E map to 10 to 14, written in either case as the model names use them, such
        ' as "Pb" and "Pd".
        Dim Expected As New Dictionary(Of String, Integer()) From {
            {"P0-05", {0, 5}}, {"P9-04", {9, 4}}, {"PA-01", {10, 1}}, {"Pb-03", {11, 3}},
            {"PC-02", {12, 2}}, {"Pd-04", {13, 4}}, {"PE-01", {14, 1}}}
        For Each Name As KeyValuePair(Of String, Integer()) In Expected
            DropGroupIndex(Name.Key, Group, Index)
            ' The results are compared element by element as a two-item array.
            Assert.Equal(Name.Value, New Integer() {Group, Index})
        Next
    End Sub

    <Fact>
    Public Sub GenValueFormatsEachStyleSoThatTheDefaultGivesItsOwnText()
        ' GenValue takes only a group, an index and a raw value, so it reads the table from
        ' CurrentDrive, which is set first.
        CurrentDrive = New DriveType With {.Para = ReadParameterInfoFromFile("KE300")}
        Assert.Equal("50.00", GenValue(0, 10, 5000))
        Assert.Equal("10.0", GenValue(0, 5, 100))
        ' Hex values pad to four digits, and digit strings pad to five.
        Assert.Equal("001F", GenValue(7, 2, &H1F))
        Assert.Equal("00000", GenValue(4, 4, 0))
        Assert.Equal("00101", GenValue(4, 4, 101))
        ' A parameter whose minimum is negative reads its value as signed.
        Assert.Equal("-1.0", GenValue(5, 2, &H10000 - 10))
        ' P7-00 is unsigned, so &HFFFF is 65535 and gives 6553.5 at one decimal.
        Assert.Equal("6553.5", GenValue(7, 0, &HFFFF))
    End Sub

    <Fact>
    Public Sub ModelTableHoldsEveryGroupAndTheStatusItems()
        ' Each of the 15 groups must carry a description at index 0.
        Dim Table As Parameter(,) = ReadParameterInfoFromFile("KE300A-01")
        For Group As Integer = 0 To 14
            Assert.False(String.IsNullOrEmpty(Table(Group, 0).Desc), "group " & Group)
        Next
        Assert.Equal("P0-10", Table(0, 10).ParaName)
        Assert.Equal(100, Table(0, 10).Exponent)
        ' Max can hold the name of another parameter, which makes P0-03's upper bound the value of
        ' P0-10.
        Assert.Equal("P0-10", Table(0, 3).Max)
        Assert.Equal(ENUM_RWState.RW_Reserved, Table(7, 0).CanWrite)
        Assert.Equal(ENUM_ParaStyle.ParaStyle_1, Table(7, 2).Style)
        Assert.StartsWith("Solar pump", Table(12, 0).Desc)

        ' The KE300 status array has 40 entries, and some of them, such as entry 11, have no
        ' description.
        Dim Status As Parameter() = InitialStatusArray("KE300")
        Assert.Equal(40, Status.Length)
        Assert.Equal("1001", Status(0).Addr)
        Assert.Equal(100, Status(0).Exponent)
        Assert.True(String.IsNullOrEmpty(Status(11).Desc))
    End Sub

End Class
