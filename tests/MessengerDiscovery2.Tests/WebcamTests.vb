Imports System.IO
Imports System.Reflection
Imports System.Drawing
Imports System.Threading

''' <summary>The webcam recorder: a recording by a signed-in user, and the region it records.</summary>
Public Class WebcamTests
    Private Shared Function Recorder(ByVal email As String) As WebcamRecorder
        ' The recorder takes the contact list window's handle as an Int64, together with the
        ' user's email.
        Return New WebcamRecorder(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle.ToInt64, email)
    End Function

    Private Shared Sub Mouse(ByVal rec As WebcamRecorder, ByVal name As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left)
        ' The private handler is found by name, "pbPreview_Mouse" followed by Down or Move, and
        ' called with pbPreview as sender and a click count of 0.
        GetType(WebcamRecorder).GetMethod("pbPreview_Mouse" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(rec, {rec.pbPreview, New MouseEventArgs(button, 0, x, y, 0)})
    End Sub

    Private Shared Function Area(ByVal rec As WebcamRecorder) As Rectangle
        ' SelectArea is private, and its X, Y, Width and Height are public fields read by
        ' reflection.
        Dim a As Object = GetType(WebcamRecorder).GetField("SelectArea", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(rec)
        Dim f As Func(Of String, Integer) = Function(n) CInt(a.GetType().GetField(n).GetValue(a))
        Return New Rectangle(f("X"), f("Y"), f("Width"), f("Height"))
    End Function

    Private Shared Function Open(Of T As Form)(Optional ByVal match As Func(Of T, Boolean) = Nothing) As T
        ' The forms are read on the UI thread, but the 50 ms sleeps happen on the test thread, so
        ' the UI keeps running; the wait gives up after about 5 s.
        For i As Integer = 1 To 100
            Dim f As T = OnUi(Function() Application.OpenForms.OfType(Of T).FirstOrDefault(If(match, Function(x) True)))
            If f IsNot Nothing Then Return f
            Thread.Sleep(50)
        Next
        Throw New TimeoutException(GetType(T).Name)
    End Function

    <Fact>
    Public Sub RecordingWithAPauseWritesTheRegionsFramesAndShowsWhereAndHowLong()
        UiMain()
        ' A random email gives a fresh user settings folder, which the Finally block deletes.
        CurrentUser.Email = "cam-" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
        OnUi(Sub() MessengerEvents.RaiseSignIn())
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Try
            ' The record folder does not exist yet; the recording is expected to create it.
            CurrentUser.Settings.WCRecordPath = dir
            Dim stopped As New ManualResetEvent(False)
            Dim rec As WebcamRecorder = OnUi(Function() Recorder(CurrentUser.Email))
            OnUi(Sub()
                     AddHandler rec.RecordingStopped, Sub() stopped.Set()
                     rec.Show()
                     Mouse(rec, "Down", 160, 120) ' up and to the left, 151x99: recorded at 152x100
                     Mouse(rec, "Move", 9, 21)
                     rec.btnRecord.PerformClick()
                 End Sub)
            Dim recording As WebcamRecorderRecording = Open(Of WebcamRecorderRecording)()
            ' The timing is 1.3 s recorded, 1.2 s paused, then 0.3 s recorded: about 1.6 s, which
            ' the 1 to 3 s range allows.
            Thread.Sleep(1300)
            OnUi(Sub() recording.PauseButton.PerformClick())
            ' While paused, the button offers "Resume".
            Assert.Equal("Resume", OnUi(Function() recording.PauseButton.Text))
            Thread.Sleep(1200)
            OnUi(Sub() recording.PauseButton.PerformClick())
            Thread.Sleep(300)
            ' Stop is clicked and SecondsRecorded is read in the same UI call, so no other message
            ' runs in between.
            Dim seconds As Long = OnUi(Function()
                                           recording.btnStop.PerformClick()
                                           Return recording.SecondsRecorded
                                       End Function)
            Dim finished As WebcamRecorderFinished = Open(Of WebcamRecorderFinished)()
            Assert.True(stopped.WaitOne(5000))
            Assert.InRange(seconds, 1, 3)
            ' "00:00:0" followed by the seconds is right only for a single digit, which the range
            ' 1 to 3 guarantees.
            Assert.Equal({"Saved to: " & rec.strPath, "Length: 00:00:0" & seconds}, OnUi(Function() finished.Controls.OfType(Of Label).Take(2).Select(Function(l) l.Text).ToArray()))
            ' The path joins the folder and the file name with a backslash, and the file name is
            ' the email followed by " webcam recording.avi".
            Assert.Equal(dir & "\" & CurrentUser.Email & " webcam recording.avi", rec.strPath)
            OnUi(Sub() finished.Close())

            Dim avi() As Byte = File.ReadAllBytes(rec.strPath)
            Dim text As String = Encoding.ASCII.GetString(avi)
            ' ASCII decoding maps each byte to one character, so string positions equal byte
            ' offsets; the +8 skips avih's FourCC and size to reach the header data.
            Dim avih As Integer = text.IndexOf("avih") + 8, movi As Integer = text.IndexOf("movi"), idx1 As Integer = text.LastIndexOf("idx1")
            ' In the AVI main header, TotalFrames is at offset 16, and Width and Height are at 32
            ' and 36.
            Dim frames As Integer = BitConverter.ToInt32(avi, avih + 16)
            Assert.Equal({152, 100}, {BitConverter.ToInt32(avi, avih + 32), BitConverter.ToInt32(avi, avih + 36)})
            ' As many 152x100 24-bit frames as the header counts: about 10 a second, none while paused.
            Assert.Equal(frames * (8 + 456 * 100), idx1 - movi - 4)
            ' About 1.6 s at roughly 10 frames a second lands inside 3 to 20.
            Assert.InRange(frames, 3, 20)
        Finally
            OnUi(Sub() MessengerEvents.RaiseSignOut())
            ' Backslashes are turned into "/" so GetDirectoryName can split the path where "/" is
            ' the separator, and the user's settings folder is deleted with it.
            Directory.Delete(Path.GetDirectoryName(UserSettings.Path.Replace("\", "/")), True)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub AFolderThatCannotBeMadeIsReportedAndNothingIsRecorded()
        UiMain()
        CurrentUser.Email = "cam-" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
        OnUi(Sub() MessengerEvents.RaiseSignIn())
        ' GetTempFileName creates a real file, so the path below it cannot become a folder.
        Dim blocker As String = Path.GetTempFileName()
        Try
            CurrentUser.Settings.WCRecordPath = Path.Combine(blocker, "rec") ' no folder can be made below a file
            Dim rec As WebcamRecorder = OnUi(Function() Recorder(CurrentUser.Email))
            OnUi(Sub()
                     rec.Show()
                     Mouse(rec, "Down", 10, 10)
                     Mouse(rec, "Move", 50, 40)
                     rec.btnRecord.PerformClick()
                 End Sub)
            ' The failure is expected as a message box, and no recording window may open.
            Dim box As Form = Open(Of Form)(Function(f) f.GetType().Name = "MessageBoxForm")
            OnUi(Sub() box.Close())
            Assert.Empty(OnUi(Function() Application.OpenForms.OfType(Of WebcamRecorderRecording).ToArray()))
            OnUi(Sub() rec.Close())
        Finally
            OnUi(Sub() MessengerEvents.RaiseSignOut())
            Directory.Delete(Path.GetDirectoryName(UserSettings.Path.Replace("\", "/")), True)
            File.Delete(blocker)
        End Try
    End Sub

    <Fact>
    Public Sub PreviewFollowsTheClientWidthAndTheRegionIsTheDragNormalised()
        UiMain()
        OnUi(Sub()
                 Dim rec As WebcamRecorder = Recorder("x@example.com")
                 ' The stand-in's client area is 640x480: the preview keeps the width, its height is always 400.
                 Assert.Equal(New Size(640, 400), rec.pbPreview.Size)
                 Mouse(rec, "Down", 100, 100)
                 Mouse(rec, "Move", 150, 130)
                 ' Dragging from (100, 100) to (150, 130) gives a region at 100,100 of size 50×30.
                 Assert.Equal(New Rectangle(100, 100, 50, 30), Area(rec))
                 ' Back onto the start column keeps the width; above the start row the top moves.
                 Mouse(rec, "Move", 100, 90)
                 ' Moving to y 90 puts the top at 90 and the height at 100 − 90 = 10, while the
                 ' width stays 50.
                 Assert.Equal(New Rectangle(100, 90, 50, 10), Area(rec))
                 ' Moves onto the left or top edge, or without a button, change nothing.
                 Mouse(rec, "Move", 0, 50)
                 Mouse(rec, "Move", 50, 0)
                 Mouse(rec, "Move", 20, 20, MouseButtons.None)
                 Assert.Equal(New Rectangle(100, 90, 50, 10), Area(rec))
                 ' The recorder was never shown, so it is disposed on the UI thread instead of
                 ' being closed.
                 rec.Dispose()
             End Sub)
    End Sub
End Class
