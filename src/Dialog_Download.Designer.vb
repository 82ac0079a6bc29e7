<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog_Download
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ListView_Parameters = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.Button_OpenFile = New System.Windows.Forms.Button
        Me.Button_SaveFile = New System.Windows.Forms.Button
        Me.Label_Drive = New System.Windows.Forms.Label
        Me.ComboBox_Drive = New System.Windows.Forms.ComboBox
        Me.Button_Download = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ListView_Parameters
        '
        Me.ListView_Parameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView_Parameters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.ListView_Parameters.FullRowSelect = True
        Me.ListView_Parameters.GridLines = True
        Me.ListView_Parameters.HideSelection = False
        Me.ListView_Parameters.Location = New System.Drawing.Point(12, 12)
        Me.ListView_Parameters.MultiSelect = False
        Me.ListView_Parameters.Name = "ListView_Parameters"
        Me.ListView_Parameters.Size = New System.Drawing.Size(776, 420)
        Me.ListView_Parameters.TabIndex = 0
        Me.ListView_Parameters.UseCompatibleStateImageBehavior = False
        Me.ListView_Parameters.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Parameter"
        Me.ColumnHeader1.Width = 60
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Description"
        Me.ColumnHeader2.Width = 260
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Current Value"
        Me.ColumnHeader3.Width = 90
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Default Value"
        Me.ColumnHeader4.Width = 90
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Parameter Setting Range"
        Me.ColumnHeader5.Width = 270
        '
        'Button_OpenFile
        '
        Me.Button_OpenFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_OpenFile.Location = New System.Drawing.Point(12, 442)
        Me.Button_OpenFile.Name = "Button_OpenFile"
        Me.Button_OpenFile.Size = New System.Drawing.Size(90, 24)
        Me.Button_OpenFile.TabIndex = 1
        Me.Button_OpenFile.Text = "Open File..."
        '
        'Button_SaveFile
        '
        Me.Button_SaveFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_SaveFile.Location = New System.Drawing.Point(108, 442)
        Me.Button_SaveFile.Name = "Button_SaveFile"
        Me.Button_SaveFile.Size = New System.Drawing.Size(90, 24)
        Me.Button_SaveFile.TabIndex = 2
        Me.Button_SaveFile.Text = "Save File..."
        '
        'Label_Drive
        '
        Me.Label_Drive.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Drive.AutoSize = True
        Me.Label_Drive.Location = New System.Drawing.Point(300, 448)
        Me.Label_Drive.Name = "Label_Drive"
        Me.Label_Drive.Size = New System.Drawing.Size(77, 12)
        Me.Label_Drive.TabIndex = 3
        Me.Label_Drive.Text = "Download to:"
        '
        'ComboBox_Drive
        '
        Me.ComboBox_Drive.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_Drive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Drive.Location = New System.Drawing.Point(383, 444)
        Me.ComboBox_Drive.Name = "ComboBox_Drive"
        Me.ComboBox_Drive.Size = New System.Drawing.Size(213, 20)
        Me.ComboBox_Drive.TabIndex = 4
        '
        'Button_Download
        '
        Me.Button_Download.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Download.Location = New System.Drawing.Point(602, 442)
        Me.Button_Download.Name = "Button_Download"
        Me.Button_Download.Size = New System.Drawing.Size(90, 24)
        Me.Button_Download.TabIndex = 5
        Me.Button_Download.Text = "Download"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(698, 442)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(90, 24)
        Me.Cancel_Button.TabIndex = 6
        Me.Cancel_Button.Text = "Close"
        '
        'Dialog_Download
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(800, 478)
        Me.Controls.Add(Me.ListView_Parameters)
        Me.Controls.Add(Me.Button_OpenFile)
        Me.Controls.Add(Me.Button_SaveFile)
        Me.Controls.Add(Me.Label_Drive)
        Me.Controls.Add(Me.ComboBox_Drive)
        Me.Controls.Add(Me.Button_Download)
        Me.Controls.Add(Me.Cancel_Button)
        Me.MinimizeBox = False
        Me.Name = "Dialog_Download"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Download Parameters To Inverter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ListView_Parameters As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Public WithEvents Button_OpenFile As System.Windows.Forms.Button
    Friend WithEvents Button_SaveFile As System.Windows.Forms.Button
    Friend WithEvents Label_Drive As System.Windows.Forms.Label
    Friend WithEvents ComboBox_Drive As System.Windows.Forms.ComboBox
    Friend WithEvents Button_Download As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
