Imports System.Drawing

''' <summary>
''' The search, the parameter lists and the edit dialog, and the running status, against the
''' stand-in drives.
''' </summary>
Public Class ParameterJobTests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' The class's tests share one StandIn, so drives removed in one test are found again by the
    ''' next test's Search.
    ''' </summary>
    Private ReadOnly Bus As StandIn

    Public Sub New(ByVal Bus As StandIn)
        Me.Bus = Bus
    End Sub

    <Fact>
    Public Sub SearchListsBothDrivesAndShowsTheirGroupsByTheirOwnTables()
        OnUi(Sub()
                 ' Each test begins with Search so the tree and Drive() hold both drives whatever
                 ' an earlier test removed.
                 Bus.Search()
                 Dim Window As Form_Main = Main()
                 Dim Root As TreeNode = Window.TreeView_DriveList.Nodes(0)
                 Assert.Equal("Connected Inverter【2】", Root.Text)
                 Assert.Equal("【001】Inverter1-KE300:Healthy", Root.Nodes(0).Text)
                 Assert.Equal("【002】Inverter2-KE600:Healthy", Root.Nodes(1).Text)
                 ' Drive 2 shows 15 group nodes, one per group P0 to PE, matching the 0 to 14
                 ' group indices of the tables.
                 Assert.Equal(15, Root.Nodes(1).Nodes.Count)
                 ' P0 of the first drive, read from it.
                 Assert.Equal("P0-10", Window.ListView_Parameters.Items(10).Text)
                 ' After the search the list shows drive 1's P0. P0-10 reads "50.00" and is White,
                 ' as at its default.
                 Assert.Equal("50.00", Window.ListView_Parameters.Items(10).SubItems(2).Text)
                 Assert.Equal(Color.White, Window.ListView_Parameters.Items(10).BackColor)

                 ' Over 55 kW the motor parameters take the Exponents the search sets.
                 Assert.Equal(100, Drive(1).Para(1, 3).Exponent)
                 ' P1-03 takes Exponent 100 on the 7.5 kW drive but 10 on the 75 kW one, so the
                 ' same parameter is formatted per drive.
                 Assert.Equal(10, Drive(2).Para(1, 3).Exponent)
                 ' The private handler is called by reflection with a double-click on drive 2's
                 ' group node 1, which lists P1.
                 Raise(Window, "TreeView_DriveList_NodeMouseDoubleClick", Window.TreeView_DriveList, _
                       New TreeNodeMouseClickEventArgs(Root.Nodes(1).Nodes(1), MouseButtons.Left, 2, 0, 0))
                 Assert.Equal("P1-03", Window.ListView_Parameters.Items(3).Text)
                 ' With Exponent 10, P1-03 shows one decimal place.
                 Assert.Equal("90.0", Window.ListView_Parameters.Items(3).SubItems(2).Text)
                 Assert.Equal("0.1204", Window.ListView_Parameters.Items(6).SubItems(2).Text)

                 ' Removing a drive takes it off the tree and both drop-down lists.
                 Window.TreeView_DriveList.SelectedNode = Root.Nodes(1)
                 ' Drive 2's node is selected, so this removes drive 2.
                 Window.ToolStripButton_RemoveDrive.PerformClick()
                 Assert.Equal("Connected Inverter【1】", Root.Text)
                 ' FindString gives -1 when no entry starts with the text.
                 Assert.Equal(-1, Window.ComboBox_ControlDriveAddress.FindString("【002】"))
                 Assert.Equal(-1, Window.ComboBox_MonitorDrive1.FindString("【002】"))
                 ' Removal leaves the root and a group node where they are.
                 For Each Node As TreeNode In {Root, Root.Nodes(0).Nodes(0)}
                     ' Selecting the root and then a group node and pressing Remove leaves the
                     ' count at 1, so only a drive node is removed.
                     Window.TreeView_DriveList.SelectedNode = Node
                     Window.ToolStripButton_RemoveDrive.PerformClick()
                     Assert.Equal("Connected Inverter【1】", Root.Text)
                 Next

                 ' The same group of the drive that is left gets that drive's rows.
                 Raise(Window, "TreeView_DriveList_NodeMouseDoubleClick", Window.TreeView_DriveList, _
                       New TreeNodeMouseClickEventArgs(Root.Nodes(0).Nodes(1), MouseButtons.Left, 2, 0, 0))
                 ' After the removal, Nodes(0) is drive 1, and its group node 1 fills the list
                 ' with drive 1's P1.
                 Assert.Equal("P1-03", Window.ListView_Parameters.Items(3).Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub EditDialogWritesAValueInRangeAndRefusesOneOutside()
        OnUi(Sub()
                 Bus.Search()
                 Dim Window As Form_Main = Main()
                 ' Row 3 is P0-03. It is selected and focused for the Edit command below.
                 Dim Row As ListViewItem = Window.ListView_Parameters.Items(3)
                 Row.Selected = True
                 Row.Focused = True
                 ' P0-03 ranges up to P0-10, which the drive holds as 50.00.
                 Answer(New Reply("Dialog_SetValue", Sub(W) Enter(W, "60.00")),
                        New Reply("Value Outside Range"),
                        New Reply("Dialog_SetValue", Sub(W) Enter(W, "50.4")),
                        New Reply("Value Outside Range"),
                        New Reply("Dialog_SetValue", Sub(W) Enter(W, "12.34")))
                 ' Edit opens Dialog_SetValue modally. "60.00" and "50.4" both exceed the 50.00 in
                 ' P0-10 and are refused, and "12.34" is written.
                 Window.ToolStripMenuItem_Edit.PerformClick()
                 ' 1234 is 12.34 at Exponent 100.
                 Assert.Equal(1234, ReadDriveFunc(1, 240, 3))
                 Assert.Equal("12.34", Row.SubItems(2).Text)
                 Assert.Equal(Color.MistyRose, Row.BackColor)

                 ' Show Differences Only keeps just the changed row.
                 Window.ToolStripMenuItem_ShowDifferent.PerformClick()
                 ' Only P0-03 differs, so one row remains.
                 Assert.Equal(1, Window.ListView_Parameters.Items.Count)
                 Window.ToolStripMenuItem_ShowDifferent.PerformClick()
                 ' Clicking again restores all 11 rows, P0-00 to P0-10.
                 Assert.Equal(11, Window.ListView_Parameters.Items.Count)

                 ' A hex value is checked as hex: 10000 is past FFFF, 1FF is within it.
                 Raise(Window, "TreeView_DriveList_NodeMouseDoubleClick", Window.TreeView_DriveList, _
                       New TreeNodeMouseClickEventArgs(Window.TreeView_DriveList.Nodes(0).Nodes(0).Nodes(7), MouseButtons.Left, 2, 0, 0))
                 ' Group node 7 lists P7, and row 2 is P7-02, which GenValue formats as four hex
                 ' digits.
                 Row = Window.ListView_Parameters.Items(2)
                 Row.Selected = True
                 Row.Focused = True
                 Answer(New Reply("Dialog_SetValue", Sub(W) Enter(W, "10000")),
                        New Reply("Value Outside Range"),
                        New Reply("Dialog_SetValue", Sub(W) Enter(W, "1FF")))
                 ' "10000" exceeds FFFF when read as hex and is refused. "1FF" is written.
                 Window.ToolStripMenuItem_Edit.PerformClick()
                 Assert.Equal(&H1FF, ReadDriveFunc(1, 247, 2))
             End Sub)
    End Sub

    ''' <summary>
    ''' The value box of Dialog_SetValue is filled and OK pressed. The cast fails if the reply that
    ''' calls this names another window.
    ''' </summary>
    Private Shared Sub Enter(ByVal Window As Form, ByVal Text As String)
        Dim Edit As Dialog_SetValue = Window
        Edit.TextBox_CurrentValue.Text = Text
        Edit.OK_Button.PerformClick()
    End Sub

    <Fact>
    Public Sub ReadStatusParaFormatsTheLiveStatusOfTheDrive()
        OnUi(Sub()
                 ' The status timer is stopped after the search, so only the explicit calls below
                 ' refresh Status.
                 Bus.Search()
                 ' 50.00 % of the maximum frequency, running forward.
                 WriteControlWord(1, "1000", "1388")
                 WriteControlWord(1, "2000", "0001")
                 Try
                     ' The result must fit in 16 bits. ReadDriveFunc's failure codes start at
                     ' &H10000 and would not.
                     Assert.True(ReadStatusPara(Drive(1), 1) <= &HFFFF)
                     ' At 50.00 % of P0-10's 50.00, the frequency is 25.00, shown with Status(0)'s
                     ' Exponent 100.
                     Assert.Equal("25.00", Drive(1).Status(0).MemoryValue)
                     Assert.Equal("540.0", Drive(1).Status(2).MemoryValue)
                     ' The call with 2 fills other entries, among them Status(10).
                     ReadStatusPara(Drive(1), 2)
                     Assert.Equal("50.00", Drive(1).Status(10).MemoryValue)
                 Finally
                     ' Drive 1's control word is written again in Finally, so later tests do not
                     ' find it as this test left it.
                     WriteControlWord(1, "2000", "0005")
                 End Try
             End Sub)
    End Sub

End Class
