''' <summary>
''' MessengerDiscovery Today: a small window with the link to the Today page, shown at sign-in while
''' the MDToday setting is on and from the tray menu; MDMain.CloseMDToday closes it.
''' </summary>
Public Class frmMDToday
    Inherits Form

    Private WithEvents lnkToday As New LinkLabel With {.Location = New Point(12, 22), .AutoSize = True}

    Public Sub New()
        Text = "MessengerDiscovery Today"
        Icon = My.Resources.MainIcon
        ClientSize = New Size(300, 60)
        lnkToday.Text = Configuration.ConfigurationManager.AppSettings("TodayUrl")
        Controls.Add(lnkToday)
    End Sub

    Private Sub lnkToday_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkToday.LinkClicked
        Helpers.OpenURL(lnkToday.Text)
    End Sub
End Class
