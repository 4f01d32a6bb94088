<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Setup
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
        Me.DeviceLabel = New System.Windows.Forms.Label()
        Me.DevicesCombo = New System.Windows.Forms.ComboBox()
        Me.ResolutionLabel = New System.Windows.Forms.Label()
        Me.videoResolutionsCombo = New System.Windows.Forms.ComboBox()
        Me.snapshotResolutionsCombo = New System.Windows.Forms.ComboBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DeviceLabel
        '
        Me.DeviceLabel.AutoSize = True
        Me.DeviceLabel.Location = New System.Drawing.Point(12, 15)
        Me.DeviceLabel.Name = "DeviceLabel"
        Me.DeviceLabel.Size = New System.Drawing.Size(43, 13)
        Me.DeviceLabel.TabIndex = 0
        Me.DeviceLabel.Tag = "5029"
        Me.DeviceLabel.Text = "Camera"
        '
        'DevicesCombo
        '
        Me.DevicesCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DevicesCombo.FormattingEnabled = True
        Me.DevicesCombo.Location = New System.Drawing.Point(100, 12)
        Me.DevicesCombo.Name = "DevicesCombo"
        Me.DevicesCombo.Size = New System.Drawing.Size(200, 21)
        Me.DevicesCombo.TabIndex = 1
        '
        'ResolutionLabel
        '
        Me.ResolutionLabel.AutoSize = True
        Me.ResolutionLabel.Location = New System.Drawing.Point(12, 42)
        Me.ResolutionLabel.Name = "ResolutionLabel"
        Me.ResolutionLabel.Size = New System.Drawing.Size(57, 13)
        Me.ResolutionLabel.TabIndex = 2
        Me.ResolutionLabel.Tag = "5030"
        Me.ResolutionLabel.Text = "Resolution"
        '
        'videoResolutionsCombo
        '
        Me.videoResolutionsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.videoResolutionsCombo.FormattingEnabled = True
        Me.videoResolutionsCombo.Location = New System.Drawing.Point(100, 39)
        Me.videoResolutionsCombo.Name = "videoResolutionsCombo"
        Me.videoResolutionsCombo.Size = New System.Drawing.Size(200, 21)
        Me.videoResolutionsCombo.TabIndex = 3
        '
        'snapshotResolutionsCombo
        '
        Me.snapshotResolutionsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.snapshotResolutionsCombo.FormattingEnabled = True
        Me.snapshotResolutionsCombo.Location = New System.Drawing.Point(100, 66)
        Me.snapshotResolutionsCombo.Name = "snapshotResolutionsCombo"
        Me.snapshotResolutionsCombo.Size = New System.Drawing.Size(200, 21)
        Me.snapshotResolutionsCombo.TabIndex = 4
        Me.snapshotResolutionsCombo.Visible = False
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(144, 72)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 5
        Me.OK_Button.Tag = "5031"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(225, 72)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 6
        Me.Cancel_Button.Tag = "5032"
        Me.Cancel_Button.Text = "Cancel"
        '
        'Setup
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(312, 107)
        Me.Controls.Add(Me.DeviceLabel)
        Me.Controls.Add(Me.DevicesCombo)
        Me.Controls.Add(Me.ResolutionLabel)
        Me.Controls.Add(Me.videoResolutionsCombo)
        Me.Controls.Add(Me.snapshotResolutionsCombo)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Setup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "5028"
        Me.Text = "Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DeviceLabel As System.Windows.Forms.Label
    Friend WithEvents DevicesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ResolutionLabel As System.Windows.Forms.Label
    Friend WithEvents videoResolutionsCombo As System.Windows.Forms.ComboBox
    Friend WithEvents snapshotResolutionsCombo As System.Windows.Forms.ComboBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
