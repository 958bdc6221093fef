' Stand-in for the WebCam_Capture webcam component (WebCam_Capture.dll), which this machine does
' not have. There is no camera here: each frame is a generated picture, a moving disc on a
' coloured background, so that successive frames differ.

Imports System.Drawing

''' <summary>
''' Carries one captured frame. The receiver owns the image.
''' </summary>
Public Class ImageCapturedEventArgs
    Inherits EventArgs

    Private mImage As Image

    Public Sub New(ByVal Image As Image)
        mImage = Image
    End Sub

    Public ReadOnly Property Image() As Image
        Get
            Return mImage
        End Get
    End Property

End Class

''' <summary>
''' A web camera that, once started, raises ImageCaptured with a new frame every FrameInterval
''' milliseconds until stopped. Start delivers the first frame at once. The frames come from a
''' Windows Forms timer, so ImageCaptured runs on the thread that called Start (the UI thread).
''' </summary>
Public Class WebCamCapture

    Private Const FRAME_WIDTH As Integer = 320
    Private Const FRAME_HEIGHT As Integer = 240
    Private Const DISC_SIZE As Integer = 60

    Public Event ImageCaptured(ByVal sender As Object, ByVal e As ImageCapturedEventArgs)

    Private WithEvents mTimer As New System.Windows.Forms.Timer()
    Private mFrameNumber As Integer = 0

    Public Sub New()
        mTimer.Interval = 200
    End Sub

    ''' <summary>
    ''' Milliseconds between frames.
    ''' </summary>
    Public Property FrameInterval() As Integer
        Get
            Return mTimer.Interval
        End Get
        Set(ByVal value As Integer)
            mTimer.Interval = value
        End Set
    End Property

    Public Sub Start()
        If Not mTimer.Enabled Then
            mTimer.Start()
            CaptureFrame()
        End If
    End Sub

    Public Sub [Stop]()
        mTimer.Stop()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        CaptureFrame()
    End Sub

    ''' <summary>
    ''' Draws the next frame: the disc moves across the picture and the background shade changes,
    ''' one step per frame.
    ''' </summary>
    Private Sub CaptureFrame()
        Dim Frame As New Bitmap(FRAME_WIDTH, FRAME_HEIGHT)
        Dim Shade As Integer = (mFrameNumber * 4) Mod 128

        Using g As Graphics = Graphics.FromImage(Frame)
            g.Clear(Color.FromArgb(64, 64 + Shade, 128))
            g.FillEllipse(Brushes.Orange, (mFrameNumber * 8) Mod (FRAME_WIDTH - DISC_SIZE), (FRAME_HEIGHT - DISC_SIZE) \ 2, DISC_SIZE, DISC_SIZE)
        End Using

        mFrameNumber += 1
        RaiseEvent ImageCaptured(Me, New ImageCapturedEventArgs(Frame))
    End Sub

End Class
