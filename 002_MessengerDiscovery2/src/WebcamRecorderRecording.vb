''' <summary>
''' A window shown while the webcam recorder runs. A timer counts elapsed seconds and shows them in
''' a label, and a button pauses or resumes the recorder. Closing the window, whether by the stop
''' button or otherwise, stops the recorder. It then passes the recorder's path and the second count
''' to a finished window.
''' </summary>
Public Class WebcamRecorderRecording
    Private Recorder As WebcamRecorder
    ''' <summary>
    ''' Grows only on ticks while the recorder is not paused, so paused time is left out.
    ''' </summary>
    Public SecondsRecorded As Long = 0
    Public Sub New(ByVal _Recorder As WebcamRecorder)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Recorder = _Recorder
        Me.Icon = My.Resources.MainIcon

        UpdateLabel()

        lblRecording.Text = Language.WebcamRecorder("lblRecording", "Recording...")
        Me.Text = lblRecording.Text
        btnStop.Text = Language.WebcamRecorder("btnStop", btnStop.Text)
        UpdatePauseButton()

    End Sub

    ''' <summary>
    ''' The finished window is built before Recorder.Close, so it gets the path while the recorder
    ''' is still open.
    ''' </summary>
    Private Sub WebcamRecorderRecording_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Recorder.StopRecording()
        Dim FinishedWindow As New WebcamRecorderFinished(Recorder.strPath, SecondsRecorded)
        Recorder.Close()
        FinishedWindow.Show()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Me.Close()
    End Sub
    Private Sub UpdateLabel()
        ' Needed because the paused branch of the tick may have left the label hidden.
        If lblAmount.Visible = False Then lblAmount.Visible = True
        lblAmount.Text = String.Format(Language.WebcamRecorder("RecordedAmount", "Recorded {0} seconds"), SecondsRecorded)
    End Sub
    Private Sub tmrCount_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrCount.Tick
        If Recorder.Paused Then
            ' While paused, the count stays fixed and the label blinks, flipping visibility on
            ' each tick.
            lblAmount.Visible = Not lblAmount.Visible
        Else
            SecondsRecorded += 1
            UpdateLabel()
        End If
    End Sub

    Private Sub PauseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseButton.Click
        ' Flip the state first, so the button text shows the new state.
        Recorder.Paused = Not Recorder.Paused
        UpdatePauseButton()
    End Sub
    Private Sub UpdatePauseButton()
        If Recorder.Paused Then
            PauseButton.Text = "Resume"
        Else
            PauseButton.Text = "Pause"
        End If
    End Sub
End Class
