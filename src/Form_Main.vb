' Main form state: the last selected tree node, the shown parameter table, the current control
' command with its numeric codes, and Win32 Sleep and ShellExecute declarations.
Option Strict Off
Option Explicit On
Partial Public Class Form_Main
    Private LastNodeIdx As Short = 0 '记录上一次选定的树状节点的Index，初始化为0（第一个节点）
    Private FuncCurrentPara As Parameter(,) 'The table of the drive whose group the parameter list shows

    Public ControlCMD As Short = 0 '当前发送的控制指令，初始化为零

    '将控制指令定义为常量，便于工程向上移植
    Public Const IsIdl As Short = 0 '初始状态
    ''' <summary>
    ''' Commands are numbered 1 to 8 after the idle state 0.
    ''' </summary>
    Public Const RunFWD As Short = 1
    Public Const RunREV As Short = 2
    Public Const JogFWD As Short = 3
    Public Const JogREV As Short = 4
    Public Const StopFree As Short = 5
    Public Const StopRamp As Short = 6
    Public Const Reset As Short = 7
    Public Const SetCommsValue As Short = 8

    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds.
    ''' </summary>
    Public Declare Auto Sub Sleep Lib "Kernel32.dll" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' Ansi matches ShellExecuteA, which takes ANSI strings.
    ''' </summary>
    Private Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
