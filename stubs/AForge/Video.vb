' Stand-in for AForge.Video (AForge.NET), which no registry here serves: the video source
' interface and the frame event that VideoSourcePlayer and Form1 use.
Namespace AForge.Video

    Public Delegate Sub NewFrameEventHandler(ByVal sender As Object, ByVal eventArgs As NewFrameEventArgs)

    Public Class NewFrameEventArgs
        Inherits EventArgs
        Public ReadOnly Property Frame As Bitmap

        Public Sub New(ByVal frame As Bitmap)
            Me.Frame = frame
        End Sub
    End Class

    Public Interface IVideoSource
        Event NewFrame As NewFrameEventHandler
        ReadOnly Property IsRunning As Boolean
        Sub Start()
        Sub SignalToStop()
        Sub WaitForStop()
    End Interface

End Namespace
