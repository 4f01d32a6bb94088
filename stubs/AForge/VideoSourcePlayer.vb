' Stand-in for AForge.Controls.VideoSourcePlayer (AForge.NET): a control that runs a video source
' and paints its latest frame scaled to the control's client area.
Imports AForge.Video

Namespace AForge.Controls

    Public Class VideoSourcePlayer
        Inherits Control

        Private source As IVideoSource
        Private currentFrame As Bitmap
        Private ReadOnly frameLock As New Object

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public Property VideoSource As IVideoSource
            Get
                Return source
            End Get
            Set(value As IVideoSource)
                If source IsNot Nothing Then RemoveHandler source.NewFrame, AddressOf source_NewFrame
                source = value
                If source IsNot Nothing Then AddHandler source.NewFrame, AddressOf source_NewFrame
                SyncLock frameLock
                    If currentFrame IsNot Nothing Then currentFrame.Dispose()
                    currentFrame = Nothing
                End SyncLock
                Invalidate()
            End Set
        End Property

        Public Sub Start()
            If source IsNot Nothing Then source.Start()
        End Sub

        Public Sub SignalToStop()
            If source IsNot Nothing Then source.SignalToStop()
        End Sub

        Public Sub WaitForStop()
            If source IsNot Nothing Then source.WaitForStop()
        End Sub

        Private Sub source_NewFrame(ByVal sender As Object, ByVal eventArgs As NewFrameEventArgs)
            SyncLock frameLock
                If currentFrame IsNot Nothing Then currentFrame.Dispose()
                currentFrame = CType(eventArgs.Frame.Clone(), Bitmap)
            End SyncLock
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            SyncLock frameLock
                ' The frame is stretched over the whole client area with no border, while AForge's
                ' player draws a border around it.
                If currentFrame IsNot Nothing Then e.Graphics.DrawImage(currentFrame, ClientRectangle)
            End SyncLock
            MyBase.OnPaint(e)
        End Sub
    End Class

End Namespace
