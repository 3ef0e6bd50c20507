' Shows a progress window while a background thread posts the URL to the checking service named by
' the URLCheckUrl app setting, then acts on the XML reply. Check must be called after strURL is
' set. It shows the form and starts URLCheck, which fills _Verified and strURLMI from the reply or
' sets blFailed on any error, and then always calls Finished. Finished moves itself onto the UI
' thread. After a failure it asks whether to open the URL anyway; otherwise it opens an unverified
' URL directly or hands strURL and strURLMI to frmURLCheckPositive.
Imports System.Threading
Imports System.Net
Imports System.IO
Imports System.Xml

Public Class frmURLCheck

    Public strURL As String
    Public strURLMI As String
    Public mMain As MDMain
    ''' <summary>
    ''' Starts False and becomes True only when the reply has in_database "true" and verified
    ''' "true".
    ''' </summary>
    Public _Verified As Boolean

    Dim WithEvents CloseButton As New MDButton(Me, "General", "Close")
    Dim WithEvents MinButton As New MDButton(Me, "General", "Min")

    Dim lblCaption As MDLabel2
    Dim URLCheckThread As Threading.Thread

    Dim Drag As New DragForm(Me)

    Sub Check()
        lblURL.Text = strURL
        Me.Show()


        ' The request runs off the UI thread so the window keeps painting, and the thread is
        ' marked background so it cannot keep the process alive.
        URLCheckThread = New Thread(AddressOf URLCheck)
        URLCheckThread.IsBackground = True
        URLCheckThread.Start()
    End Sub

    ''' <summary>
    ''' Set only by URLCheck's Catch and read by Finished, which runs after the worker has written
    ''' it.
    ''' </summary>
    Dim blFailed As Boolean
    Dim szFailError As String

    Private Sub Finished()
        Try

            ' When called from the worker thread, this re-enters Finished on the UI thread through
            ' a synchronous Invoke, so the forms and message boxes below are always touched from
            ' the UI thread.
            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(AddressOf Finished))
            Else

                If blFailed Then
                    If MsgBox(Language.URLCheck("Failed", "URL safety checking has failed, the status of the safety of this URL is not known." & "\n\n" & "Would you like to open this URL anyway?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Helpers.OpenURL(strURL)
                    End If
                    Me.Close()
                    Exit Sub
                End If

                ' A reply that was not in the database, or was in it but not verified, opens the
                ' URL with no warning.
                If Not _Verified Then
                    'Open URL
                    Me.Close()

                    Helpers.OpenURL(strURL)
                Else
                    Dim frmPositive As New frmURLCheckPositive(mMain)
                    frmPositive.strURL = strURL
                    frmPositive.strURLMI = strURLMI
                    frmPositive.ShowForm()

                    Me.Close()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub URLCheck()
        Try
            'Fire it up

            Dim NamePairs As String = "url=" & Uri.EscapeDataString(Helpers.Base64Encode(strURL))

            ' The URL is Base64-encoded and then escaped, so Base64's '+', '/' and '=' become %2B,
            ' %2F and %3D and survive form decoding.
            Dim request As HttpWebRequest = CType(WebRequest.Create(System.Configuration.ConfigurationManager.AppSettings("URLCheckUrl")), HttpWebRequest)
            request.ContentType = "application/x-www-form-urlencoded"
            ' The string length equals the byte count because the escaped Base64 text is pure
            ' ASCII and is encoded with ASCII below.
            request.ContentLength = NamePairs.Length
            request.Method = "POST"
            request.AllowAutoRedirect = False
            ' Redirects are not followed, and after 20000 ms the request throws, which lands in
            ' the Catch and takes the failed path.
            request.Timeout = 20000
            Dim requestStream As Stream = request.GetRequestStream()
            Dim paramsArray() As Byte = System.Text.Encoding.ASCII.GetBytes(NamePairs)
            requestStream.Write(paramsArray, 0, paramsArray.Length)
            requestStream.Close()


            Dim resp As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)

            Dim results As String = New StreamReader(resp.GetResponseStream()).ReadToEnd()
            ' Closing the response gives its connection back for the next check.
            resp.Close()

            Dim oXML As New XmlDocument
            Dim ndlInDatabase As XmlNodeList

            oXML.LoadXml(results)

            ndlInDatabase = oXML.GetElementsByTagName("in_database")

            If Not ndlInDatabase Is Nothing Then




                ' If the reply has no in_database element, the list is empty, the indexer returns
                ' Nothing and InnerText throws, so a malformed reply also ends in blFailed.
                If ndlInDatabase(0).InnerText = "true" Then
                    'In database

                    'Check if verified

                    Dim ndVerifed As XmlNodeList

                    ndVerifed = oXML.GetElementsByTagName("verified")

                    ' Comparisons are case-sensitive after trimming, so any other text (for
                    ' example "True") leaves _Verified unchanged.
                    If ndVerifed(0).InnerText.Trim = "false" Then
                        _Verified = False

                    End If

                    If ndVerifed(0).InnerText.Trim = "true" Then
                        _Verified = True
                    End If

                    If _Verified Then
                        'Get URL of more info page
                        Dim UnsafeURLInfo As XmlNodeList

                        UnsafeURLInfo = oXML.GetElementsByTagName("phish_detail_page")
                        ' Only read when verified; frmURLCheckPositive opens this page from its
                        ' Button1.
                        strURLMI = UnsafeURLInfo(0).InnerText.Trim

                    End If

                End If
            End If

        Catch ex As Exception
            blFailed = True
            szFailError = ex.Message & vbNewLine & ex.StackTrace.ToString
        End Try

        ' Reached on both the success and failure paths, so the user always gets a result.
        Finished()

    End Sub

    Private Sub frmURLCheck_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.MainIcon
    End Sub

    Public Sub New(ByVal oMain As MDMain)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.mMain = oMain

        ' Any error while styling is swallowed; for example, a missing Background.png leaves the
        ' designer's layout in place.
        Try
            Me.BackColor = RegistrySettings.GetWLMColour(mMain)


            Dim PicPath As String = Helpers.ResFile("Phishing Protection", "Background.png")

            Dim bg As Image = Image.FromFile(PicPath)

            Me.BackgroundImage = bg

            Me.ClientSize = New Point(bg.Width, bg.Height)


            Me.FormBorderStyle = FormBorderStyle.None

            ' The buttons sit along the top edge, Close 9 px in from the right and Min just left
            ' of it: a form 300 wide with 20-wide buttons puts Close at X 271 and Min at X 251.
            CloseButton.X = Me.Width - CloseButton.Width - 9
            CloseButton.Y = 1

            MinButton.X = CloseButton.X - MinButton.Width
            MinButton.Y = 1

            Me.Icon = My.Resources.MainIcon


            Helpers.MakeFormRound(Me, 4)

            lblChecking.BackColor = Color.Transparent


            lblCaption = New MDLabel2(Me, New Rectangle(6, 6, 250, 30), Language.URLCheck("Caption", "Phishing Protection"), Me.Font, Brushes.Black)
            lblCaption.Glow(3)

            lblChecking.Text = Language.URLCheck("Checking", "Checking URL for safety...")


        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmURLCheck_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


    End Sub
    Private Sub CloseButton_Clicked(ByVal IntIndex As Integer) Handles CloseButton.Clicked
        Close()
    End Sub

    Private Sub MinButton_Clicked(ByVal IntIndex As Integer) Handles MinButton.Clicked
        Me.WindowState = Windows.Forms.FormWindowState.Minimized
    End Sub
End Class
