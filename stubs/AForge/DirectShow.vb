' Stand-in for AForge.Video.DirectShow (AForge.NET) and the cameras behind it: this machine has
' no DirectShow and no camera. The cameras come from STANDIN_CAMERAS, "Name:video sizes:snapshot
' sizes" separated by ";", sizes like 640x480 separated by ",". Unset: one "Stand-in camera".
Namespace AForge.Video.DirectShow

    Public Enum FilterCategory
        VideoInputDevice
    End Enum

    Public Class FilterInfo
        Public ReadOnly Property Name As String
        ' The moniker is the camera's whole description, which VideoCaptureDevice reads back.
        Public ReadOnly Property MonikerString As String

        Public Sub New(ByVal monikerString As String)
            Me.MonikerString = monikerString
            Name = monikerString.Split(":"c)(0)
        End Sub
    End Class

    Public Class FilterInfoCollection
        Inherits ObjectModel.ReadOnlyCollection(Of FilterInfo)

        Public Sub New(ByVal category As FilterCategory)
            MyBase.New(New Collections.Generic.List(Of FilterInfo))
            ' The category is ignored here, while AForge lists the machine's DirectShow devices of
            ' that category.
            Dim cameras As String = If(Environment.GetEnvironmentVariable("STANDIN_CAMERAS"), "Stand-in camera:640x480,320x240:640x480")
            For Each camera As String In cameras.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                Items.Add(New FilterInfo(camera))
            Next
        End Sub
    End Class

    Public Class VideoCapabilities
        Public ReadOnly Property FrameSize As Size

        Public Sub New(ByVal frameSize As Size)
            Me.FrameSize = frameSize
        End Sub

        Friend Shared Function Parse(ByVal sizes As String) As VideoCapabilities()
            Dim list As New Collections.Generic.List(Of VideoCapabilities)
            For Each size As String In sizes.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim wh() As String = size.Split("x"c)
                list.Add(New VideoCapabilities(New Size(CInt(wh(0)), CInt(wh(1)))))
            Next
            Return list.ToArray()
        End Function
    End Class

    Public Class VideoCaptureDevice
        Implements IVideoSource

        Public Event NewFrame As NewFrameEventHandler Implements IVideoSource.NewFrame
        Public Event SnapshotFrame As NewFrameEventHandler

        Private ReadOnly name As String
        Private thread As Thread
        Private stopEvent As New ManualResetEvent(False)
        Private triggered As Boolean

        ' Nothing when the camera's capabilities can't be read, as for a camera with no video sizes.
        Public ReadOnly Property VideoCapabilities As VideoCapabilities()
        Public ReadOnly Property SnapshotCapabilities As VideoCapabilities()
        Public Property DesiredFrameSize As Size
        Public Property DesiredSnapshotSize As Size
        Public Property ProvideSnapshots As Boolean

        Public Sub New(ByVal deviceMoniker As String)
            Dim parts() As String = (deviceMoniker & "::").Split(":"c)
            name = parts(0)
            VideoCapabilities = DirectShow.VideoCapabilities.Parse(parts(1))
            If VideoCapabilities.Length = 0 Then VideoCapabilities = Nothing
            SnapshotCapabilities = DirectShow.VideoCapabilities.Parse(parts(2))
        End Sub

        Public ReadOnly Property IsRunning As Boolean Implements IVideoSource.IsRunning
            Get
                Return thread IsNot Nothing AndAlso thread.IsAlive
            End Get
        End Property

        Public Sub Start() Implements IVideoSource.Start
            If IsRunning Then Return
            stopEvent.Reset()
            thread = New Thread(AddressOf WorkerThread) With {.IsBackground = True, .Name = name}
            thread.Start()
        End Sub

        Public Sub SignalToStop() Implements IVideoSource.SignalToStop
            stopEvent.Set()
        End Sub

        Public Sub WaitForStop() Implements IVideoSource.WaitForStop
            If thread IsNot Nothing Then thread.Join()
        End Sub

        ' Asks for one snapshot: the capture thread raises SnapshotFrame with its next frame.
        Public Sub SimulateTrigger()
            triggered = True
        End Sub

        Private Sub WorkerThread()
            Dim frameNumber As Integer = 0
            ' Frames come every 40 ms until SignalToStop, about 25 a second, rather than at a
            ' camera's own rate.
            Do
                frameNumber += 1
                Dim size As Size = DesiredFrameSize
                If size.IsEmpty Then size = If(VideoCapabilities Is Nothing, New Size(640, 480), VideoCapabilities(0).FrameSize)
                Raise(NewFrameEvent, size, frameNumber)
                If triggered Then
                    triggered = False
                    If ProvideSnapshots Then Raise(SnapshotFrameEvent, DesiredSnapshotSize, frameNumber)
                End If
            Loop Until stopEvent.WaitOne(40)
        End Sub

        ' Draws a frame that shows the camera's name and the frame number, and hands it on.
        Private Sub Raise(ByVal handler As NewFrameEventHandler, ByVal size As Size, ByVal frameNumber As Integer)
            If handler Is Nothing Then Return
            Using frame As New Bitmap(size.Width, size.Height), g As Graphics = Graphics.FromImage(frame)
                ' Unlike a camera's picture, the background's red steps by 5 each frame and wraps
                ' at 256 (frame 52 gives 4), so the corner pixel tells frames apart.
                g.Clear(Color.FromArgb(frameNumber * 5 Mod 256, 64, 128))
                g.DrawString(name & " #" & frameNumber, SystemFonts.DefaultFont, Brushes.White, 10, 10)
                handler(Me, New NewFrameEventArgs(frame))
            End Using
        End Sub
    End Class

End Namespace
