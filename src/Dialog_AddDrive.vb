''' <summary>
''' The range of bus addresses to search. OK stores it in SearchAddressFrom and SearchAddressTo.
''' </summary>
Public Class Dialog_AddDrive

    Private Sub Dialog_AddDrive_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The last address's floor is lowered first, so a smaller saved range can be shown again.
        NumericUpDown_To.Minimum = 1
        NumericUpDown_From.Value = SearchAddressFrom
        ' Set here as well, since ValueChanged does not fire when the value was already shown.
        NumericUpDown_To.Minimum = NumericUpDown_From.Value
        NumericUpDown_To.Value = SearchAddressTo
    End Sub

    Private Sub NumericUpDown_From_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown_From.ValueChanged
        ' The last address can't go below the first; a lower one is raised with it.
        NumericUpDown_To.Minimum = NumericUpDown_From.Value
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SearchAddressFrom = CShort(NumericUpDown_From.Value)
        SearchAddressTo = CShort(NumericUpDown_To.Value)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
