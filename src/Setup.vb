Imports AForge.Video.DirectShow

Friend Class Setup

    Private Sub DevicesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DevicesCombo.SelectedIndexChanged
        ' Opens the chosen camera as Form1 does. Form1's EnumeratedSupportedFrameSizes also sets the
        ' videoCapabilities that Form1 indexes with videoResolutionsCombo when OK is pressed.
        If Not Form1.videoDevices.Count = 0 And DevicesCombo.SelectedIndex >= 0 Then
            Dim device As New VideoCaptureDevice(Form1.videoDevices(DevicesCombo.SelectedIndex).MonikerString)
            ' A camera whose sizes can't be read leaves both lists as they were.
            If device.VideoCapabilities IsNot Nothing Then
                Form1.EnumeratedSupportedFrameSizes(device, videoResolutionsCombo, snapshotResolutionsCombo)
                ' The saved size is looked up in the list's "W x H" form, and FindStringExact
                ' gives -1 when it is absent, so Math.Max falls back to the first size: a saved
                ' 123 x 45 selects index 0.
                Dim videoIndex As Integer = videoResolutionsCombo.FindStringExact(AppInfo.VideoWidth & " x " & AppInfo.VideoHeight)
                videoResolutionsCombo.SelectedIndex = Math.Max(videoIndex, 0)
            End If
        End If
    End Sub

    Private Sub Setup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any error while loading the texts only shows a message with its number and description,
        ' and the dialog still opens.
        On Error GoTo ErrorHandler
        Language.LoadResStrings(Me)
        Exit Sub

ErrorHandler:
        MsgBox("Error in Setup_Load: " & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Information)
    End Sub
End Class
