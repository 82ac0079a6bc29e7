''' <summary>
''' The start: the main window opens offline, the View menu shows and hides its parts, and Help >
''' About opens the About box.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Both checks run on the shared default Form_Main from Main(). Each part is clicked twice, so
    ''' the window ends the test with every part shown again.
    ''' </summary>
    <Fact>
    Public Sub WindowOpensOfflineAndTheViewMenuTogglesEachPart()
        OnUi(Sub()
                 Dim Window As Form_Main = Main()
                 Assert.Equal("DORLALIN V3.0 - Inverter Monitor & Control System", Window.Text)

                 ' Each View item is paired with a check for whether its part is shown. For a
                 ' split-container panel, that is the negation of its collapsed flag.
                 Dim Parts As New Dictionary(Of ToolStripMenuItem, Func(Of Boolean)) From {
                     {Window.ToolStripMenuItem_Toolbar, Function() Window.ToolStrip_Toolbar.Visible},
                     {Window.ToolStripMenuItem_Statusbar, Function() Window.StatusStrip_Statusbar.Visible},
                     {Window.ToolStripMenuItem_DriveList, Function() Not Window.SplitContainer2.Panel1Collapsed},
                     {Window.ToolStripMenuItem_ParaList, Function() Not Window.SplitContainer3.Panel1Collapsed},
                     {Window.ToolStripMenuItem_ControlBar, Function() Not Window.SplitContainer1.Panel2Collapsed},
                     {Window.ToolStripMenuItem_RunStatus, Function() Not Window.SplitContainer3.Panel2Collapsed}}
                 For Each Part As KeyValuePair(Of ToolStripMenuItem, Func(Of Boolean)) In Parts
                     Part.Key.PerformClick()
                     ' Part.Value is the Func, and the second pair of brackets calls it. The
                     ' item's text names the failing entry in the message.
                     Assert.False(Part.Value()(), Part.Key.Text)
                     Part.Key.PerformClick()
                     Assert.True(Part.Value()(), Part.Key.Text)
                 Next

                 ' The reply is queued before the click so the Answerer timer finds it when the
                 ' About box comes on top. With no action it presses the accept button or sets
                 ' Yes, and Seen's last entry is the caption recorded for that window.
                 Answer(New Reply("AboutBox"))
                 Window.ToolStripMenuItem_About.PerformClick()
                 Assert.Equal("About DORLALIN", Seen(Seen.Count - 1))
             End Sub)
    End Sub

    <Fact>
    Public Sub WindowStartsOffline()
        OnUi(Sub()
                 ' A fresh Form_Main is used rather than the default instance, which the StandIn
                 ' fixture puts online. Using disposes it.
                 Using Window As New Form_Main()
                     Window.Show()
                     Assert.Equal("【Offline】", Window.ToolStripStatusLabel_OnOffLineImage.Text)
                     Assert.Equal("Connected Inverter【0】", Window.TreeView_DriveList.Nodes(0).Text)
                     Assert.Equal(0, Window.ListView_Parameters.Items.Count)
                 End Using
             End Sub)
    End Sub

End Class
