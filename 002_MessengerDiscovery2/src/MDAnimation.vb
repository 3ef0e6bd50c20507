''' <summary>
''' Draws one frame of a horizontal PNG strip of equal-width frames onto a form, cycling through
''' them on a timer.
''' </summary>
Public Class MDAnimation
    'Source image path
    Private szFilePath As String

    'Parent form which is going to have image drawn
    WithEvents fParent As Form

    'Position on parent form
    Public X As Integer
    Public Y As Integer


    'Width and height of image
    Private _Width As Integer
    Private _Height As Integer

    'Current frame, number of frames and visibility
    Private CurrentFrame As Integer, _Frames As Integer
    Private _Visible As Boolean = False

    'Container for image
    Private Image As Image

    'Timer to trigger redraw
    WithEvents RedrawTimer As Timer

    'Construtor; specify what form to be drawn on, where to get the image and how many frames, and the refresh rate.
    Sub New(ByVal Parent As Form, ByVal ResourcePath As String, ByVal ResourceName As String, ByVal Frames As Integer, ByVal FPS As Integer)
        fParent = Parent
        szFilePath = MDMain.DataPath & "/" & ResourcePath & "/" & ResourceName & ".png"
        RedrawTimer = New Timer
        ' FPS must be above zero; 25 gives 40 ms, while 0 makes CInt throw an OverflowException.
        RedrawTimer.Interval = CInt(1000 / FPS)
        ' Without the file, Image stays Nothing and Paint draws nothing.
        If Not IO.File.Exists(szFilePath) Then Exit Sub
        Image = Drawing.Image.FromFile(szFilePath)
        _Frames = Frames
        ' A 640-pixel strip with 8 frames gives 80-pixel frames.
        _Width = CInt(Image.Width / Frames)
        _Height = Image.Height
    End Sub

    'Visibility property
    Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            ' Only a real change restarts from frame 0 and repaints.
            If Not value = _Visible Then
                _Visible = value
                CurrentFrame = 0
                fParent.Invalidate()
                If value Then RedrawTimer.Start()
                If Not value Then RedrawTimer.Stop() : fParent.Invalidate()
            End If
        End Set
    End Property

    'Read only Width and height
    ReadOnly Property Width As Integer
        Get
            Return _Width
        End Get
    End Property
    ReadOnly Property Height As Integer
        Get
            Return _Height
        End Get
    End Property

    Private Sub fParent_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles fParent.Paint
        If Not _Visible Then Exit Sub
        If Image Is Nothing Then Exit Sub
        With e.Graphics
            ' Frame 3 of 80-pixel frames is read from X = 240.
            Dim SourceRect As New Rectangle(Width * CurrentFrame, 0, Width, Height)
            Dim DestRect As New Rectangle(X, Y, Width, Height)
            .DrawImage(Image, DestRect, SourceRect, GraphicsUnit.Pixel)
        End With
    End Sub

    Private Sub RedrawTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RedrawTimer.Tick
        CurrentFrame += 1
        ' Wraps after the last frame back to frame 0.
        If CurrentFrame > _Frames - 1 Then CurrentFrame = 0
        fParent.Invalidate()
    End Sub
End Class
