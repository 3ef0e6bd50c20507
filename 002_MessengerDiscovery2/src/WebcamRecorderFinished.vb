''' <summary>
''' Shown when a webcam recording ends: where the file is, how long it runs, and a way to its folder.
''' </summary>
Public Class WebcamRecorderFinished
    Inherits Form

    Private ReadOnly strPath As String
    Private WithEvents lnkFolder As New LinkLabel
    Private WithEvents btnClose As New Button

    ''' <summary>
    ''' Seconds is turned into a TimeSpan string, so 3725 seconds shows as "01:02:05". The texts
    ''' come from Language.WebcamRecorder with an English default beside each key.
    ''' </summary>
    Public Sub New(ByVal strPath As String, ByVal Seconds As Long)
        Me.strPath = strPath
        Text = Language.WebcamRecorder("FinishedTitle", "Recording finished")
        Icon = My.Resources.MainIcon
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' The dialog has a fixed border and no maximize box, so these absolute bounds hold.
        ' lblPath gets 36 pixels of height, two lines' worth, for long paths.
        ClientSize = New Size(380, 120)
        Dim lblPath As New Label
        lblPath.SetBounds(10, 10, 360, 36)
        lblPath.Text = String.Format(Language.WebcamRecorder("FinishedPath", "Saved to: {0}"), strPath)
        Dim lblLength As New Label
        lblLength.SetBounds(10, 50, 360, 18)
        lblLength.Text = String.Format(Language.WebcamRecorder("FinishedLength", "Length: {0}"), TimeSpan.FromSeconds(Seconds).ToString())
        lnkFolder.SetBounds(10, 85, 200, 18)
        lnkFolder.Text = Language.WebcamRecorder("OpenFolder", "Open folder")
        btnClose.SetBounds(295, 85, 75, 25)
        btnClose.Text = Language.WebcamRecorder("Close", "Close")
        Controls.AddRange(New Control() {lblPath, lblLength, lnkFolder, btnClose})
    End Sub

    Private Sub lnkFolder_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkFolder.LinkClicked
        ' Backslashes are turned into forward slashes first, so GetDirectoryName finds the folder
        ' on either platform's separator. For example, "C:\Videos\clip.avi" yields its containing
        ' folder.
        Helpers.OpenURL(IO.Path.GetDirectoryName(strPath.Replace("\", "/")))
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
