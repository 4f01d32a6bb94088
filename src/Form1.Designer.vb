<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Me.VideoSourcePlayer = New AForge.Controls.VideoSourcePlayer()
        Me.DevicesCombo = New System.Windows.Forms.ComboBox()
        Me.videoResolutionsCombo = New System.Windows.Forms.ComboBox()
        Me.snapshotResolutionsCombo = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.ExitMenuItem = New System.Windows.Forms.MenuItem()
        Me.FreezeMenuItem = New System.Windows.Forms.MenuItem()
        Me.ReleaseMenuItem = New System.Windows.Forms.MenuItem()
        Me.CaptureMenuItem = New System.Windows.Forms.MenuItem()
        Me.SetupMenuItem = New System.Windows.Forms.MenuItem()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VideoSourcePlayer
        '
        Me.VideoSourcePlayer.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.VideoSourcePlayer.BackColor = System.Drawing.Color.Black
        Me.VideoSourcePlayer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.VideoSourcePlayer.Location = New System.Drawing.Point(144, 84)
        Me.VideoSourcePlayer.Margin = New System.Windows.Forms.Padding(0)
        Me.VideoSourcePlayer.Name = "VideoSourcePlayer"
        Me.VideoSourcePlayer.Size = New System.Drawing.Size(322, 242)
        Me.VideoSourcePlayer.TabIndex = 1
        Me.VideoSourcePlayer.Text = "VideoSourcePlayer1"
        Me.VideoSourcePlayer.VideoSource = Nothing
        '
        'DevicesCombo
        '
        Me.DevicesCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DevicesCombo.FormattingEnabled = True
        Me.DevicesCombo.Location = New System.Drawing.Point(16, 96)
        Me.DevicesCombo.Name = "DevicesCombo"
        Me.DevicesCombo.Size = New System.Drawing.Size(125, 21)
        Me.DevicesCombo.TabIndex = 2
        Me.DevicesCombo.Visible = False
        '
        'videoResolutionsCombo
        '
        Me.videoResolutionsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.videoResolutionsCombo.FormattingEnabled = True
        Me.videoResolutionsCombo.Location = New System.Drawing.Point(16, 123)
        Me.videoResolutionsCombo.Name = "videoResolutionsCombo"
        Me.videoResolutionsCombo.Size = New System.Drawing.Size(113, 21)
        Me.videoResolutionsCombo.TabIndex = 3
        Me.videoResolutionsCombo.Visible = False
        '
        'snapshotResolutionsCombo
        '
        Me.snapshotResolutionsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.snapshotResolutionsCombo.FormattingEnabled = True
        Me.snapshotResolutionsCombo.Location = New System.Drawing.Point(16, 150)
        Me.snapshotResolutionsCombo.Name = "snapshotResolutionsCombo"
        Me.snapshotResolutionsCombo.Size = New System.Drawing.Size(115, 21)
        Me.snapshotResolutionsCombo.TabIndex = 4
        Me.snapshotResolutionsCombo.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(16, 65)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(102, 25)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(22, 177)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(215, 159)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(12, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 19)
        Me.Label1.TabIndex = 7
        Me.Label1.Tag = "6007"
        Me.Label1.Text = "Failed to open driver"
        Me.Label1.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ExitMenuItem, Me.FreezeMenuItem, Me.ReleaseMenuItem, Me.CaptureMenuItem, Me.SetupMenuItem})
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.Index = 0
        Me.ExitMenuItem.Tag = "5024"
        Me.ExitMenuItem.Text = "End Session"
        '
        'FreezeMenuItem
        '
        Me.FreezeMenuItem.Index = 1
        Me.FreezeMenuItem.Tag = "5025"
        Me.FreezeMenuItem.Text = "Freeze"
        '
        'ReleaseMenuItem
        '
        Me.ReleaseMenuItem.Enabled = False
        Me.ReleaseMenuItem.Index = 2
        Me.ReleaseMenuItem.Tag = "5026"
        Me.ReleaseMenuItem.Text = "Release"
        '
        'CaptureMenuItem
        '
        Me.CaptureMenuItem.Index = 3
        Me.CaptureMenuItem.Tag = "5027"
        Me.CaptureMenuItem.Text = "Capture"
        '
        'SetupMenuItem
        '
        Me.SetupMenuItem.Index = 4
        Me.SetupMenuItem.Tag = "5028"
        Me.SetupMenuItem.Text = "Setup"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(611, 410)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.snapshotResolutionsCombo)
        Me.Controls.Add(Me.videoResolutionsCombo)
        Me.Controls.Add(Me.DevicesCombo)
        Me.Controls.Add(Me.VideoSourcePlayer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Tag = "5001"
        Me.Text = "Video frame grabber"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents VideoSourcePlayer As AForge.Controls.VideoSourcePlayer
    Friend WithEvents DevicesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents videoResolutionsCombo As System.Windows.Forms.ComboBox
    Friend WithEvents snapshotResolutionsCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ExitMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents FreezeMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents ReleaseMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents CaptureMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SetupMenuItem As System.Windows.Forms.MenuItem
End Class
