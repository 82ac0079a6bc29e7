''' <summary>
''' A modeless progress window for the bus loops in Form_Main. The caller sets ProgressBar and
''' Text, polls bCanceled between reads and closes the window itself; closing disposes it, so the
''' next use gets a fresh instance with bCanceled False.
''' </summary>
Public Class Dialog_Progress

    ''' <summary>Set by the Cancel button; the caller stops its loop when it sees it.</summary>
    Public bCanceled As Boolean

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' The window stays open: the caller still reads bCanceled from it and then closes it.
        bCanceled = True
        Cancel_Button.Enabled = False
    End Sub

End Class
