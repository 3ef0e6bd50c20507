' Warning window that frmURLCheck shows when the service reports the URL as verified; the caller
' sets strURL and strURLMI, then calls ShowForm. The user can visit the URL anyway, open the
' details page in strURLMI, or just close. Each choice closes the form.
Imports MessengerDiscovery2.Helpers
Imports MessengerDiscovery2.RegistrySettings

Public Class frmURLCheckPositive

    Public strURL As String
    Public strURLMI As String
    Public mMain As MDMain
    Sub ShowForm()
        lblURL.Text = strURL
        Me.Show()
    End Sub

    Dim Drag As New DragForm(Me)
    Public Sub New(ByVal oMain As MDMain)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.mMain = oMain

        ' There is no Try here, so a missing Background2.png throws out of New to the caller;
        ' frmURLCheck's Finished catches it.
        Me.BackColor = RegistrySettings.GetWLMColour(mMain)


        Dim PicPath As String = Helpers.ResFile("Phishing Protection", "Background2.png")

        Dim bg As Image = Image.FromFile(PicPath)

        Me.BackgroundImage = bg

        Me.ClientSize = New Point(bg.Width, bg.Height)


        Me.FormBorderStyle = FormBorderStyle.None

        Me.Icon = My.Resources.MainIcon


        Helpers.MakeFormRound(Me, 4)

        ' Each designer text is passed as the default, so it stays when Language has no entry for
        ' that key.
        lblCaption.Text = Language.URLCheck("Caption", lblCaption.Text)
        lblUnsafe.Text = Language.URLCheck("Unsafe", lblUnsafe.Text)
        lblVisitAnyway.Text = Language.URLCheck("VisitAnyway", lblVisitAnyway.Text)
        lblUnsafe2.Text = Language.URLCheck("Unsafe2", lblUnsafe2.Text)
        Button1.Text = Language.URLCheck("Button1", Button1.Text)
        Button2.Text = Language.URLCheck("Button2", Button2.Text)

    End Sub

    Private Sub lblVisitAnyway_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblVisitAnyway.Click
        Helpers.OpenURL(strURL)
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens the details page taken from the phish_detail_page element instead of the checked URL.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Helpers.OpenURL(strURLMI)
        Me.Close()
    End Sub
End Class
