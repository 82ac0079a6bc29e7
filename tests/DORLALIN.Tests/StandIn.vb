Imports System.IO

''' <summary>
''' Starts the drive stand-in (stubs/) on a pseudo-terminal with a 7.5 kW KE300 at address 1 and a
''' 75 kW KE600 at address 2, puts the program online on it, and stops it after the tests.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly Port As String = Path.Combine(Path.GetTempPath(), "dorlalin-test-" & Process.GetCurrentProcess().Id)
    Private ReadOnly Socat As Process

    Private Shared Function FindRoot() As String
        Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(Dir, "stubs"))
            Dir = Path.GetDirectoryName(Dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Dir
    End Function

    Public Sub New()
        Dim Exe As String = Path.Combine(Root, "stubs", "DriveStandIn", "bin", "Debug", "net48", "DriveStandIn.exe")
        Dim Data As String = Path.Combine(Root, "src", "Data")
        Socat = Process.Start(New ProcessStartInfo("socat", String.Format( _
            "pty,raw,echo=0,link={0} EXEC:""mono {1} --data {2} 1\:KE300\:7.5 2\:KE600\:75"",nofork", Port, Exe, Data)) _
            With {.UseShellExecute = False})
        OnUi(Sub()
                 Main()
                 Assert.True(WaitFor(Function() File.Exists(Port)), "no stand-in port")
                 GoOnline()
             End Sub)
    End Sub

    ''' <summary>
    ''' Opens the port as Online does, and waits until the stand-in answers.
    ''' </summary>
    Public Sub GoOnline()
        CurrentCommsIdx = Port : CurrentBaud = 9600
        CurrentParity = Parity.None : CurrentStopBits = StopBits.Two
        Assert.True(Main().SetOnline(True))
        Assert.True(WaitFor(Function() ReadDriveFunc(1, 247, 10) = 30000), "the stand-in does not answer")
    End Sub

    ''' <summary>
    ''' Searches addresses 1 to 3 through the toolbar, as the user does, and stops the status timer.
    ''' </summary>
    Public Sub Search()
        Answer(New Reply("Dialog_AddDrive", Sub(W)
                                                 Dim Range As Dialog_AddDrive = W
                                                 Range.NumericUpDown_From.Value = 1
                                                 Range.NumericUpDown_To.Value = 3
                                                 Range.OK_Button.PerformClick()
                                             End Sub), _
               New Reply("Connected Inverter【2】"))
        Main().ToolStripButton_AddDrive.PerformClick()
        Main().Timer_ReadStatus.Enabled = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub() Main().SetOnline(False))
        If Not Socat.HasExited Then Socat.Kill()
        File.Delete(Port)
    End Sub

End Class
