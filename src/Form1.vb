' Previews a DirectShow camera through AForge and hands still frames to a host window. The
' constructor lists the cameras, reads the saved settings and picks the saved camera; picking a
' camera opens it and fills the resolution combos, and picking a resolution restarts the preview
' at that size. Menu items and keys call SimulateTrigger, and each resulting snapshot reaches
' videoDevice_SnapshotFrame. That handler either freezes the frame over the preview or releases
' it, and it may save the frame as a BMP and signal AppInfo.PluginHWND. The fields bfrozen and
' bCap carry state from the menu handlers to the snapshot handler, and the capability arrays are
' indexed by combo position.
Imports AForge.Video
Imports AForge.Video.DirectShow

Partial Friend Class Form1
    ''' <summary>
    ''' SendMessageA waits until the host window has processed the message. wParam 1 means the image
    ''' file is ready and 2 means the session is closing.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Names are added to the device combo in this collection's order, so combo index i is device i
    ''' whenever the collection is not empty.
    ''' </summary>
    Public videoDevices As FilterInfoCollection
    ''' <summary>
    ''' WithEvents wires SnapshotFrame to the handler below; a new device replaces this on every
    ''' camera selection.
    ''' </summary>
    Public WithEvents videoDevice As VideoCaptureDevice
    ''' <summary>
    ''' Written by EnumeratedSupportedFrameSizes, which keeps each frame size once, so item i of a
    ''' resolution combo filled by it is element i here.
    ''' </summary>
    Public videoCapabilities() As VideoCapabilities
    Public snapshotCapabilities() As VideoCapabilities
    ''' <summary>
    ''' True while a snapshot is held in PictureBox1 over the live preview; only the snapshot
    ''' handler changes it, and SetText keeps PictureBox1.Visible equal to it.
    ''' </summary>
    Public bfrozen As Boolean
    Private Sub ExitMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitMenuItem.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Set by CaptureMenuItem so the next snapshot is saved and sent whatever AppInfo.SwitchMethod
    ''' is; the snapshot handler clears it.
    ''' </summary>
    Public bCap As Boolean


    Public Sub New()
        On Error GoTo ErrorHandler
        InitializeComponent()
        ' Records the last step reached so the error box shows where New failed; for example, a
        ' failure inside ReadSetup reports 3.
        Dim continue_line As Short = 1

        ' enumerate video devices
        videoDevices = New FilterInfoCollection(FilterCategory.VideoInputDevice)
        continue_line = 2
        ' add all devices to combo
        EnumerateDevices(DevicesCombo)
        continue_line = 3
        ReadSetup()
        continue_line = 4
        ' Falls back to the first camera when the saved index is past the list, for example Driver
        ' 2 with two cameras. Setting SelectedIndex raises DevicesCombo_SelectedIndexChanged,
        ' which opens the camera.
        If DevicesCombo.Items.Count > AppInfo.Driver Then
            continue_line = 5
            DevicesCombo.SelectedIndex = AppInfo.Driver
            continue_line = 6
        Else
            continue_line = 7
            DevicesCombo.SelectedIndex = 0
            continue_line = 8
        End If
        continue_line = 9
        Exit Sub
ErrorHandler:
        MsgBox("Error in New: " & Err.Number & ", " & continue_line & vbNewLine & Err.Description, MsgBoxStyle.Information)
    End Sub

    Private Sub DevicesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DevicesCombo.SelectedIndexChanged
        ' Stops any preview still using the old device before videoDevice is replaced.
        Disconnect()
        Label1.Visible = False
        ' With no cameras the combo holds only the placeholder text, so the count check keeps
        ' videoDevices from being indexed.
        If Not videoDevices.Count = 0 And DevicesCombo.SelectedIndex >= 0 Then
            ' create video device
            videoDevice = New VideoCaptureDevice(videoDevices(DevicesCombo.SelectedIndex).MonikerString)
            ' VideoCapabilities is Nothing when the camera's formats cannot be read; Label1 is
            ' shown instead of filling the combos.
            If videoDevice.VideoCapabilities IsNot Nothing Then ' success
                EnumeratedSupportedFrameSizes(videoDevice, videoResolutionsCombo, snapshotResolutionsCombo)

                ' try to preselect video and snapshot resolutions
                Dim videoIndex As Integer = videoResolutionsCombo.FindStringExact(AppInfo.VideoWidth & " x " & AppInfo.VideoHeight)
                If videoIndex >= 0 Then
                    videoResolutionsCombo.SelectedIndex = videoIndex
                Else
                    videoResolutionsCombo.SelectedIndex = 0
                End If
            Else
                Label1.Visible = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Restarts the preview with the sizes selected in the two resolution combos.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        If videoDevice Is Nothing Then Return
        If videoDevice.IsRunning Then Disconnect()
        Try

            If videoCapabilities IsNot Nothing AndAlso videoCapabilities.Length <> 0 Then
                ' The combo index is also the capability index because both come from the same
                ' deduplicated array.
                videoDevice.DesiredFrameSize = videoCapabilities(videoResolutionsCombo.SelectedIndex).FrameSize
                ' ---- extra code for size to desired area ------------------------------------
                Me.Height = Me.Height - Me.ClientSize.Height + videoDevice.DesiredFrameSize.Height
                Me.Width = Me.Width - Me.ClientSize.Width + videoDevice.DesiredFrameSize.Width

                ' Placing the player at -1 and making it 2 larger pushes its one-pixel border just
                ' outside the client area.
                VideoSourcePlayer.Top = -1
                VideoSourcePlayer.Left = -1
                VideoSourcePlayer.Height = Me.ClientSize.Height + 2
                VideoSourcePlayer.Width = Me.ClientSize.Width + 2


            End If

            If snapshotCapabilities IsNot Nothing AndAlso snapshotCapabilities.Length <> 0 Then
                ' ProvideSnapshots turns on the SnapshotFrame events that freezing and capturing
                ' rely on.
                videoDevice.ProvideSnapshots = True
                videoDevice.DesiredSnapshotSize = snapshotCapabilities(snapshotResolutionsCombo.SelectedIndex).FrameSize
            End If

            VideoSourcePlayer.VideoSource = videoDevice
            VideoSourcePlayer.Start()
        Finally

        End Try
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The host is told the session is closing before the preview is stopped.
        SendMessage(CInt(AppInfo.PluginHWND), CInt(AppInfo.VIDEO32_MessageID), 2, 0)
        Disconnect()
    End Sub

    Private Sub Disconnect()
        ' Returns at once when no source is attached, so it can be called before any preview
        ' started.
        If VideoSourcePlayer.VideoSource Is Nothing Then Exit Sub
        ' stop video source
        VideoSourcePlayer.SignalToStop()
        ' Blocks until the capture thread has ended.
        VideoSourcePlayer.WaitForStop()
        VideoSourcePlayer.VideoSource = Nothing
    End Sub
    Private Sub VideoSourcePlayer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles VideoSourcePlayer.Resize
        Try

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Escape closes the form, F toggles full screen, Space freezes or releases like the menu
        ' items, and Enter captures.
        If e.KeyCode = Keys.Escape Then ExitMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.F Then FullscreenToggle()
        If e.KeyCode = Keys.Space AndAlso videoDevice IsNot Nothing Then videoDevice.SimulateTrigger()
        If e.KeyCode = Keys.Enter Then CaptureMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub FullscreenToggle()
        ' Flips the full-screen flag; Form1_Resize reads it to maximize the window and fit the
        ' player.
        AppInfo.FullScreen = AppInfo.FullScreen Xor -1

        If AppInfo.FullScreen Then
            ' hide main menu
            Me.Menu = Nothing
            Me.TopMost = True
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            ' Mono keeps the fixed dialog's size as the window's maximum size; this lifts it so the
            ' window can be maximized.
            Me.MaximumSize = Screen.FromControl(Me).Bounds.Size
        Else
            Me.TopMost = False
            Me.Menu = Me.MainMenu1
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

        End If

    End Sub

    Private Sub videoResolutionsCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles videoResolutionsCombo.SelectedIndexChanged
        ' Every resolution change restarts the preview at the new size.
        Button1_Click(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Adds camera names in collection order without clearing the combo, or one placeholder line
    ''' when none are found.
    ''' </summary>
    Sub EnumerateDevices(ByVal Devcombo As ComboBox)

        On Error GoTo ErrorHandler
        If videoDevices.Count <> 0 Then
            Dim device As FilterInfo
            For Each device In videoDevices
                Devcombo.Items.Add(device.Name)
            Next

        Else

            Devcombo.Items.Add("No DirectShow devices found")

        End If
        Exit Sub
ErrorHandler:
        MsgBox("Error in EnumerateDevices: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Information)
    End Sub

    ' Enumerating supported frame sizes
    Public Sub EnumeratedSupportedFrameSizes(ByVal videoDevice As VideoCaptureDevice, ByVal ResCombo As ComboBox, ByVal snapCombo As ComboBox)
        ' Enumerating supported frame sizes
        Try
            ' Clearing resets SelectedIndex to -1, so the caller's later selection raises a change
            ' event.
            ResCombo.Items.Clear()
            snapCombo.Items.Clear()

            ' A camera can list a size more than once. Each size is kept once, as in the combos, so
            ' a combo index is also the index of its capability.
            videoCapabilities = videoDevice.VideoCapabilities?.GroupBy(Function(c) c.FrameSize).Select(Function(g) g.First()).ToArray()
            snapshotCapabilities = videoDevice.SnapshotCapabilities?.GroupBy(Function(c) c.FrameSize).Select(Function(g) g.First()).ToArray()

            Dim capability As VideoCapabilities
            Dim formatted As String
            Dim snapcapability As VideoCapabilities
            Dim snapformatted As String

            If videoCapabilities IsNot Nothing Then
                For Each capability In videoCapabilities
                    formatted = String.Format("{0} x {1}", capability.FrameSize.Width, capability.FrameSize.Height)

                    If Not ResCombo.Items.Contains(formatted) Then
                        ResCombo.Items.Add(formatted)
                    End If

                Next
            End If

            If snapshotCapabilities IsNot Nothing Then
                For Each snapcapability In snapshotCapabilities
                    snapformatted = String.Format("{0} x {1}", snapcapability.FrameSize.Width, snapcapability.FrameSize.Height)

                    If Not snapCombo.Items.Contains(snapformatted) Then
                        snapCombo.Items.Add(snapformatted)
                    End If

                Next
            End If

            ' A "Not supported" line keeps index 0 selectable while the array stays empty, so
            ' Button1_Click skips setting sizes.
            If videoCapabilities.Length = 0 Then ResCombo.Items.Add("Not supported")
            If snapshotCapabilities.Length = 0 Then snapCombo.Items.Add("Not supported")


            ' The first snapshot size is always selected; Button1_Click reads this index.
            snapCombo.SelectedIndex = 0

        Catch ex As Exception
            MsgBox("Error in EnumeratedSupportedFrameSizes: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Information)
        Finally
        End Try
    End Sub

    Delegate Sub SetTextCallback([text] As String)
    ''' <summary>
    ''' The text argument is not used; the call is marshalled to the UI thread, and bfrozen alone
    ''' decides whether the held picture and the Release item are shown.
    ''' </summary>
    Private Sub SetText([text] As String)
        If Me.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            Me.Invoke(d, New Object() {text})
        Else
            If bCap Then
            End If
            If bfrozen Then
                FreezeMenuItem.Enabled = False
                ReleaseMenuItem.Enabled = True
                PictureBox1.Visible = True
            Else
                PictureBox1.Visible = False
                FreezeMenuItem.Enabled = True
                ReleaseMenuItem.Enabled = False
            End If

        End If
    End Sub
    Private Sub videoDevice_SnapshotFrame(ByVal sender As Object, ByVal eventArgs As NewFrameEventArgs) Handles videoDevice.SnapshotFrame
        ' The capture thread raises this event. The handler runs again on the UI thread with a copy
        ' of the frame, and the capture thread does not wait for the UI, so Disconnect's wait for
        ' the capture thread always ends.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New NewFrameEventHandler(AddressOf videoDevice_SnapshotFrame), sender, New NewFrameEventArgs(CType(eventArgs.Frame.Clone(), Bitmap)))
            Exit Sub
        End If
        ' A visible picture means a frame is held: this snapshot releases it. With SwitchMethod 0
        ' or a capture, the held image is sent, or the new frame if none was held. Otherwise this
        ' snapshot becomes the held frame.
        If PictureBox1.Visible Or bCap Then 'frozen
            If AppInfo.SwitchMethod = 0 Or bCap Then
                ' When a frame is held, the held image is sent rather than the new one.
                If bfrozen = False Then
                    If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
                    PictureBox1.Image = CType(eventArgs.Frame.Clone(), Image)
                End If
                'Make sure that an image was provided
                If PictureBox1.Image IsNot Nothing Then

                    'Save it to the VIDEO32 image file
                    PictureBox1.Image.Save(AppInfo.VIDEO32_ImageFile, Imaging.ImageFormat.Bmp)
                    'Tell the server that the image file is ready
                    SendMessage(CInt(AppInfo.PluginHWND), CInt(AppInfo.VIDEO32_MessageID), 1, 0)
                End If
            End If
            ' Every path through this branch ends the hold, so SetText hides the picture.
            bfrozen = False
        Else
            If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
            PictureBox1.Image = CType(eventArgs.Frame.Clone(), Image)
            ' The next trigger will go through the branch above and release this frame.
            bfrozen = True
        End If
        ' SetText shows or hides the frozen picture and sets the menu to match.
        SetText(Language.LoadString(5001))
        ' On the UI thread this is the clone made by the BeginInvoke call, which this handler
        ' owns.
        eventArgs.Frame.Dispose()
        ' Cleared after each snapshot, so one capture affects only one frame.
        bCap = False
    End Sub
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler
        Language.LoadResStrings(Me)
        Exit Sub

ErrorHandler:
        MsgBox("Error in Form1_Load: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Information)
    End Sub
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler
        Dim s As Single
        If AppInfo.FullScreen Then
            ' Aspect ratio of the chosen frame; 640 x 480 gives about 1.333.
            s = videoDevice.DesiredFrameSize.Width / videoDevice.DesiredFrameSize.Height
            Me.WindowState = FormWindowState.Maximized
            ' Fits the player inside the screen and centres it; a 1920 x 1080 client with s 1.333
            ' gives a width of 1440 and Left 240.
            If Me.ClientSize.Height * s <= Me.ClientSize.Width Then
                VideoSourcePlayer.Height = Me.ClientSize.Height + 2
                VideoSourcePlayer.Width = Me.ClientSize.Height * s
                VideoSourcePlayer.Top = -1
                VideoSourcePlayer.Left = Me.ClientSize.Width / 2 - VideoSourcePlayer.Width / 2
            Else
                VideoSourcePlayer.Height = Me.ClientSize.Width / s
                VideoSourcePlayer.Width = Me.ClientSize.Width + 2
                VideoSourcePlayer.Top = Me.ClientSize.Height / 2 - VideoSourcePlayer.Height / 2

                VideoSourcePlayer.Left = -1
            End If
        ElseIf videoDevice IsNot Nothing Then
            ' A zero frame size falls back to a 640 x 480 window.
            If videoDevice.DesiredFrameSize.Height = 0 Or videoDevice.DesiredFrameSize.Height = 0 Then
                Me.Height = 480
                Me.Width = 640
            Else

                Me.Height = Me.Height - Me.ClientSize.Height + videoDevice.DesiredFrameSize.Height
                Me.Width = Me.Width - Me.ClientSize.Width + videoDevice.DesiredFrameSize.Width
            End If


            Me.WindowState = FormWindowState.Normal

            VideoSourcePlayer.Top = -1
            VideoSourcePlayer.Left = -1
            VideoSourcePlayer.Height = Me.ClientSize.Height + 2
            VideoSourcePlayer.Width = Me.ClientSize.Width + 2

        End If

        ' Puts the held picture one pixel inside the player so it covers exactly the visible
        ' video; Zoom keeps its aspect ratio.
        PictureBox1.Top = VideoSourcePlayer.Top + 1
        PictureBox1.Left = VideoSourcePlayer.Left + 1
        PictureBox1.Width = VideoSourcePlayer.Width - 2
        PictureBox1.Height = VideoSourcePlayer.Height - 2
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        Exit Sub
ErrorHandler:
        MsgBox("Error in Form1_Resize: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Information)
    End Sub

    Private Sub FreezeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FreezeMenuItem.Click
        If videoDevice Is Nothing Then Return
        ' Triggers only while live, so the snapshot handler holds the next frame.
        If bfrozen = False Then
            videoDevice.SimulateTrigger()
        End If
    End Sub

    Private Sub ReleaseMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReleaseMenuItem.Click
        If videoDevice Is Nothing Then Return
        ' Triggers only while frozen, so the snapshot handler releases the held frame and may send
        ' it.
        If bfrozen Then
            videoDevice.SimulateTrigger()
        End If
    End Sub

    Private Sub CaptureMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CaptureMenuItem.Click
        If videoDevice Is Nothing Then Return
        ' Both branches trigger; bCap makes the handler send the held frame if one exists,
        ' otherwise the new frame.
        bCap = True
        If bfrozen Then
            videoDevice.SimulateTrigger()

        Else
            videoDevice.SimulateTrigger()
        End If
    End Sub

    Private Sub SetupMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetupMenuItem.Click
        Dim setupform As New Setup
        With setupform

            'control form here
            EnumerateDevices(.DevicesCombo)
            If .DevicesCombo.Items.Count > AppInfo.Driver Then
                .DevicesCombo.SelectedIndex = AppInfo.Driver
            Else
                .DevicesCombo.SelectedIndex = 0
            End If

            'Say now to pop the form up so the user can see the settings and change/agree with them
            ' With no camera, or one that can't be read, no resolution is chosen and OK changes
            ' nothing.
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso .videoResolutionsCombo.SelectedIndex >= 0 Then
                ' Indexes this form's videoCapabilities with the dialog's combo position, so the
                ' two must list the sizes in the same order.
                AppInfo.VideoWidth = videoCapabilities(.videoResolutionsCombo.SelectedIndex).FrameSize.Width
                AppInfo.VideoHeight = videoCapabilities(.videoResolutionsCombo.SelectedIndex).FrameSize.Height
                AppInfo.Driver = .DevicesCombo.SelectedIndex


                ' Going through -1 raises the change event even when the camera index is
                ' unchanged, so the camera is reopened at the saved resolution.
                DevicesCombo.SelectedIndex = -1
                DevicesCombo.SelectedIndex = AppInfo.Driver
                SaveSetup()
            End If
        End With
    End Sub
End Class
