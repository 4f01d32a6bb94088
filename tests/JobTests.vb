<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The jobs of Form1, run as the program runs them: Form1 is the default instance that
' My.Application makes its main form, on the stand-in cameras and a registry of the test's own.
Public Class JobTests
    Implements IDisposable

    Const Company As String = "VideoUVC Tests"
    Const SettingsKey As String = "Software\" & Company & "\Plugins\Video Plugin\Settings"
    ' Second lists 800x600 twice, as a camera does for each of its formats.
    Const Cameras As String = "Desk:640x480,320x240:1280x960;Second:800x600,800x600,400x300:800x600;Broken::"
    Private ReadOnly pluginsIni As String = IO.Path.Combine(IO.Path.GetDirectoryName(Application.StartupPath), "plugins.ini")
    Private ReadOnly imageFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "VideoUVC.Tests.bmp")
    Private form As Form1

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with no registry trees for
    ''' the company, no saved picture and the three-camera list. Tests run one at a time because
    ''' they share these, the variable and the default Form1.
    ''' </summary>
    Public Sub New()
        ' plugins.ini moves the registry roots that ReadSetup reads to the test's own company.
        IO.File.WriteAllText(pluginsIni, "[settings]" & vbLf & "HostApp=Host" & vbLf & "company = " & Company & vbLf)
        Registry.LocalMachine.DeleteSubKeyTree("Software\" & Company, False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\" & Company, False)
        ' Saves land in imageFile because the image path is read from the user's settings key.
        SetValue(Registry.CurrentUser, "VIDEO32_ImageFile", imageFile)
        IO.File.Delete(imageFile)
        Environment.SetEnvironmentVariable("STANDIN_CAMERAS", Cameras)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing disposes the default instance, so the next access to My.Forms.Form1 builds a
        ' fresh form that loads the new settings.
        If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Close()
    End Sub

    Private Shared Sub SetValue(ByVal root As RegistryKey, ByVal name As String, ByVal value As Object, Optional ByVal key As String = SettingsKey)
        Using k As RegistryKey = root.CreateSubKey(key)
            k.SetValue(name, value)
        End Using
    End Sub

    Private Function Open() As Form1
        form = Global.VideoUVC.My.MyProject.Forms.Form1
        form.Show()
        ' Open returns once the form has no video source, as with no camera or one that failed, or
        ' once its device runs. OrElse keeps videoDevice from being read when there is no source.
        WaitFor(Function() form.VideoSourcePlayer.VideoSource Is Nothing OrElse form.videoDevice.IsRunning)
        Return form
    End Function

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        ' Polls every 10 ms for up to 10 seconds and pumps messages so work handed to the UI gets
        ' done. The last check fails the test on timeout.
        Dim limit As Date = Date.Now.AddSeconds(10)
        Do Until condition() OrElse Date.Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(condition())
    End Sub

    ' A key goes through the form's KeyUp event, as a key press does.
    Private Shared Sub PressKey(ByVal f As Form1, ByVal key As Keys)
        ' OnKeyUp is protected, hence reflection. The call dispatches to any override and raises
        ' KeyUp, and DoEvents then pumps the pending messages.
        GetType(Form).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New KeyEventArgs(key)})
        Application.DoEvents()
    End Sub

    ' Freezes by the menu and gives the frozen picture's first pixel, once the live frames have moved on.
    Private Shared Function Freeze(ByVal f As Form1) As Color
        f.FreezeMenuItem.PerformClick()
        WaitFor(Function() f.PictureBox1.Visible)
        Dim frozen As Color = CType(f.PictureBox1.Image, Bitmap).GetPixel(0, 0)
        ' At 40 ms a frame, 200 ms lets about five frames pass, so the live red has moved some 25
        ' steps from the frozen one.
        Threading.Thread.Sleep(200)
        Return frozen
    End Function

    ' Opens Setup by its menu and answers the dialog, and the messages that follow it.
    Private Shared Sub UseSetup(ByVal f As Form1, ByVal answer As Action(Of Setup))
        ' Ticks come only while messages are pumped on this thread, and the timer stops once
        ' PerformClick returns, so the dialog is answered while the click is still running.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' Message boxes are found by their form's type name. ToList copies the list first
                ' because closing a form changes OpenForms.
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) TypeName(x) = "MessageBoxForm").ToList()
                    box.Close()
                Next
                For Each dialog As Setup In Application.OpenForms.OfType(Of Setup)().Where(Function(x) x.Visible).ToList()
                    answer(dialog)
                Next
            End Sub
        timer.Start()
        f.SetupMenuItem.PerformClick()
        timer.Stop()
    End Sub

    Private Sub AssertSavedPicture(ByVal frozen As Color)
        Using saved As New Bitmap(imageFile)
            ' A match means the file holds the frozen frame and not a later live one, whose red
            ' has moved on.
            Assert.Equal(frozen.ToArgb(), saved.GetPixel(0, 0).ToArgb())
        End Using
    End Sub

    ' A saved camera or size that is not there falls back to the first.
    <Theory, InlineData(1, 400, 300, "Second", 400, 300), InlineData(5, 123, 45, "Desk", 640, 480)>
    Public Sub StartShowsTheSavedCameraAtItsSavedSize(ByVal driver As Integer, ByVal width As Integer, ByVal height As Integer, ByVal camera As String, ByVal shownWidth As Integer, ByVal shownHeight As Integer)
        SetValue(Registry.LocalMachine, "Driver", driver)
        SetValue(Registry.CurrentUser, driver & "_VideoWidth", width)
        SetValue(Registry.CurrentUser, driver & "_VideoHeight", height)
        Dim f As Form1 = Open()
        Dim frameSize As Size
        AddHandler f.videoDevice.NewFrame, Sub(s, e) frameSize = e.Frame.Size
        WaitFor(Function() frameSize = New Size(shownWidth, shownHeight))
        Assert.Equal(camera, f.DevicesCombo.Text)
        Assert.Equal(frameSize, f.ClientSize)
    End Sub

    <Fact>
    Public Sub TextsComeFromTheLanguageFileWithEnglishAsFallback()
        ' Lines starting with ; or # are skipped, so 5001 ends up as Test title. An ID the file
        ' lacks, such as the Setup item's, gives an empty text, not English.
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "Video Plugin_Test.lan"), "; 5028 comment" & vbLf & "#5001 comment" & vbLf & "5001 Test title" & vbLf & "5025 Test freeze" & vbLf)
        SetValue(Registry.LocalMachine, "Language", "Test", "Software\" & Company & "\Host\Preferrences")
        Dim f As Form1 = Open()
        Assert.Equal("Test title", f.Text)
        Assert.Equal("Test freeze", f.FreezeMenuItem.Text)
        Assert.Equal("", f.SetupMenuItem.Text)
        f.Close()

        SetValue(Registry.LocalMachine, "Language", "Missing", "Software\" & Company & "\Host\Preferrences")
        f = Open()
        Assert.Equal("Video frame grabber", f.Text)
        Assert.Equal("Setup", f.SetupMenuItem.Text)

        ' Without plugins.ini the default company and host stand.
        IO.File.Delete(pluginsIni)
        ReadSetup()
        Assert.NotEqual(Company, AppInfo.CompanyNameReg)
        Assert.NotEqual("", AppInfo.HostAppName)
    End Sub

    <Theory, InlineData(0), InlineData(1)>
    Public Sub FreezeThenReleaseSavesTheFrozenPictureOnlyWithSwitchMethod0(ByVal switchMethod As Integer)
        SetValue(Registry.LocalMachine, "SwitchMethod", switchMethod)
        Dim f As Form1 = Open()
        Dim frozen As Color = Freeze(f)
        Assert.False(f.FreezeMenuItem.Enabled)
        Assert.True(f.ReleaseMenuItem.Enabled)

        PressKey(f, Keys.Space)
        WaitFor(Function() Not f.PictureBox1.Visible)
        Assert.True(f.FreezeMenuItem.Enabled)
        Assert.False(f.ReleaseMenuItem.Enabled)
        ' imageFile was deleted in the constructor, so its existence shows that this release
        ' saved, which only switch method 0 does.
        Assert.Equal(switchMethod = 0, IO.File.Exists(imageFile))
        If switchMethod = 0 Then AssertSavedPicture(frozen)
    End Sub

    <Fact>
    Public Sub CaptureSavesTheSnapshotAsBmp()
        Dim f As Form1 = Open()
        PressKey(f, Keys.Enter)
        WaitFor(Function() Not f.bCap)
        Using saved As New Bitmap(imageFile)
            ' 1280 x 960 is Desk's snapshot size, not its 640 x 480 video size, so the file comes
            ' from the snapshot.
            Assert.Equal(New Size(1280, 960), saved.Size)
            Assert.Equal(Imaging.ImageFormat.Bmp, saved.RawFormat)
        End Using
        Assert.False(f.PictureBox1.Visible)

        ' A capture while frozen saves the frozen picture and releases it.
        Dim frozen As Color = Freeze(f)
        f.CaptureMenuItem.PerformClick()
        WaitFor(Function() Not f.PictureBox1.Visible)
        AssertSavedPicture(frozen)
    End Sub

    <Fact>
    Public Sub FullScreenScalesTheVideoAndReturnsToTheFrameSize()
        Dim f As Form1 = Open()
        PressKey(f, Keys.F)
        WaitFor(Function() f.WindowState = FormWindowState.Maximized)
        Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
        Assert.True(f.TopMost)
        Assert.Null(f.Menu)
        WaitFor(Function() f.ClientSize = Screen.PrimaryScreen.Bounds.Size)
        Dim player As Control = f.VideoSourcePlayer
        ' Precision 1 compares to one decimal place: 640/480 rounds to 1.3, so the player keeps
        ' the video's 4:3 shape while the client area takes the whole screen.
        Assert.Equal(640 / 480, player.Width / player.Height, 1)
        Assert.True(f.ClientRectangle.Contains(Rectangle.Inflate(player.Bounds, -1, -1)))

        PressKey(f, Keys.F)
        WaitFor(Function() f.WindowState = FormWindowState.Normal)
        Assert.Equal(FormBorderStyle.FixedDialog, f.FormBorderStyle)
        Assert.Same(f.MainMenu1, f.Menu)
        Assert.Equal(New Size(640, 480), f.ClientSize)
    End Sub

    ' Where the machine-wide key can't be written, as for a user without rights, the user's size
    ' is stored all the same.
    <Theory, InlineData(True, True), InlineData(False, True), InlineData(True, False)>
    Public Sub SetupStoresTheChosenCameraAndSizeOnlyOnOk(ByVal ok As Boolean, ByVal machineKeyWritable As Boolean)
        If Not machineKeyWritable Then
            ' Mono keeps a key as a folder: with a file in its place the key can't be opened or made.
            Dim key As String = "/etc/mono/registry/LocalMachine/" & SettingsKey.ToLower().Replace("\", "/")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(key))
            IO.File.WriteAllText(key, "")
        End If
        Dim f As Form1 = Open()
        UseSetup(f,
            Sub(dialog)
                Assert.Equal("Desk", dialog.DevicesCombo.Text)
                dialog.DevicesCombo.SelectedIndex = 1
                ' Second lists 800 x 600 twice, yet the list shows it once, in order of first
                ' appearance.
                Assert.Equal({"800 x 600", "400 x 300"}, dialog.videoResolutionsCombo.Items.Cast(Of String)())
                dialog.videoResolutionsCombo.SelectedIndex = 1
                If ok Then dialog.OK_Button.PerformClick() Else dialog.Cancel_Button.PerformClick()
            End Sub)
        WaitFor(Function() f.videoDevice.IsRunning)

        ' Cancel writes nothing and the constructor cleared the keys, so an absent value counts as
        ' 0. When the machine key can't be written, Driver is lost, but the user's width is still
        ' 400.
        Assert.Equal(If(ok And machineKeyWritable, 1, 0), Val(Registry.GetValue("HKEY_LOCAL_MACHINE\" & SettingsKey, "Driver", Nothing)))
        Assert.Equal(If(ok, 400, 0), Val(Registry.GetValue("HKEY_CURRENT_USER\" & SettingsKey, "1_VideoWidth", Nothing)))
        Assert.Equal(If(ok, 1, 0), f.DevicesCombo.SelectedIndex)
        Assert.Equal(If(ok, New Size(400, 300), New Size(640, 480)), f.videoDevice.DesiredFrameSize)
        Assert.Equal(f.videoDevice.DesiredFrameSize, f.ClientSize)
    End Sub

    <Fact>
    Public Sub EscapeEndsTheSessionAndStopsTheVideo()
        Dim f As Form1 = Open()
        Dim device As AForge.Video.DirectShow.VideoCaptureDevice = f.videoDevice
        ' Esc comes before the UI has handled a capture's snapshot.
        f.CaptureMenuItem.PerformClick()
        Threading.Thread.Sleep(200)
        PressKey(f, Keys.Escape)
        ' Both are checked at once with no WaitFor, so Escape has closed the form and ended the
        ' capture thread before PressKey returns.
        Assert.True(f.IsDisposed)
        Assert.False(device.IsRunning)
    End Sub

    <Fact>
    Public Sub NoCameraOrAnUnreadableOneStartsNothing()
        Environment.SetEnvironmentVariable("STANDIN_CAMERAS", ";")
        Dim f As Form1 = Open()
        Assert.Equal("No DirectShow devices found", f.DevicesCombo.Text)
        Assert.Null(f.videoDevice)
        ' None of these may throw with no camera, and the label stays hidden.
        PressKey(f, Keys.Space)
        PressKey(f, Keys.Enter)
        f.FreezeMenuItem.PerformClick()
        UseSetup(f, Sub(dialog) dialog.OK_Button.PerformClick())
        Assert.False(f.Label1.Visible)
        f.Close()

        Environment.SetEnvironmentVariable("STANDIN_CAMERAS", Cameras)
        ' Driver 2 is Broken, which has no video sizes and so no VideoCapabilities. That gives the
        ' failure message, no source and a device that never starts.
        SetValue(Registry.LocalMachine, "Driver", 2)
        f = Open()
        Assert.True(f.Label1.Visible)
        Assert.Equal("Failed to open driver", f.Label1.Text)
        Assert.Null(f.VideoSourcePlayer.VideoSource)
        Assert.False(f.videoDevice.IsRunning)
    End Sub
End Class
