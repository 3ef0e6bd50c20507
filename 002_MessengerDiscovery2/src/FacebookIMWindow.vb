' Implements a chat window for one Facebook contact: a read-only rich-text history above a
' resizable input box, with the contact's and user's pictures, a status frame, a typing animation
' and menu buttons painted directly on the form. Chat events come in through the Protected Friend
' methods MessageReceived, MessageSent, MessageFailed and ContactTyping. Pressing Enter in the
' input box shows the message locally through AddMessage and then hands it to the chat session's
' Send. AddMessage, AppendText and the bold, underline and emoticon helpers build the formatted
' history. The Resize and mouse-drag handlers set the layout, and Paint moves the side buttons and
' draws the chrome around the controls. Shared state includes the sender-grouping flags, the
' typing counter and the list of messages sent from this window.
Imports FacebookChat
Imports FacebookChat.Messages
Imports MyExtRichTextBox
Imports System.Drawing.Drawing2D

Public Class FacebookIMWindow
    Private mMain As MDMain
    ''' <summary>
    ''' Handles GotResource so profile pictures that finish loading after construction replace the
    ''' current images and trigger a repaint.
    ''' </summary>
    Private WithEvents ResourceManager As FBResourceManager
    Public Contact As FacebookContact

    Private BGImage As Image
    Private footerImage As Bitmap
    Private ContactImagePath As String
    Private ContactImage As Image
    Private UserImagePath As String
    Private UserImage As Image
    Private ResizeImage As Image
    Private ResizeHighlightImage As Image

    Private TypingAnimation As MDAnimation

    Private ContactNameLabel As MDLabel2
    ''' <summary>
    ''' Popup menu of emoticon items, filled by AddEmoticon only when a signed-in chat user exists
    ''' at construction.
    ''' </summary>
    Private emoticonsMenu As New ContextMenu
    Public WithEvents History As New MyExtRichTextBox.MyExtRichTextBox
    Protected Friend BGColor As Color

    ''' <summary>
    ''' Resource IDs passed to ResourceManager.GetFile; GotResource switches on the same values to
    ''' decide whether a finished picture belongs to the contact or the user.
    ''' </summary>
    Const Contact_Small_Picture As Long = 1
    Const User_Small_Picture As Long = 2
    Private WithEvents MDButton As MDButton2
    Private WithEvents FBButton As MDButton2
    Private WithEvents EmoticonButton As MDButton2
    Private WithEvents BoldButton As MDButton2
    Private WithEvents UnderlineButton As MDButton2
    ''' <summary>
    ''' Running count of emoticon menu items, used to start a new menu column every third item.
    ''' </summary>
    Private emoticonCount As Integer

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="FlashWindow")> _
    Private Shared Function FlashWindow(ByVal hwnd As IntPtr, ByVal bInvert As Boolean) As Boolean
    End Function


    Const UserImageSize As Long = 70

    ''' <summary>
    ''' Set by Activated and cleared by Deactivate; MessageReceived reads it to choose between
    ''' acknowledging at once and flashing or alerting.
    ''' </summary>
    Private IsForeground As Boolean
    ''' <summary>
    ''' Top-left corner of the contact's status frame; the user's frame uses User_DPX with a Y
    ''' measured from the bottom of the client area.
    ''' </summary>
    Const Contact_DPY As Long = 6
    Const Contact_DPX As Long = 6
    Const User_DPX As Long = 6
    Const User_DPYPadding As Long = 100
    Const DPOffsetY As Long = 8
    Const DPOffsetX As Long = 10

    ''' <summary>
    ''' Set when the form is minimized so the next return to Normal scrolls the history to the end.
    ''' </summary>
    Private Restore As Boolean

    Public Const EM_GETLINECOUNT As Integer = &HBA
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Const EM_LINESCROLL As Integer = &HB6

    ''' <summary>
    ''' Paint fills the header band and the 150-pixel footer band with BGColor, so invalidating is
    ''' enough to show the new color.
    ''' </summary>
    Protected Friend Sub UpdateBGColor(ByVal Color As Color)
        BGColor = Color
        Invalidate()
    End Sub

    ''' <summary>
    ''' Order matters: ContactNameLabel and the MDButton and FBButton buttons must exist before the
    ''' Resize handler is called, because that handler positions the buttons and sizes the label
    ''' when MDButton is set.
    ''' </summary>
    Public Sub New(ByVal oMain As MDMain, ByVal Contact As FacebookContact, ByVal BGColor As Color)
        InitializeComponent()
        mMain = oMain
        Me.Contact = Contact
        Me.BGColor = BGColor

        Me.Icon = My.Resources.MainIcon

        ' Header background; Paint draws it at its natural height and stretches it across the
        ' client width.
        Me.BGImage = Image.FromFile(MDMain.DataPath & "/Facebook/chattitle.png")

        Me.footerImage = CType(Image.FromFile(MDMain.DataPath & "/Facebook/chatfooter.png"), Bitmap)

        ResourceManager = New FBResourceManager
        Me.MDButton = New MDButton2(Me, "Facebook", "MDButton")
        ' Temporary position only; the Resize handler called below moves both top buttons to 8
        ' pixels from the top right corner.
        Me.MDButton.X = Me.Width - Me.MDButton.Width - 4
        Me.MDButton.Y = 4

        Me.FBButton = New MDButton2(Me, "Facebook", "FBButton")
        Me.FBButton.X = 4
        Me.FBButton.Y = 4

        Me.BoldButton = New MDButton2(Me, "Facebook", "BoldButton")
        Me.UnderlineButton = New MDButton2(Me, "Facebook", "UnderlineButton")
        Me.EmoticonButton = New MDButton2(Me, "Facebook", "EmoticonButton")

        ' The typing indicator starts at the origin; Paint moves it beside the contact name
        ' whenever it is visible.
        TypingAnimation = New MDAnimation(Me, "Facebook", "typing", 6, 2)

        TypingAnimation.X = 0
        TypingAnimation.Y = 0

        History.Parent = Me

        History.HideSelection = False
        History.ReadOnly = True
        History.BorderStyle = BorderStyle.None
        History.BackColor = Color.White

        ' The ID constant tags the request so GotResource can tell later which picture finished.
        Me.ContactImagePath = Me.ResourceManager.GetFile(Contact.ProfilePicSmallSrc, Contact_Small_Picture)
        Me.ContactImage = Me.ResourceManager.ImageFromPath(Me.ContactImagePath)

        ContactNameLabel = New MDLabel2(Me, New Rectangle(0, 0, 0, 0), Contact.Name, New Font(Me.Font, FontStyle.Regular), Brushes.Black)
        ContactNameLabel.FontSize = 14
        ContactNameLabel.Glow(5)

        ' Runs the layout once by hand; passing Nothing as sender skips the minimize and restore
        ' check, which only acts when the sender is a Form.
        FacebookIMWindow_Resize(Nothing, Nothing)

        ' Starts the input box at the 90-pixel minimum that the Resize and drag handlers also
        ' enforce.
        Input.Height = 90

        Input.BorderStyle = BorderStyle.None

        'Load Form Position
        ' No size is stored before the first chat window closes; the designer's size stays then
        ' (Mono does not raise an empty size to MinimumSize).
        If CurrentUser.Settings IsNot Nothing AndAlso Not CurrentUser.Settings.FacebookChatWindowSize.IsEmpty Then
            Size = CurrentUser.Settings.FacebookChatWindowSize
            ' If the restored height would push the bottom edge past the primary screen's working
            ' area, the window is moved to Y = 10 and keeps its X.
            If Location.Y + Size.Height > Screen.PrimaryScreen.WorkingArea.Height Then
                Location = New Point(Location.X, 10)
            End If
        End If

        ResizeImage = Image.FromFile(Helpers.ResFile("Facebook", "chat_resize.png"))
        ResizeHighlightImage = Image.FromFile(Helpers.ResFile("Facebook", "chat_resizehighlight.png"))

        ' The localized caption is a format string whose {0} receives the contact's name; Paint
        ' sets the same caption again on every repaint.
        Me.Text = String.Format(Language.Facebook("Conversation", "{0} - Conversation"), Contact.Name)

        ' Without a chat session or signed-in user the constructor ends here, so the user picture
        ' stays empty and the emoticon menu gets no items.
        If mMain.FBChat Is Nothing Then Return
        If mMain.FBChat.User Is Nothing Then Return

        UserImagePath = Me.ResourceManager.GetFile(mMain.FBChat.User.ProfilePicSmallSrc, User_Small_Picture)
        UserImage = Me.ResourceManager.ImageFromPath(UserImagePath)

        ' Twenty-one emoticons are added; with a column break every third item the menu shows
        ' seven columns of three.
        AddEmoticon(":)", FacebookChat.Properties.Resources.smile)
        AddEmoticon(":D", FacebookChat.Properties.Resources.grin)
        AddEmoticon(";)", FacebookChat.Properties.Resources.wink)
        AddEmoticon(":O", FacebookChat.Properties.Resources.gasp)
        AddEmoticon(":P", FacebookChat.Properties.Resources.tongue)
        AddEmoticon("^_^", FacebookChat.Properties.Resources.kiki)
        AddEmoticon(":-*", FacebookChat.Properties.Resources.kiss)
        AddEmoticon("B)", FacebookChat.Properties.Resources.glasses)
        AddEmoticon("o.O", FacebookChat.Properties.Resources.confused)
        AddEmoticon(":3", FacebookChat.Properties.Resources.curlylips)
        AddEmoticon(">:(", FacebookChat.Properties.Resources.grumpy)
        AddEmoticon(":/", FacebookChat.Properties.Resources.unsure)
        AddEmoticon(":(", FacebookChat.Properties.Resources.frown)
        AddEmoticon(":'(", FacebookChat.Properties.Resources.cry)
        AddEmoticon("-_-", FacebookChat.Properties.Resources.squint)
        AddEmoticon("<3", FacebookChat.Properties.Resources.heart)
        AddEmoticon("O:)", FacebookChat.Properties.Resources.angel)
        AddEmoticon("3:)", FacebookChat.Properties.Resources.devil)
        AddEmoticon("(^^^)", FacebookChat.Properties.Resources.shark)
        AddEmoticon(":|]", FacebookChat.Properties.Resources.robot)
        AddEmoticon("<("")", FacebookChat.Properties.Resources.penguin)
    End Sub

    ''' <summary>
    ''' The emoticon text is stored in Tag, and emItem_Click inserts it into the input box. BarBreak
    ''' is True for items 0, 3, 6 and so on, and each of those starts a new menu column.
    ''' </summary>
    Private Sub AddEmoticon(ByVal key As String, ByVal image As Image)
        Dim m As New EmoticonMenuItem(image)
        m.Tag = key
        m.BarBreak = (emoticonCount Mod 3) = 0
        AddHandler m.Click, AddressOf emItem_Click
        emoticonsMenu.MenuItems.Add(m)
        emoticonCount += 1
    End Sub

    ''' <summary>
    ''' Inserts the clicked emoticon's text at the caret and replaces any selection. A leading space
    ''' is added when the character before the caret is not a space, so with input "hi" and the
    ''' caret at 2 the box becomes "hi :)". Focus then returns to the input box so typing can
    ''' continue.
    ''' </summary>
    Public Sub emItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim m As EmoticonMenuItem = CType(sender, EmoticonMenuItem)

        Dim PaddLeft As Boolean = False
        If Input.SelectionStart > 0 AndAlso Input.TextLength > 0 And Input.TextLength > Input.SelectionStart - 1 AndAlso Not Input.Text.Substring(Input.SelectionStart - 1, 1) = " " Then
            PaddLeft = True
        End If
        If PaddLeft Then
            Input.SelectedText = " " & m.Tag
        Else
            Input.SelectedText = m.Tag
        End If

        'Focus input
        Input.Focus()
    End Sub


    ''' <summary>
    ''' Activating the window counts as reading the pending messages: they are acknowledged to the
    ''' chat session, the taskbar flash is cleared with FlashWindow(False), and the flash timer
    ''' stops.
    ''' </summary>
    Private Sub FacebookIMWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        IsForeground = True
        If WaitingMessages Then
            WaitingMessages = False
            If mMain.FBChat IsNot Nothing Then mMain.FBChat.Messages.Acknowledge(Contact)
            FlashWindow(Me.Handle, False)
            tmrFlash.Stop()
        End If
    End Sub


    Private Sub FacebookIMWindow_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        IsForeground = False
    End Sub

    ''' <summary>
    ''' Tells the chat session the window is closing, saves its size for the next chat window, and
    ''' disposes the loaded images. Any exception is caught and ignored, so the close always goes
    ''' ahead.
    ''' </summary>
    Private Sub FacebookIMWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If mMain.FBChat IsNot Nothing Then
                mMain.FBChat.Messages.CloseWindow(Contact)
            End If
            'Save Form Position
            If mMain IsNot Nothing AndAlso CurrentUser.Settings IsNot Nothing Then
                CurrentUser.Settings.FacebookChatWindowSize = Me.Size
            End If
            mMain = Nothing
            ResourceManager = Nothing
            Contact = Nothing
            If ContactImage IsNot Nothing Then
                ContactImage.Dispose()
                ContactImage = Nothing
            End If
            If UserImage IsNot Nothing Then
                UserImage.Dispose()
                UserImage = Nothing
            End If
            BGImage.Dispose()
            footerImage.Dispose()
            ResizeImage.Dispose()
            ResizeHighlightImage.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws everything that is not a child control: the header, the contact picture and status
    ''' frame, the footer with the user picture, the resize grip and the speech-bubble border around
    ''' the input box. It also places the emoticon, bold and underline buttons in a column beside
    ''' the input box.
    ''' </summary>
    Private Sub FacebookIMWindow_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim g As Graphics = e.Graphics

        'Painting happens on every window resize, so we must check if its a child control that is painting.
        If FBButton Is Nothing Then Return

        Dim DrawRect As Rectangle = New Rectangle(0, 0, Me.BGImage.Width, Me.BGImage.Height)
        Dim DestRect As Rectangle = New Rectangle(0, 0, Me.BGImage.Width, Me.BGImage.Height)
        ' The destination rectangle keeps the header image's height but uses the client width, so
        ' the image is stretched horizontally over a BGColor fill.
        DestRect.Width = Me.ClientRectangle.Width

        Dim solidBrush As SolidBrush = New SolidBrush(Me.BGColor)

        g.FillRectangle(solidBrush, DestRect)

        g.DrawImage(Me.BGImage, DestRect, DrawRect, GraphicsUnit.Pixel)

        Me.Text = String.Format(Language.Facebook("Conversation", "{0} - Conversation"), Contact.Name)
        ContactNameLabel.Text = Contact.Name
        Dim DrawRectLeft As Rectangle
        ' The three format buttons sit 24 pixels apart, starting level with the top of the input
        ' box and 18 pixels in from the right edge.
        EmoticonButton.Y = Input.Top
        EmoticonButton.X = Me.ClientRectangle.Width - EmoticonButton.Width - 18

        BoldButton.Y = EmoticonButton.Y + 24
        BoldButton.X = EmoticonButton.X

        UnderlineButton.Y = BoldButton.Y + 24
        UnderlineButton.X = BoldButton.X


        If ContactImage IsNot Nothing Then
            Dim drawImageSource As Rectangle = New Rectangle(0, 0, ContactImage.Width, ContactImage.Height)
            Dim drawImageDest As Rectangle = New Rectangle(19, 17, ContactImage.Width, ContactImage.Height)

            ' A white 96-pixel square is filled first, so any area that the picture does not cover
            ' after ResizeRect shows as white.
            g.FillRectangle(Brushes.White, New Rectangle(drawImageDest.X, drawImageDest.Y, 96, 96))

            Helpers.ResizeRect(drawImageDest, 96)

            g.DrawImage(ContactImage, drawImageDest, drawImageSource, GraphicsUnit.Pixel)
        End If

        ' Footer band: the bottom 150 pixels are filled with BGColor and then the footer image is
        ' stretched over them.
        DrawRectLeft = New System.Drawing.Rectangle(0, Me.ClientRectangle.Height - 150, Me.ClientRectangle.Width, 150)
        g.FillRectangle(solidBrush, DrawRectLeft)
        solidBrush.Dispose()
        ' Nearest-neighbour sampling with a half-pixel offset stretches the footer image without
        ' blurred or shifted edges.
        g.InterpolationMode = InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = PixelOffsetMode.Half
        g.DrawImage(footerImage, 0, Me.ClientRectangle.Height - 150, Me.ClientRectangle.Width, 150)

        ' Chooses the frame around the contact picture by presence status; any status other than
        ' Away and Online gets the offline frame.
        Select Case Contact.Status
            Case FacebookStatus.Away
                g.DrawImage(Resources.AwayDPFrame, Contact_DPX, Contact_DPY, 126, 125)
            Case FacebookStatus.Offline
                g.DrawImage(Resources.OfflineDPFrame, Contact_DPX, Contact_DPY, 126, 125)
            Case FacebookStatus.Online
                g.DrawImage(Resources.AwailableDPFrame, Contact_DPX, Contact_DPY, 126, 125)
            Case Else
                g.DrawImage(Resources.OfflineDPFrame, Contact_DPX, Contact_DPY, 126, 125)
        End Select

        If UserImage IsNot Nothing Then
            Dim drawImageSource As Rectangle = New Rectangle(0, 0, UserImage.Width, UserImage.Height)
            ' The user picture sits 127 - DPOffsetY pixels above the bottom edge: with a 500-pixel
            ' client height it is drawn at Y = 381, inside the frame drawn at Y = 370.
            Dim drawImageDest As Rectangle = New Rectangle(19, CInt(Me.ClientRectangle.Height - 127 + DPOffsetY), UserImage.Width, UserImage.Height)

            g.FillRectangle(Brushes.White, New Rectangle(19, CInt(Me.ClientRectangle.Height - 127 + DPOffsetY), 96, 96))

            Helpers.ResizeRect(drawImageDest, 96)

            g.DrawImage(UserImage, drawImageDest, drawImageSource, GraphicsUnit.Pixel)
        End If

        g.DrawImage(Resources.AwailableDPFrame, User_DPX, Me.ClientRectangle.Height - 130, 126, 126)

        ' The name label moves right to make room for the typing animation. With FBButton at X =
        ' 400, the label is 400 - 167 - 8 - 27 = 198 pixels wide while the animation shows, and
        ' 400 - 145 - 8 = 247 pixels otherwise.
        If TypingAnimation IsNot Nothing Then
            If TypingAnimation.Visible Then

                TypingAnimation.X = 140
                TypingAnimation.Y = 21
                ContactNameLabel.X = 167
                ContactNameLabel.Y = 15
                ContactNameLabel.Width = FBButton.X - ContactNameLabel.X - 8 - (ContactNameLabel.X - TypingAnimation.X)
                ContactNameLabel.Height = 40
            Else
                ContactNameLabel.X = 145
                ContactNameLabel.Y = 15
                ContactNameLabel.Width = FBButton.X - ContactNameLabel.X - 8
                ContactNameLabel.Height = 40
            End If
        End If

        ' The grip strip is drawn 15 pixels above the input box. The highlighted image is used
        ' while the cursor is SizeNS, which the MouseMove handler sets when the pointer is over
        ' the strip or a drag is in progress.
        If Me.Cursor = Cursors.SizeNS Then
            g.DrawImage(ResizeHighlightImage, Input.Left, Input.Top - 15, Input.Width, ResizeHighlightImage.Height)
        Else
            g.DrawImage(ResizeImage, Input.Left, Input.Top - 15, Input.Width, ResizeImage.Height)
        End If

        'Draw Input

        Dim DrawSRect As Rectangle
        Dim DrawDRect As Rectangle

        ' The border around the input box is assembled from fixed slices of the speechbubble
        ' image: corner pieces keep their source size, and the edge pieces are stretched to the
        ' input box's width or height.
        DrawSRect = New Rectangle(0, 19, 16, 10)
        DrawDRect = New Rectangle(Input.Left - 18, Input.Bottom - 3, 16, 10)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        DrawSRect = New Rectangle(0, 5, 18, 15)
        DrawDRect = New Rectangle(Input.Left - 18, Input.Top - 1, 18, Input.Height - 2)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        DrawSRect = New Rectangle(0, 0, 20, 6)
        DrawDRect = New Rectangle(Input.Left - 18, Input.Top - 7, 20, 6)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        DrawSRect = New Rectangle(20, 0, 14, 4)
        DrawDRect = New Rectangle(Input.Left + 2, Input.Top - 7, Input.Width + 18, 4)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        DrawSRect = New Rectangle(31, 0, 7, 6)
        DrawDRect = New Rectangle(Input.Right + 20, Input.Top - 7, 7, 6)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        DrawSRect = New Rectangle(31, 4, 7, 20)
        DrawDRect = New Rectangle(Input.Right + 20, Input.Top - 1, 7, Input.Height + 2)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        DrawSRect = New Rectangle(31, 23, 7, 6)
        DrawDRect = New Rectangle(Input.Right + 20, Input.Bottom + 1, 7, 6)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)


        DrawSRect = New Rectangle(14, 22, 20, 7)
        DrawDRect = New Rectangle(Input.Left - 2, Input.Bottom, Input.Width + 22, 7)
        g.DrawImage(My.Resources.speechbubble, DrawDRect, DrawSRect, GraphicsUnit.Pixel)

        ' Finally a white rectangle 4 pixels larger than the input box on each side covers the
        ' inner part of the bubble, leaving only its outline visible.
        DrawDRect = New Rectangle(Input.Left - 4, Input.Top - 4, Input.Width + 28, Input.Height + 8)
        g.FillRectangle(Brushes.White, DrawDRect)

    End Sub

    ''' <summary>
    ''' Lays out the input box, history and top buttons from the client size. The input box keeps
    ''' its height within 90 and ClientHeight - 140 and is anchored 22 pixels above the bottom. With
    ''' a 400-pixel client and a 90-pixel input box, the input top is 288 and the history spans from
    ''' Y = 60 to Y = 260.
    ''' </summary>
    Private Sub FacebookIMWindow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Input.Left = 152
        Input.Width = Me.ClientRectangle.Width - Input.Left - 38

        Dim InputHeight As Long = Input.Height
        If InputHeight < 90 Then InputHeight = 90
        ' The upper bound is applied after the lower one, so on a very short window the input box
        ' can end up below 90 pixels.
        If InputHeight > Me.ClientRectangle.Height - 140 Then InputHeight = Me.ClientRectangle.Height - 140
        Input.Height = CInt(InputHeight)

        RefreshInputTop()

        History.Left = 150
        History.Width = Me.ClientRectangle.Width - History.Left
        History.Top = 60

        RefreshHistorySize()

        ' MDButton is still Nothing if Resize is raised during InitializeComponent, so button
        ' layout waits until the constructor has created the buttons.
        If Me.MDButton IsNot Nothing Then
            Me.MDButton.Y = 8
            Me.MDButton.X = Me.ClientRectangle.Width - Me.MDButton.Width - 8

            Me.FBButton.Y = 8
            Me.FBButton.X = Me.MDButton.X - Me.FBButton.Width - 8

            Me.ContactNameLabel.Width = Me.FBButton.X - Me.ContactNameLabel.X - DPOffsetX
        End If

        ' The minimize and restore test only runs for real Resize events; calls made by hand pass
        ' Nothing and skip it.
        If TypeOf sender Is Form Then
            Dim frm As Form = CType(sender, Form)
            If frm IsNot Nothing Then

                If frm.WindowState = FormWindowState.Minimized Then
                    Restore = True
                End If
                If frm.WindowState = FormWindowState.Normal And Restore = True Then
                    Restore = False
                    History.SelectionStart = History.Text.Length
                    History.ScrollToCaret()
                End If
            End If
        End If

        'Scroll to Bottom
        History.SelectionStart = History.TextLength
        History.ScrollToCaret()


        Invalidate()
    End Sub

    Private Shared Sub RTBReplaceEmoticons(ByVal rtbox As MyExtRichTextBox.MyExtRichTextBox, ByVal text() As String, ByVal Start As Integer, ByVal image As Image)
        Dim FoundIndex As Integer
        Try
            For Each s As String In text
                FoundIndex = rtbox.Text.IndexOf(s, Start)
                While (FoundIndex > -1)
                    rtbox.Select(FoundIndex, s.Length)
                    If FoundIndex > 4 Then
                        Dim before As String = rtbox.Text.Substring(FoundIndex - 4, 4).ToLower
                        If before = "http" Or before = "ttps" Then
                            Start = FoundIndex + 5
                            FoundIndex = rtbox.Text.IndexOf(s, Start)
                            Continue While
                        End If
                    End If
                    rtbox.InsertImage(image)
                    FoundIndex = rtbox.Text.IndexOf(s, FoundIndex + s.Length)
                End While
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns *text* into bold text from position start onward and removes the asterisk markers. For
    ''' "x *hi* y", StartIndex = 2 and EndIndex = 5; "hi" and the closing marker are made bold, then
    ''' the marker at 5 is removed before the one at 2, so index 2 is still correct when it is used.
    ''' Because the removed markers no longer exist, the next search from the same start finds the
    ''' next pair. A pair with nothing between them ("**") is skipped, and at most about 1000 pairs
    ''' are processed.
    ''' </summary>
    Private Shared Sub ParseBold(ByVal textBox As MyExtRichTextBox.MyExtRichTextBox, ByVal start As Integer)
        Try
            Dim failsafe As Integer = 0
            ' The box is made writable for the marker removals and set read-only again in Finally,
            ' even if an edit throws.
            textBox.ReadOnly = False
            Do
                If start > textBox.TextLength Then Exit Do
                Dim StartIndex, EndIndex As Integer
                StartIndex = textBox.Text.IndexOf("*", start)
                If StartIndex < 0 Then Exit Do
                EndIndex = textBox.Text.IndexOf("*", StartIndex + 1)
                If EndIndex < 0 Then Exit Do
                If (EndIndex - StartIndex) = 1 Then
                    start = EndIndex
                    Continue Do
                End If
                textBox.Select(StartIndex + 1, EndIndex - StartIndex)
                textBox.SelectionFont = New Drawing.Font(textBox.SelectionFont, textBox.SelectionFont.Style Or Drawing.FontStyle.Bold)
                textBox.Select(EndIndex, 1)
                textBox.SelectedRtf = ""
                textBox.Select(StartIndex, 1)
                textBox.SelectedRtf = ""

                failsafe += 1
                If failsafe > 1000 Then Exit Do
            Loop
        Catch ex As Exception
        Finally
            textBox.ReadOnly = True
        End Try
    End Sub

    ''' <summary>
    ''' Same algorithm as ParseBold, using underscores as markers and applying underline: each
    ''' _text_ pair from position start onward is underlined and both markers are removed, the
    ''' closing one first.
    ''' </summary>
    Private Shared Sub ParseUnderline(ByVal textBox As MyExtRichTextBox.MyExtRichTextBox, ByVal start As Integer)
        Try
            Dim failsafe As Integer = 0
            textBox.ReadOnly = False
            Do
                If start > textBox.TextLength Then Exit Do
                Dim StartIndex, EndIndex As Integer
                StartIndex = textBox.Text.IndexOf("_", start)
                If StartIndex < 0 Then Exit Do
                EndIndex = textBox.Text.IndexOf("_", StartIndex + 1)
                If EndIndex < 0 Then Exit Do
                If (EndIndex - StartIndex) = 1 Then
                    start = EndIndex
                    Continue Do
                End If
                textBox.Select(StartIndex + 1, EndIndex - StartIndex)
                textBox.SelectionFont = New Drawing.Font(textBox.SelectionFont, textBox.SelectionFont.Style Or Drawing.FontStyle.Underline)
                textBox.Select(EndIndex, 1)
                textBox.SelectedRtf = ""
                textBox.Select(StartIndex, 1)
                textBox.SelectedRtf = ""

                failsafe += 1
                If failsafe > 1000 Then Exit Do
            Loop
        Catch ex As Exception
        Finally
            textBox.ReadOnly = True
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the image for a recognised emoticon word at the current caret of the history box.
    ''' Words with no matching case insert nothing, so callers check IsEmoticon first.
    ''' </summary>
    Private Shared Sub InsertEmoticon(ByVal textBox As MyExtRichTextBox.MyExtRichTextBox, ByVal text As String)
        Select Case text
            Case "<("")" : textBox.InsertImage(FacebookChat.Properties.Resources.penguin)
            Case ":|]" : textBox.InsertImage(FacebookChat.Properties.Resources.robot)
            Case ">:(", ">:-(", ":@" : textBox.InsertImage(FacebookChat.Properties.Resources.grumpy)
            Case "O:)", "O:-)" : textBox.InsertImage(FacebookChat.Properties.Resources.angel)
            Case "(^^^)" : textBox.InsertImage(FacebookChat.Properties.Resources.shark)
            Case ";-)", ";)" : textBox.InsertImage(FacebookChat.Properties.Resources.wink)
            Case ":-D", ":D", "=D" : textBox.InsertImage(FacebookChat.Properties.Resources.grin)
            Case "o.O", "O.o" : textBox.InsertImage(FacebookChat.Properties.Resources.confused)
            Case ":'(" : textBox.InsertImage(FacebookChat.Properties.Resources.cry)
            Case ":3" : textBox.InsertImage(FacebookChat.Properties.Resources.curlylips)
            Case "3:)", "3:-)", "(6)" : textBox.InsertImage(FacebookChat.Properties.Resources.devil)
            Case ":-O", ":O", ":-o", ":o" : textBox.InsertImage(FacebookChat.Properties.Resources.gasp)
            Case "8-)", "8)", "B-)", "B)" : textBox.InsertImage(FacebookChat.Properties.Resources.glasses)
            Case ":-D", ":D", "=D", ":>" : textBox.InsertImage(FacebookChat.Properties.Resources.grin)
            Case "<3", "(L)", "(l)" : textBox.InsertImage(FacebookChat.Properties.Resources.heart)
            Case "^_^" : textBox.InsertImage(FacebookChat.Properties.Resources.kiki)
            Case ":-*", ":*", "(K)", "(k)" : textBox.InsertImage(FacebookChat.Properties.Resources.kiss)
            Case ":)", ":-)", "=)", ":]" : textBox.InsertImage(FacebookChat.Properties.Resources.smile)
            Case "-_-" : textBox.InsertImage(FacebookChat.Properties.Resources.squint)
            Case "8-|", "B-|", "B|", "8|", "(H)", "(h)" : textBox.InsertImage(FacebookChat.Properties.Resources.sunglasses)
            Case ":-P", ":P", ":-p", ":p", "=P" : textBox.InsertImage(FacebookChat.Properties.Resources.tongue)
            Case ":/", ":-/", ":\", ":-\", ":s", ":S" : textBox.InsertImage(FacebookChat.Properties.Resources.unsure)
            Case ";-)", ";)" : textBox.InsertImage(FacebookChat.Properties.Resources.wink)
            Case ":(", ":-(", ":[", "=(" : textBox.InsertImage(FacebookChat.Properties.Resources.frown)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Word-level test used by AddMessage; it covers the same strings that InsertEmoticon handles,
    ''' and only whole space-separated words are compared.
    ''' </summary>
    Private Shared Function IsEmoticon(ByVal text As String) As Boolean
        Select Case text
            Case "<("")" : Return True
            Case ":|]" : Return True
            Case ">:(", ">:-(", ":@" : Return True
            Case "O:)", "O:-)" : Return True
            Case "(^^^)" : Return True
            Case ";-)", ";)" : Return True
            Case ":-D", ":D", "=D" : Return True
            Case "o.O", "O.o" : Return True
            Case ":'(" : Return True
            Case ":3" : Return True
            Case "3:)", "3:-)", "(6)" : Return True
            Case ":-O", ":O", ":-o", ":o" : Return True
            Case "8-)", "8)", "B-)", "B)" : Return True
            Case ":-D", ":D", "=D", ":>" : Return True
            Case "<3", "(L)", "(l)" : Return True
            Case "^_^" : Return True
            Case ":-*", ":*", "(K)", "(k)" : Return True
            Case ":)", ":-)", "=)", ":]" : Return True
            Case "-_-" : Return True
            Case "8-|", "B-|", "B|", "8|", "(H)", "(h)" : Return True
            Case ":-P", ":P", ":-p", ":p", "=P" : Return True
            Case ":/", ":-/", ":\", ":-\", ":s", ":S" : Return True
            Case ";-)", ";)" : Return True
            Case ":(", ":-(", ":[", "=(" : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' The ID is the constant passed to GetFile in the constructor. The old image is disposed
    ''' before it is replaced, and other IDs are ignored.
    ''' </summary>
    Private Sub ResourceManager_GotResource(ByVal strUrl As String, ByVal ID As Long) Handles ResourceManager.GotResource
        'Raised when a profile pic is complete.

        Select Case ID
            Case User_Small_Picture
                If UserImage IsNot Nothing Then UserImage.Dispose()
                UserImage = Me.ResourceManager.ImageFromURL(strUrl)
                Me.Invalidate()
            Case Contact_Small_Picture
                If ContactImage IsNot Nothing Then ContactImage.Dispose()
                ContactImage = Me.ResourceManager.ImageFromURL(strUrl)
                Me.Invalidate()
        End Select
    End Sub

    ''' <summary>
    ''' Messages sent from this window's input box, keyed by ID, so their echo through MessageSent
    ''' is not shown a second time.
    ''' </summary>
    Private SentMessageList As New Dictionary(Of Long, FacebookChat.Messages.SendMessage)
    ''' <summary>
    ''' Reports a message that went out to this contact. If it was sent from this window it is only
    ''' removed from SentMessageList, because Enter already displayed it. A message sent from
    ''' elsewhere is shown as an outgoing message.
    ''' </summary>
    Protected Friend Sub MessageSent(ByVal Message As SentMessage)
        Try
            If SentMessageList.Count > 0 Then
                If SentMessageList.ContainsKey(Message.ID) Then
                    'We sent this message from this window.
                    SentMessageList.Remove(Message.ID)
                    Exit Sub
                End If
            End If

            Dim m As New SendMessage(Message.To, Message.MessageText)
            AddMessage(m, False)
        Catch ex As Exception
            MsgBox("Message received exception: " & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' LastWasReceived and LastWasSent record the direction of the previous history entry;
    ''' AddMessage omits the name-and-time header when the next message has the same direction
    ''' within the same minute.
    ''' </summary>
    Private FirstMessage As Boolean = True
    Private LastWasReceived As Boolean = False
    Private LastWasSent As Boolean = False
    ''' <summary>
    ''' True while received messages are still unacknowledged because the window was in the
    ''' background; Activated clears it.
    ''' </summary>
    Private WaitingMessages As Boolean
    Private LastMessageID As Long = -1
    ''' <summary>
    ''' Hides the typing indicator, then either acknowledges the message at once (window in the
    ''' foreground) or starts flashing and raises an alert or sound according to the settings. It
    ''' then shows the window if it is hidden and adds the text to the history as a received
    ''' message.
    ''' </summary>
    Protected Friend Sub MessageReceived(ByVal Message As FacebookChat.Messages.ReceivedMessage)
        Try
            If Me.TypingAnimation.Visible Then
                Me.TypingAnimation.Visible = False
            End If

            If Message Is Nothing Then Return
            LastMessageID = Message.ID

            If Not IsForeground Then
                'Flash and Play Chat Received
                WaitingMessages = True
                tmrFlash.Start()
                If CurrentUser.Settings.FBAlert_MessageReceived Then
                    ' FBSounds 0 and 1 give an alert with the sound file, 2 gives an alert without
                    ' sound, and other values give no alert in this branch.
                    Select Case CurrentUser.Settings.FBSounds
                        Case 0, 1
                            mMain.Alerts.ShowFacebookAlert(Me.Contact, Language.EventLog("SentMessage", "Sent you a message"), MDMain.DataPath & "\Facebook\type.wav")
                        Case 2
                            mMain.Alerts.ShowFacebookAlert(Me.Contact, Language.EventLog("SentMessage", "Sent you a message"), Nothing)
                    End Select
                Else
                    Select Case CurrentUser.Settings.FBSounds
                        Case 0, 1
                            Helpers.PlayWav(MDMain.DataPath & "\Facebook\type.wav")
                    End Select
                End If
            Else
                'Automatically Acknowledge message
                mMain.FBChat.Messages.Acknowledge(Me.Contact)
            End If

            If Not Me.Visible Then Me.Visible = True
            ' The received text is wrapped in a SendMessage addressed to the contact only so that
            ' AddMessage can take it; Received = True selects the contact's name and color.
            Dim m As New SendMessage(Me.Contact, Message.MessageText)
            AddMessage(m, True)
        Catch ex As Exception
            MsgBox("Message received exception: " & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Protected Friend Sub ContactTyping(ByVal Typing As Boolean)
        Try
            TypingAnimation.Visible = Typing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Typing-notification counter: 0 means no "typing" notice is active. The first keystroke sets
    ''' it to 1, and the timer increments it on each tick.
    ''' </summary>
    Private UserTypingStop As Long = 0

    ''' <summary>
    ''' When the counter reaches 8, seven ticks after the first keystroke, a "stopped typing" notice
    ''' is sent and the counter resets. Keystrokes in between do not extend that time.
    ''' </summary>
    Private Sub tmrUserTyping_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrUserTyping.Tick
        UserTypingStop += 1

        If mMain.FBChat Is Nothing Then
            tmrUserTyping.Stop()
            Return
        End If

        If UserTypingStop >= 8 Then
            tmrUserTyping.Stop()
            mMain.FBChat.Messages.SendTyping(Contact, False)
            UserTypingStop = 0
        End If
    End Sub

    ''' <summary>
    ''' Sends "typing" only on the first keystroke of a burst, that is, while the counter is 0;
    ''' later keystrokes do nothing until the timer or Enter resets the counter.
    ''' </summary>
    Protected Friend Sub SendUserTyping()
        Try
            If mMain.FBChat Is Nothing Then Return
            If UserTypingStop = 0 Then
                UserTypingStop = 1
                tmrUserTyping.Start()
                mMain.FBChat.Messages.SendTyping(Contact, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Time of the last header reset; AddMessage compares the current time with it to decide
    ''' whether a new header is needed.
    ''' </summary>
    Private LastMessageTime As DateTime = Date.Now
    ''' <summary>
    ''' Appends a red bold notice, a bullet and the failed text. Both grouping flags are then
    ''' cleared so the next message gets a fresh sender header.
    ''' </summary>
    Protected Friend Sub MessageFailed(ByVal Message As FacebookChat.Messages.SendMessage)
        Try
            Dim Color As Color = Color.FromArgb(255, 255, 0, 0)

            Dim Text As String = Language.Facebook("MessageFailed", "The following message failed to send:") & vbNewLine
            AppendText(Text, Color, New Font(Me.Font.Name, 10, FontStyle.Bold), 0, 2)

            History.InsertImage(FacebookChat.Properties.Resources.bullet)

            Text = Message.MessageText & vbNewLine
            AppendText(Text, Color.Black, New Font(Me.Font.Name, 10, FontStyle.Regular), 0, 3)

            LastWasReceived = False
            LastWasSent = False

            If Not Me.Visible Then Me.Visible = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends one message to the history: an optional bold "Name (time):" header in the sender's
    ''' color, then a bullet, then the text word by word with emoticons turned into images. After
    ''' that, *bold* and _underline_ markers in that message are converted, and a newline ends the
    ''' entry.
    ''' </summary>
    Private Sub AddMessage(ByVal Message As FacebookChat.Messages.SendMessage, ByVal Received As Boolean)
        Try
            History.BeginUpdate()

            Dim Color As Color

            If Received Then
                Color = Color.FromArgb(255, &H52, &H6E, &HA6)
            Else
                Color = Color.FromArgb(255, 84, 84, 84)
            End If

            Dim sender As String
            If Received Then
                sender = Contact.FirstName
            Else
                If mMain.FBChat IsNot Nothing Then
                    sender = mMain.FBChat.User.FirstName
                Else
                    sender = Language.Facebook("MessageFailed", "The following message failed to send:") & vbNewLine
                End If
            End If

            Me.History.SuspendLayout()
            ' A new header is forced when the clock minute increases or a full minute has passed.
            ' For example, messages at 10:05:50 and 10:06:10 are only 20 seconds apart but get
            ' separate headers because the minute went from 5 to 6.
            Dim ts As TimeSpan = Date.Now - LastMessageTime

            Dim Minute As Integer = Date.Now.Minute
            Dim OldMinute As Integer = LastMessageTime.Minute

            If Minute > OldMinute Then
                LastWasReceived = False
                LastWasSent = False
                LastMessageTime = Date.Now
            End If

            If ts.TotalMinutes >= 1 Then
                LastWasReceived = False
                LastWasSent = False
                LastMessageTime = Date.Now
            End If

            sender = String.Format("{0} ({1}):", sender, Date.Now.ToShortTimeString) & vbNewLine

            ' The header is skipped only when this message has the same direction as the previous
            ' one and neither reset above happened.
            If (LastWasReceived And Received) Or (LastWasSent And Not Received) Then
                'Same message.. nothing to change.
            Else
                If Received Then
                    Me.AppendText(sender, Color, New Font(Me.Font.Name, 10, FontStyle.Bold), 0, 2)
                Else
                    Me.AppendText(sender, Color, New Font(Me.Font.Name, 10, FontStyle.Bold), 0, 2)
                End If
            End If

            Me.History.InsertImage(FacebookChat.Properties.Resources.bullet)
            ' Recorded after the bullet, so ParseBold and ParseUnderline only touch this message's
            ' text and not earlier history.
            Dim MessageStart As Integer = Me.History.TextLength

            Dim SingleWords() As String
            Dim ShowEmoticons As Boolean = False

            SingleWords = Message.MessageText.Split(" "c)
            If CurrentUser.Settings IsNot Nothing Then
                ' Emoticons become images only when the user setting is on and the history box
                ' reports that it can show images.
                ShowEmoticons = CurrentUser.Settings.FacebookEmoticons And History.ShowsImages
            End If

            Dim WordFont As New Font(Me.Font.Name, 10, FontStyle.Regular)
            For wordIndex As Integer = 0 To UBound(SingleWords)
                If ShowEmoticons And IsEmoticon(SingleWords(wordIndex)) Then
                    InsertEmoticon(History, SingleWords(wordIndex))
                Else
                    Me.AppendText(SingleWords(wordIndex), Color.Black, WordFont, 0, 0)
                End If
                ' The spaces removed by Split are added back between words but not after the last
                ' one.
                If wordIndex <> UBound(SingleWords) Then Me.AppendText(" ", Color.Black, WordFont, 0, 0)

            Next

            ParseBold(History, MessageStart)
            ParseUnderline(History, MessageStart)

            Me.AppendText(vbNewLine, Color.Black, New Font(Me.Font.Name, 10, FontStyle.Regular), 0, 3)

            Me.History.EndUpdate()
            Me.History.Invalidate()

            'Scroll to Bottom
            History.SelectionStart = History.Text.Length
            History.ScrollToCaret()

            ' Set only after a successful append; the Catch block still calls EndUpdate so that a
            ' failed message does not leave the history box stuck in update mode.
            LastWasReceived = Received
            LastWasSent = Not Received
        Catch ex As Exception
            Me.History.EndUpdate()
            MsgBox("Add message exception: " & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Appends text to the history and formats only the appended range: indent, font, color and a
    ''' vertical character offset in pixels. It then moves the caret to the end and scrolls there.
    ''' Headers use an offset of 2 and the final newline of a message uses 3.
    ''' </summary>
    Private Sub AppendText(ByVal [Text] As String, ByVal Color As Color, ByVal Font As Font, ByVal Indent As Integer, ByVal Offset As Integer)
        Try
            Dim startLength As Integer = History.TextLength
            History.AppendText([Text])
            History.Select(startLength, [Text].Length)
            History.SelectionIndent = Indent
            History.SelectionFont = Font
            History.SelectionColor = Color
            History.SelectionCharOffset = Offset
            History.Select(History.Text.Length, 0)
            History.ScrollToCaret()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Escape closes the window. Any other key is suppressed unless Control is held, so only
    ''' Control shortcuts such as copying reach the history box; when the box is empty every key is
    ''' suppressed.
    ''' </summary>
    Private Sub History_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles History.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        Else
            If History.TextLength = 0 Then
                e.SuppressKeyPress = True
            End If

            If Not e.Control Then
                e.SuppressKeyPress = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shift combinations return first, so Shift+Enter never sends. Ctrl+B and Ctrl+U wrap the
    ''' selection in markers. For "hello" with "ell" selected (start 1, length 3), Ctrl+B gives
    ''' "h*ell*o" with the caret at 6, just after the closing asterisk. Any other key counts as
    ''' typing.
    ''' </summary>
    Private Sub Input_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Input.KeyDown
        Try
            If e.Shift Then Return
            If e.KeyCode = Keys.Escape Then
                Me.Close()

            ElseIf e.Control And e.KeyCode = Keys.B Then
                'Bold
                Dim str As String = Input.Text
                ' The closing marker is inserted first so that SelectionStart still points at the
                ' right place for the opening one.
                str = str.Insert(Input.SelectionStart + Input.SelectionLength, "*")
                str = str.Insert(Input.SelectionStart, "*")
                Dim s As Integer = Input.SelectionStart
                Dim l As Integer = Input.SelectionLength
                Input.Text = str
                Input.Select(s + l + 2, 0)
            ElseIf e.Control And e.KeyCode = Keys.U Then
                'Underline
                Dim str As String = Input.Text
                str = str.Insert(Input.SelectionStart + Input.SelectionLength, "_")
                str = str.Insert(Input.SelectionStart, "_")

                Dim s As Integer = Input.SelectionStart
                Dim l As Integer = Input.SelectionLength
                Input.Text = str
                Input.Select(s + l + 2, 0)
            ElseIf e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
                If Input.Text.Length > 0 Then
                    Dim m As SendMessage = New SendMessage(Me.Contact, Input.Text)
                    ' The message is added to SentMessageList before it is sent, so its echo
                    ' through MessageSent is recognised and not shown twice.
                    SentMessageList.Add(m.ID, m)

                    AddMessage(m, False)
                    If mMain.FBChat IsNot Nothing Then
                        mMain.FBChat.Messages.Send(m)
                    End If

                    ' Sending ends the typing burst, so the next keystroke sends a new "typing"
                    ' notice.
                    tmrUserTyping.Stop()
                    UserTypingStop = 0
                    Input.Text = Nothing
                End If
                ' Enter is always suppressed, even on empty input, so it never adds a line break
                ' to the input box.
                e.SuppressKeyPress = True
                e.Handled = True
            Else
                Me.SendUserTyping()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each tick calls FlashWindow with bInvert True, which toggles the window's flash state.
    ''' Activated calls FlashWindow with False and stops this timer.
    ''' </summary>
    Private Sub tmrFlash_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrFlash.Tick
        FlashWindow(Me.Handle, True)
    End Sub

    ''' <summary>
    ''' With phishing protection on, the link goes to frmURLCheck; otherwise it opens directly. If
    ''' either path throws, the link is opened directly.
    ''' </summary>
    Private Sub History_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles History.LinkClicked
        Dim strURL As String = e.LinkText

        Try
            If CurrentUser.Settings.PhishingProtection Then
                Dim checker As frmURLCheck = New frmURLCheck(mMain)
                checker.strURL = strURL
                checker.Check()
            Else
                Helpers.OpenURL(strURL)
            End If
        Catch ex As Exception
            Helpers.OpenURL(strURL)
        End Try
    End Sub

    Private Sub Input_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Input.KeyPress
        ' Character 1 is what Ctrl+A produces in a key press, so Ctrl+A selects all of the input
        ' text.
        If e.KeyChar = Convert.ToChar(1) Then
            CType(sender, TextBox).SelectAll()
            e.Handled = True
        End If
    End Sub

    Private Sub FacebookIMWindow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub

    Private Sub History_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

    Private Sub FBButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FBButton.Click
        ' Sets the shared menu item's text to "Sign out" before the Facebook menu opens.
        mMain.SignInOutToolStripMenuItem.Text = Language.Menu("SignOut", "Sign out")

        ' The menu opens at the mouse position, converted to the button's own coordinates.
        Dim p As Point = FBButton.PointToClient(System.Windows.Forms.Cursor.Position)
        mMain.FacebookMenuStrip.Show(FBButton.AsControl, p)
    End Sub

    Private Sub MDButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MDButton.Click
        Dim p As Point = Me.MDButton.PointToClient(System.Windows.Forms.Cursor.Position)
        mMain.TrayMenuStrip.Show(Me.MDButton.AsControl, p)
    End Sub


    Private Sub History_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Switches to the vertical-resize cursor while the pointer is over the grip strip or a drag is
    ''' in progress. While dragging, it sets the input height from the mouse Y: with a 400-pixel
    ''' client and the mouse at Y = 250, the height is 400 - 250 - 35 = 115, and the input top
    ''' becomes 263, which keeps the grip strip under the pointer.
    ''' </summary>
    Private Sub FacebookIMWindow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If MouseInResize() Or InputResize Then
            If Me.Cursor <> Cursors.SizeNS Then
                Me.Cursor = Cursors.SizeNS
                Invalidate()
            End If
        ElseIf Me.Cursor = Cursors.SizeNS Then
            Me.Cursor = Nothing
            Invalidate()
        End If

        If InputResize Then
            Dim newHeight As Long = Me.ClientRectangle.Height - Me.PointToClient(Control.MousePosition).Y - 35
            ' The maximum is applied before the minimum, so the 90-pixel minimum wins on a very
            ' short window.
            If newHeight > Me.ClientRectangle.Height - 140 Then newHeight = Me.ClientRectangle.Height - 140
            If newHeight < 90 Then newHeight = 90

            ' Unchanged heights return early so a drag does not re-lay out and repaint the window
            ' on every mouse move.
            If Input.Height = newHeight Then Return
            SuspendLayout()
            Input.SuspendLayout()
            Input.Height = CInt(newHeight)

            RefreshInputTop()
            RefreshHistorySize()

            Input.ResumeLayout()
            History.Invalidate()
            Invalidate()

            ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Fills the space between the history top and the input box, leaving 50 pixels for the grip
    ''' strip and bubble border; it must run after the input height changes.
    ''' </summary>
    Private Sub RefreshHistorySize()
        History.Height = Me.ClientRectangle.Height - History.Top - Input.Height - 50
    End Sub

    ''' <summary>
    ''' Keeps the input box's bottom 22 pixels above the client bottom; History and the grip strip
    ''' are both positioned from the result.
    ''' </summary>
    Private Sub RefreshInputTop()
        Input.Top = Me.ClientRectangle.Height - Input.Height - 22
    End Sub

    ''' <summary>
    ''' True when the pointer lies strictly inside the grip strip: within the input box
    ''' horizontally, and between 15 and 10 pixels above its top.
    ''' </summary>
    Private Function MouseInResize() As Boolean
        Dim MovePoint As Point = Me.PointToClient(Control.MousePosition)
        If MovePoint.X > Input.Left And MovePoint.X < Input.Right Then
            If MovePoint.Y > Input.Top - 15 And MovePoint.Y < Input.Top - 10 Then
                Return True
            End If
        End If
        Return False
    End Function

    Private InputResize As Boolean

    ''' <summary>
    ''' Starts a drag only when the press lands on the grip strip. MouseMove is called at once, with
    ''' arguments it does not use, to switch the cursor, and Update repaints the grip in its
    ''' highlighted state.
    ''' </summary>
    Private Sub FacebookIMWindow_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If MouseInResize() Then
            InputResize = True
            FacebookIMWindow_MouseMove(Nothing, Nothing)
            Me.Update()
        End If
    End Sub

    ''' <summary>
    ''' Ends any drag and restores the default cursor so the grip is drawn normally again.
    ''' </summary>
    Private Sub FacebookIMWindow_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If InputResize Then
            Me.Cursor = Nothing
            Invalidate()
        End If
        InputResize = False
    End Sub

    Private Sub EmoticonButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmoticonButton.Click
        Dim p As Point = EmoticonButton.PointToClient(System.Windows.Forms.Cursor.Position)
        emoticonsMenu.Show(EmoticonButton.AsControl, p)
    End Sub

    Private Sub BoldButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoldButton.Click
        InsertKey("*")
    End Sub

    ''' <summary>
    ''' Wraps the selection, or the caret position, in a pair of markers. Nothing is inserted when
    ''' the selection already starts or ends with the marker, or when the character just before the
    ''' selection or its last character is the marker. With no selection the caret lands between the
    ''' markers, for example at 6 in "hello**". With a selection it lands after the closing marker.
    ''' </summary>
    Private Sub InsertKey(ByVal key As String)
        Try
            If Input.SelectedText.StartsWith(key) Or Input.SelectedText.EndsWith(key) Then Return
            ' These checks run only when the selection starts after the first character and before
            ' the end of the text, so the Substring calls stay within range.
            If Input.TextLength > 0 And Input.TextLength > Input.SelectionStart And Input.SelectionStart > 0 Then
                If Input.Text.Substring(Input.SelectionStart - 1, 1) = key Or Input.Text.Substring(Input.SelectionStart + Input.SelectionLength - 1, 1) = key Then
                    Return
                End If
            End If
            Dim str As String = Input.Text
            str = str.Insert(Input.SelectionStart + Input.SelectionLength, key)
            str = str.Insert(Input.SelectionStart, key)

            Dim s As Integer = Input.SelectionStart
            Dim l As Integer = Input.SelectionLength
            Input.Text = str
            If l = 0 Then
                Input.Select(s + 1, 0)
            Else
                Input.Select(s + l + 2, 0)
            End If
            Input.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UnderlineButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnderlineButton.Click
        InsertKey("_")
    End Sub
End Class
