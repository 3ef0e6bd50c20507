Imports System.IO
Imports System.Threading
Imports System.Web
''' <summary>
''' Update prompt. A URL ending in "exe" is downloaded on a background thread into the user's store
''' path and then run; any other URL is opened in the browser.
''' </summary>
Public Class frmUpdate
    Private mMain As MDMain
    Private sDownloadURL As String
    Private sWhatsNewURL As String
    Private blForce As Boolean

    Private DownloadThread As Thread

    Sub New(ByVal oMain As MDMain, ByVal _sDownloadURL As String, ByVal _sWhatsNewURL As String, ByVal _blForce As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        mMain = oMain
        Me.Icon = My.Resources.MainIcon

        sDownloadURL = _sDownloadURL
        sWhatsNewURL = _sWhatsNewURL
        blForce = _blForce

        Me.Text = Language.Update("Title", "MessengerDiscovery Update Available")

        ' For a compulsory update, the form stays on top and the Later button is disabled.
        If blForce = True Then
            Label1.Text = Language.Update("CompulsoryUpdate", "There is a compulsory update available for MessengerDiscovery")
            Me.TopMost = True
            Button2.Enabled = False
        Else
            Label1.Text = Language.Update("Update", "There is an update available for MessengerDiscovery")
            Button2.Enabled = True
        End If
        Button1.Text = Language.Update("Download", "Download now")
        Button2.Text = Language.Update("Later", "Later...")
        Label2.Text = Language.Update("WhatsNew", "What's new?")

    End Sub

    Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load



    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only the last three characters are compared, case-sensitively, so a URL ending in ".EXE"
        ' takes the browser branch.
        If sDownloadURL.Substring(sDownloadURL.Length - 3) = "exe" Then
            MsgBox(Language.Update("BeginDownload", "The download will now begin, the installer will be opened automatically once the download has compelted."), MsgBoxStyle.Information)
            DownloadUpdateFile()
            ' The form is hidden rather than closed while the worker thread downloads.
            Me.Visible = False
        Else
            Helpers.OpenURL(sDownloadURL)
            Me.Close()
        End If
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        Helpers.OpenURL(sWhatsNewURL)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub DownloadUpdateFile()
        ' The worker is a background thread, so an unfinished download does not keep the process
        ' alive at exit.
        DownloadThread = New Thread(AddressOf DownloadUpdateFile2)
        DownloadThread.IsBackground = True
        DownloadThread.Start()
    End Sub

    Private Sub DownloadUpdateFile2()
        Try
            ' Any earlier Update.exe is removed first; FileInfo.Delete does nothing when the file
            ' is absent.
            Dim fi As New FileInfo(CurrentUser.StorePath & "\Update.exe")
            fi.Delete()

            ' The arguments are an empty user name and password, a progress dialog, a 1000 ms
            ' connection timeout, and overwrite of an existing file.
            My.Computer.Network.DownloadFile(sDownloadURL, CurrentUser.StorePath & "\Update.exe", "", "", True, 1000, True)

            ' The installer starts only after DownloadFile returns without an exception.
            Process.Start(CurrentUser.StorePath & "\Update.exe")
        Catch ex As Exception
            MsgBox(Language.Update("DownloadFailed", "The update could not be downloaded and started:") & " " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Class
