''' <summary>
''' Help > About: the program's name and version.
''' </summary>
Public Class AboutBox

    ''' <summary>
    ''' The version comes from the application's assembly info.
    ''' </summary>
    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label_Version.Text = "Version " & My.Application.Info.Version.ToString
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' ShowDialog returns OK to whoever opened the box.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
