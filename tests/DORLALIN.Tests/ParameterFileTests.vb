Imports System.Drawing
Imports System.IO

''' <summary>
''' Parameter files: upload from a drive to a file, open it, edit it and download it to a drive.
''' </summary>
Public Class ParameterFileTests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' With IClassFixture, xUnit builds one StandIn for the whole class and passes it to the
    ''' constructor.
    ''' </summary>
    Private ReadOnly Bus As StandIn

    Public Sub New(ByVal Bus As StandIn)
        Me.Bus = Bus
    End Sub

    <Fact>
    Public Sub UploadedFileOpensWithTheValuesTheDriveHolds()
        OnUi(Sub()
                 Bus.Search()
                 ' P0-05 off its default, 12.5 s.
                 WriteControlWord(1, "F005", "007D")
                 ' The upload is expected to report True after filling Drive(1). SaveParameterFile
                 ' then writes a file whose first line is the model name.
                 Assert.True(Forms.Dialog_Upload.UploadParameters(Drive(1)))
                 Dim FileName As String = Path.GetTempFileName()
                 SaveParameterFile(FileName, Drive(1))
                 Assert.Equal("KE300", File.ReadAllLines(FileName)(0))

                 ' The file is loaded through the download dialog's default instance, which fills
                 ' CurrentEditDrive and its list. Only the loaded data is checked afterwards, so
                 ' the temp file can go.
                 Forms.Dialog_Download.LoadParameterFile(FileName)
                 File.Delete(FileName)
                 ' 12.5 is the value written above rather than the default. 7.5 for P7-00 matches
                 ' the 7.5 kW the fixture gives drive 1.
                 Assert.Equal("12.5", CurrentEditDrive.Para(0, 5).MemoryValue)
                 Assert.Equal("7.5", CurrentEditDrive.Para(7, 0).MemoryValue)
                 Dim Rows As ListView.ListViewItemCollection = Forms.Dialog_Download.ListView_Parameters.Items
                 ' There is one row per parameter name in the drive's table, so row 5 is P0-05.
                 Assert.Equal(ParameterNames(Drive(1).Para).Count, Rows.Count)
                 Assert.Equal("P0-05", Rows(5).Text)
                 Assert.Equal("12.5", Rows(5).SubItems(2).Text)
                 ' The changed P0-05 row is MistyRose, while the untouched P0-04 row stays White.
                 Assert.Equal(Color.MistyRose, Rows(5).BackColor)
                 Assert.Equal(Color.White, Rows(4).BackColor)
             End Sub)
    End Sub

    <Fact>
    Public Sub DownloadWritesTheEditedSetButNoReadOnlyParameter()
        OnUi(Sub()
                 Bus.Search()
                 Dim FileName As String = Path.GetTempFileName()
                 ' The file names KE600 and sets P0-05 and P7-00. It is downloaded to address 2,
                 ' the KE600.
                 File.WriteAllLines(FileName, {"KE600", "P0-05=10.0", "P7-00=99.9"})
                 ' Both values are set inside the reply action on this same thread and read after
                 ' ShowDialog returns. The -1 start makes the Failed check fail if the action
                 ' never ran.
                 Dim Shown As String = Nothing, Failed As Integer = -1
                 ' The dialog is modal, as the program shows it; a letter in a decimal field is
                 ' refused, and so are values past the maximum, hex ones read as hex.
                 Answer(New Reply("Dialog_Download", Sub(W)
                                                          Dim Download As Dialog_Download = W
                                                          Download.LoadParameterFile(FileName)
                                                          ' Row 5 is P0-05. Selected and Focused are set by
                                                          ' hand because the handler is called directly, with
                                                          ' no real click to set them.
                                                          Dim Row As ListViewItem = Download.ListView_Parameters.Items(5)
                                                          Row.Selected = True
                                                          Row.Focused = True
                                                          ' The edit window opens from this call. The replies
                                                          ' queued after this action answer it and its
                                                          ' messages in turn: "3a.0" is refused as an invalid
                                                          ' character, "6500.4" as out of range, and "33.3" is
                                                          ' taken.
                                                          Raise(Download, "ListView_Parameters_DoubleClick", Download.ListView_Parameters, EventArgs.Empty)
                                                          Shown = Row.SubItems(2).Text
                                                          Row = Download.ListView_Parameters.FindItemWithText("P7-02")
                                                          ' Only Focused moves to P7-02, while row 5 stays
                                                          ' selected. The expected "01FF" in this row shows
                                                          ' the handler edits the focused item.
                                                          Row.Focused = True
                                                          ' "10000" is refused as past the maximum read in
                                                          ' hex. "1FF" is taken and shown padded to four
                                                          ' digits as "01FF".
                                                          Raise(Download, "ListView_Parameters_DoubleClick", Download.ListView_Parameters, EventArgs.Empty)
                                                          Shown &= " " & Row.SubItems(2).Text
                                                          ' The edited set is sent to address 2, and the test
                                                          ' expects 0 back.
                                                          Failed = Download.DownloadParameters(2)
                                                          ' Closing the dialog from inside its own action lets
                                                          ' the ShowDialog call below return.
                                                          Download.Close()
                                                      End Sub),
                        New Reply("Dialog_EditParaFile", Sub(W) Enter(W, "3a.0")),
                        New Reply("Invalid Character"),
                        New Reply("Dialog_EditParaFile", Sub(W) Enter(W, "6500.4")),
                        New Reply("Value Outside Range"),
                        New Reply("Dialog_EditParaFile", Sub(W) Enter(W, "33.3")),
                        New Reply("Dialog_EditParaFile", Sub(W) Enter(W, "10000")),
                        New Reply("Value Outside Range"),
                        New Reply("Dialog_EditParaFile", Sub(W) Enter(W, "1FF")))
                 ' Answer has already started the timer, so the queued replies drive this modal
                 ' dialog while ShowDialog blocks.
                 Forms.Dialog_Download.ShowDialog()
                 File.Delete(FileName)
                 Assert.Equal("33.3 01FF", Shown)
                 Assert.Equal(0, Failed)
                 Assert.False(Forms.Dialog_Progress.Visible)
                 ' 333 is "33.3" held with one decimal place.
                 Assert.Equal(333, ReadDriveFunc(2, 240, 5))
                 Assert.Equal(&H1FF, ReadDriveFunc(2, 247, 2))
                 ' P7-00 is read-only: the drive keeps its 75.0 kW.
                 Assert.Equal(750, ReadDriveFunc(2, 247, 0))
             End Sub)
    End Sub

    ''' <summary>
    ''' The value box is filled and OK pressed. The cast fails if the reply that calls this names
    ''' another window.
    ''' </summary>
    Private Shared Sub Enter(ByVal Window As Form, ByVal Text As String)
        Dim Edit As Dialog_EditParaFile = Window
        Edit.TextBox_CurrentValue.Text = Text
        Edit.OK_Button.PerformClick()
    End Sub

End Class
