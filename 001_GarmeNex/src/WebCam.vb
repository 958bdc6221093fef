Imports WebCam_Capture

''' <summary>
''' The web camera behind the photo box: once started, each frame the camera captures is shown in
''' the PictureBox given to InitializeWebCam, so that the box's Image is always the latest frame.
''' Stop freezes the box on the last frame, which is what gets saved as a photo.
''' </summary>
Public Class WebCam

    Private Const FRAME_INTERVAL_MS As Integer = 200

    Private WithEvents mCapture As WebCamCapture
    Private mImageControl As PictureBox
    Private mLastFrame As Image

    Public Sub InitializeWebCam(ByRef ImageControl As PictureBox)
        mImageControl = ImageControl
        mCapture = New WebCamCapture()
        mCapture.FrameInterval = FRAME_INTERVAL_MS
    End Sub

    Public Sub Start()
        mCapture.Start()
    End Sub

    Public Sub [Stop]()
        mCapture.Stop()
    End Sub

    ''' <summary>
    ''' Shows the new frame and disposes the camera's previous frame. Only the camera's own frames
    ''' are disposed; a stored photo shown in the box meanwhile is left to the box.
    ''' </summary>
    Private Sub mCapture_ImageCaptured(ByVal sender As Object, ByVal e As ImageCapturedEventArgs) Handles mCapture.ImageCaptured
        Dim Previous As Image = mLastFrame

        mLastFrame = e.Image
        mImageControl.Image = mLastFrame

        If Previous IsNot Nothing Then
            Previous.Dispose()
        End If
    End Sub

End Class
