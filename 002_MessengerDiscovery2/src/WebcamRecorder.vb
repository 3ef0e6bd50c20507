' Captures a rectangle the user chooses on another window into an AVI file. The constructor copies
' the target window's client area into the preview box. Dragging on the preview sets SelectArea,
' and the paint handler outlines it. The record button starts a background thread that copies the
' selected region from the window's device context, sleeping 100 ms between captures. The first
' frame creates the video stream, and later frames are appended unless Paused, until StopRecording
' or a failure sets blStop. Begun runs on the UI thread and either closes the form with a codec
' error or swaps to the recording form.
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class WebcamRecorder
    'Record specific region
#Region "Region Declarations"
    ''' <summary>
    ''' Takes IntPtr device contexts, matching the handles passed by both capture methods.
    ''' </summary>
    <DllImport("GDI32.DLL", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    End Function
    Private Declare Function BitBlt Lib "GDI32" (
    ByVal hDestDC As Integer,
    ByVal X As Integer,
    ByVal Y As Integer,
    ByVal nWidth As Integer,
    ByVal nHeight As Integer,
    ByVal hSrcDC As Integer,
    ByVal XSrc As Integer,
    ByVal YSrc As Integer,
    ByVal dwRop As Long) As Integer
    Private Declare Function GetDC Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Declare Function PrintWindow Lib "user32" (ByVal hWnd As Long, ByVal hdcBlt As Long, ByVal nFlags As Long) As Long
    Private Declare Function ReleaseDC Lib "user32" (ByVal hWnd As Integer, ByVal hDC As Integer) As Integer
    <DllImport("user32.dll", EntryPoint:="GetClientRect", CharSet:=CharSet.Auto)> _
    Private Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef lpRECT As Avi.RECT) As Integer
    End Function
    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Int32

    ''' <summary>
    ''' Passed as the insert-after argument of SetWindowPos to raise the target window above other
    ''' windows or to drop it back.
    ''' </summary>
    Private Const HWND_TOPMOST As Short = -1
    Private Const HWND_NOTOPMOST As Short = -2
    Private Const SWP_NOMOVE As Integer = 2
    Private Const SWP_NOSIZE As Integer = 1
#End Region

    Private hWnd As Long
    Private Email As String

    'Selection
    Private Structure Shape
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure
    ''' <summary>
    ''' Selection in preview coordinates, which match the target's client coordinates because the
    ''' preview is copied from the client origin at the same width.
    ''' </summary>
    Private SelectArea As New Shape

    ''' <summary>
    ''' Set by capture or stream-creation failures and read by Begun to choose between the error and
    ''' the recording form.
    ''' </summary>
    Private blFailed As Boolean
    Private xstart As Long
    Private ystart As Long

    ''' <summary>
    ''' Written by StopRecording and by a failed capture, and read by the recording loop to end it.
    ''' </summary>
    Private blStop As Boolean
    ''' <summary>
    ''' While True, frames are still captured but not appended, so paused time is left out of the
    ''' video.
    ''' </summary>
    Public Paused As Boolean = False

    'Recording stuff
    Private tRecordingThread As Thread
    Private RecordhWND As IntPtr
    Public strPath As String

    Public Event RecordingStopped()

    Public Sub New(ByVal _hWnd As Long, ByVal _Email As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        hWnd = _hWnd
        ' Brings the target forward so its pixels are on screen when its device context is copied
        ' below.
        Native.SetForegroundWindow(CType(hWnd, IntPtr))
        Email = _Email
        Me.Icon = My.Resources.MainIcon
        Dim rcClient As New Avi.RECT
        Dim wdc As IntPtr
        wdc = GetDC(hWnd)
        GetClientRect(_hWnd, rcClient)
        pbPreview.Width = rcClient.right - rcClient.left
        pbPreview.Height = 400
        pbPreview.Left = 0
        ' For a 640-pixel-wide client area, the form's client size becomes 640 by 400 plus the
        ' preview's top, the button height and a 12-pixel margin; the button is then placed 6
        ' pixels in from the bottom-right corner.
        Me.ClientSize = New Size(pbPreview.Width, pbPreview.Height + pbPreview.Top + btnRecord.Height + 12)
        btnRecord.Left = Me.ClientSize.Width - btnRecord.Width - 6
        btnRecord.Top = Me.ClientSize.Height - btnRecord.Height - 6
        BitBltToPictureBox(pbPreview, 0, 0, pbPreview.Width, pbPreview.Height, wdc, 0, 0)
        ReleaseDC(hWnd, wdc)
        lblTitle.Text = Language.WebcamRecorder("Title", lblTitle.Text)
        Me.Text = lblTitle.Text
        lblSelect.Text = Language.WebcamRecorder("lblSelect", lblSelect.Text)
        btnRecord.Text = Language.WebcamRecorder("btnRecord", btnRecord.Text)
    End Sub
    ''' <summary>
    ''' Reached through the Shown event after a constructor failure, or through Invoke from the
    ''' recording thread, so it always runs on the UI thread.
    ''' </summary>
    Public Sub Begun()
        If blFailed = True Then
            Me.Close()
            Language.ShowError("CodecNotEncode", "The codec you have chosen does not support encoding.")
        Else
            Dim f As New WebcamRecorderRecording(Me)
            f.Show()
            Me.Hide()
        End If
    End Sub
#Region "Get the image"
    ''' <summary>
    ''' Copies dW by dH pixels from HDC1 into a new bitmap using SRCCOPY. It disposes the box's old
    ''' image and stores a clone so the working bitmap can be freed.
    ''' </summary>
    Private Sub BitBltToPictureBox(ByRef Destino As PictureBox, ByVal dX As Integer, ByVal dY As Integer, ByVal dW As Integer, ByVal dH As Integer, ByVal HDC1 As IntPtr, ByVal sX As Integer, ByVal sY As Integer)
        Try
            Dim hdc As IntPtr
            Dim g As System.Drawing.Graphics = Destino.CreateGraphics
            Dim b As Bitmap = New Bitmap(dW, dH, g)
            Dim bitmapGraphics As Graphics = System.Drawing.Graphics.FromImage(b)
            hdc = bitmapGraphics.GetHdc
            BitBlt(hdc, dX, dY, dW, dH, HDC1, sX, sY, &HCC0020)
            If Destino.Image IsNot Nothing Then Destino.Image.Dispose()
            Destino.Image = b.Clone
            bitmapGraphics.ReleaseHdc(hdc)
            g.Dispose()
            bitmapGraphics.Dispose()
            b.Dispose()
        Catch ex As Exception
            ' This runs in the constructor, before the form has a handle, so the failure is
            ' reported once the form is shown.
            blFailed = True
            AddHandler Me.Shown, AddressOf Begun
        End Try
    End Sub

    'Records an image from a DC of a specific window 
    Public Function WindowImage(ByVal Width As Integer,
    ByVal Height As Integer,
    ByVal sX As Integer,
    ByVal sY As Integer,
    ByVal WindowDC As IntPtr) As Bitmap
        ' Runs on the recording thread; the caller owns and disposes the returned clone.
        Try
            Dim hdc As IntPtr
            Dim g As Graphics = Me.CreateGraphics
            Dim b As Bitmap = New Bitmap(Width, Height, g)
            Dim f As Graphics = Graphics.FromImage(b)
            hdc = f.GetHdc

            BitBlt(hdc, 0, 0, Width, Height, WindowDC, sX, sY, &HCC0020)

            Dim c As Bitmap = DirectCast(b.Clone, Bitmap)

            f.ReleaseHdc(hdc)
            g.Dispose()
            f.Dispose()
            b.Dispose()
            Return c
        Catch ex As Exception
            ' A failed capture ends the recording loop and is reported by Begun.
            blStop = True
            blFailed = True
            ' Invoke blocks the recording thread until Begun has run on the UI thread.
            Me.Invoke(New MethodInvoker(AddressOf Begun))
            Return Nothing
        End Try
    End Function
#End Region
    Private Sub pbPreview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPreview.MouseDown
        ' Anchors a new drag and empties the selection, so a click without a drag leaves a
        ' zero-size area that BeginRecording rejects.
        xstart = e.X
        ystart = e.Y
        SelectArea.X = e.X
        SelectArea.Y = e.Y
        SelectArea.Width = 0
        SelectArea.Height = 0
    End Sub
    Private Sub pbPreview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbPreview.MouseMove

        ' Moves at the left or top edge are ignored, so the selection never starts below 1.
        If e.X < 1 Then Exit Sub
        If e.Y < 1 Then Exit Sub

        'Check if dragging
        If e.Button Then

            ' Example: a drag from (50,40) to (30,70) gives X=30, Width=20, Y=40, Height=30. A
            ' coordinate equal to the start keeps its previous value.
            If e.X < xstart Then
                SelectArea.X = e.X
                SelectArea.Width = xstart - e.X
            End If
            If e.X > xstart Then
                SelectArea.Width = e.X - xstart
                SelectArea.X = xstart
            End If

            If e.Y < ystart Then
                SelectArea.Y = e.Y
                SelectArea.Height = ystart - e.Y
            End If
            If e.Y > ystart Then
                SelectArea.Height = e.Y - ystart
                SelectArea.Y = ystart
            End If

            'Refresh the pb
            pbPreview.Invalidate()

        End If

    End Sub
    ''' <summary>
    ''' Draws the outline over the preview image on each repaint triggered by Invalidate.
    ''' </summary>
    Private Sub pbPreview_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbPreview.Paint
        With e.Graphics
            .DrawRectangle(New Pen(Color.Black, 1), New Rectangle(SelectArea.X, SelectArea.Y, SelectArea.Width, SelectArea.Height))
        End With
    End Sub
    Public Sub RecordingThread()

        ' With no saved path, a localized folder under Documents is used and written back into the
        ' settings.
        If String.IsNullOrEmpty(CurrentUser.Settings.WCRecordPath) Then CurrentUser.Settings.WCRecordPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & Language.Settings("MyWebcamRecording", "My Webcam Recordings")

        ' Without its folder the AVI file cannot be written, so a creation error is reported and
        ' ends the recording.
        If IO.Directory.Exists(CurrentUser.Settings.WCRecordPath) = False Then
            Try
                IO.Directory.CreateDirectory(CurrentUser.Settings.WCRecordPath)
            Catch ex As Exception
                Me.Invoke(New MethodInvoker(Sub() MsgBox(ex.Message, MsgBoxStyle.Exclamation)))
                Return
            End Try
        End If

        ' Example: the first file is "{email} webcam recording.avi"; if it exists, the loop tries
        ' "#2", "#3" and so on until a free name is found.
        strPath = CurrentUser.Settings.WCRecordPath & "\" & String.Format(Language.WebcamRecorder("FirstRecord", "{0} webcam recording.avi"), Email)

        Dim c As Integer = 2
        Do While IO.File.Exists(strPath)
            strPath = CurrentUser.Settings.WCRecordPath & "\" & String.Format(Language.WebcamRecorder("NewRecord", "{0} webcam recording #{1}.avi"), Email, c)
            c += 1
        Loop

        Dim aviMgr As New AviManager(strPath, False)
        Dim Stream As VideoStream = Nothing

        ' One device context serves the whole loop and is released on both the failure path and
        ' the normal exit.
        Dim wdc As IntPtr = GetDC(hWnd)

        Do While blStop = False 'keep saving frames until the user calls for close
            ' Without composition the target is made topmost during each capture and released at
            ' the end of the pass.
            If IsAero() = False Then SetTopMostWindow(hWnd, True)
            Dim b As Bitmap = WindowImage(SelectArea.Width, SelectArea.Height, SelectArea.X, SelectArea.Y, wdc)
            ' The first captured frame only creates the stream and sets its format; it is never
            ' passed to AddFrame. A failed capture returns Nothing: WindowImage has reported it
            ' and set blStop, so the loop ends with the cleanup below.
            If b Is Nothing Then
            ElseIf Stream Is Nothing Then

                Try

                    ' Drops topmost before stream setup, which may show UI, so the window does not
                    ' cover it.
                    SetTopMostWindow(hWnd, False)
                    Stream = aviMgr.AddVideoStream(True, 10, b)

                Catch ex As Exception
                    ReleaseDC(hWnd, wdc)
                    aviMgr.Close()
                    blFailed = True
                    Me.Invoke(New MethodInvoker(AddressOf Begun))
                    Return
                End Try

                ' Success also goes through Begun, which hides this form and opens the recording
                ' form.
                blFailed = False
                Me.Invoke(New MethodInvoker(AddressOf Begun))

            Else
                If Paused = False Then Stream.AddFrame(b)
            End If
            If b IsNot Nothing Then b.Dispose()
            If IsAero() = False Then SetTopMostWindow(hWnd, False)

            ' The frame interval is this sleep plus the capture time.
            Thread.Sleep(100)
        Loop

        ReleaseDC(hWnd, wdc)
        If Stream IsNot Nothing Then Stream.Close()

        aviMgr.Close()

        Stream = Nothing
        aviMgr = Nothing

        ' Raised on the recording thread after the file is closed; the directory and
        ' stream-creation failures return without raising it.
        RaiseEvent RecordingStopped()

    End Sub
    ''' <summary>
    ''' Pins the object only long enough to read its address, which is returned as a 32-bit value.
    ''' </summary>
    Public Function VarPtr(ByVal e As Object) As Integer

        Dim GC As GCHandle = GCHandle.Alloc(e, GCHandleType.Pinned)
        Dim GC2 As Integer = GC.AddrOfPinnedObject().ToInt32()
        GC.Free()

        Return GC2

    End Function
    Private Sub BeginRecording()
        RecordhWND = hWnd
        ' Rejects a selection that has no width or no height.
        If SelectArea.Width = 0 Or SelectArea.Height = 0 Then
            MsgBox(Language.WebcamRecorder("AreaSelect", "Please select an area to record."), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Odd sizes are rounded up, so 151 by 99 becomes 152 by 100.
        If IsEven(SelectArea.Width) = False Then SelectArea.Width += 1
        If IsEven(SelectArea.Height) = False Then SelectArea.Height += 1
        'Thread
        tRecordingThread = New Thread(AddressOf RecordingThread)
        ' As a background thread it does not keep the process alive after the forms close.
        tRecordingThread.IsBackground = True
        tRecordingThread.Start()
    End Sub
    Public Sub StopRecording()
        blStop = True
    End Sub
    Private Sub btnRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecord.Click
        BeginRecording()
    End Sub
    Public Function IsEven(ByVal Number As Long) As Boolean
        Return (Number Mod 2 = 0)
    End Function
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StopRecording()
    End Sub
    ''' <summary>
    ''' Keeps the window's position and size. Returns SetWindowPos's result when raising and 0 when
    ''' lowering.
    ''' </summary>
    Private Function SetTopMostWindow(ByRef hwnd As Integer, ByRef Topmost As Boolean) As Integer
        If Topmost = True Then
            SetTopMostWindow = SetWindowPos(hwnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
        Else
            SetTopMostWindow = SetWindowPos(hwnd, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
            SetTopMostWindow = 0
        End If
    End Function
    Public Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Function IsAero() As Boolean
        ' If the uxtheme call fails, execution resumes past the Return and the function yields
        ' False, so capture falls back to the topmost handling.
        On Error Resume Next
        Return IsCompositionActive()
    End Function

    Public Declare Function IsCompositionActive Lib "uxtheme" () As Boolean
End Class
