' Shows a borderless, layered, always-on-top notification window for a messenger contact or a
' Facebook contact, taking every image and its layout from the chosen skin folder. ShowAlert
' places the window in a screen corner slot given by iRegion, calls Redraw, shows the window
' without activating it and starts tmrClose so the alert closes after the user's alert duration.
' Redraw builds one bitmap from the background, buttons, picture, frame, status icon and text,
' then pushes it with UpdateLayeredWindow. Each change to a hover flag, each pin toggle and each
' downloaded Facebook picture leads to a full redraw. On close, a pinned alert writes its position
' and skin back to its Contact and leaves the pinned list, while an unpinned alert raises
' AlertClose.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports FacebookChat

Partial Public Class Alert
    ''' <summary>
    ''' Source of the icon, the skin folder path, the pinned-contact list and the Facebook IM
    ''' windows.
    ''' </summary>
    Public mMain As MDMain
    ''' <summary>
    ''' Recreated from the skin at the start of each Redraw and disposed in its Finally block, so it
    ''' only holds an image while Redraw runs.
    ''' </summary>
    Dim bBackground As Bitmap
    ''' <summary>
    ''' Either Contact or FBContact may be Nothing, and Redraw checks each one. If both are set, the
    ''' Facebook values replace the frame and status icon, and both names are drawn in the same
    ''' rectangle.
    ''' </summary>
    Public Contact As Contact
    Public FBContact As FacebookContact
    ''' <summary>
    ''' Text drawn in the event font beneath the contact name.
    ''' </summary>
    Public strEvent As String
    ''' <summary>
    ''' Name of a subfolder under AlertSkinsPath. Files missing from it are taken from the Default
    ''' folder.
    ''' </summary>
    Public strSkin As String
    ''' <summary>
    ''' Decides whether closing saves the pin position, whether tmrClose may close the alert, and
    ''' which pin image is drawn.
    ''' </summary>
    Public bPinned As Boolean
    Private WithEvents ResourceManager As FBResourceManager
    Dim bMouseInClose As Boolean
    Dim bMouseInPin As Boolean
    Dim bMouseInMove As Boolean
    ''' <summary>
    ''' Set when the pin button of an already pinned alert is clicked. The next mouse leave then
    ''' unpins the contact.
    ''' </summary>
    Dim bCloseOnMouseOut As Boolean
    ''' <summary>
    ''' Stacking slot counted in background heights from the chosen corner.
    ''' </summary>
    Public iRegion As Integer

    Public Sub New(ByVal main As MDMain)
        mMain = main
        InitializeComponent()
        ResourceManager = New FBResourceManager
    End Sub

    ''' <summary>
    ''' A pinned alert saves its location and skin on the Contact before it is removed from the
    ''' pinned list, so the position outlives the form.
    ''' </summary>
    Private Sub Alert_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If bPinned = True Then
            Contact.PinX = Me.Left
            Contact.PinY = Me.Top
            Contact.Skin = strSkin
            mMain.PinnedContacts.RemovePinnedContactFromList(Me)
        Else
            RaiseEvent AlertClose(Me)
        End If
    End Sub

    ''' <summary>
    ''' Standard Win32 insert-after handles and SWP flags for SetWindowPos.
    ''' </summary>
    Private ReadOnly HWND_BOTTOM As New IntPtr(1)
    Private ReadOnly HWND_NOTOPMOST As New IntPtr(-2)
    Private ReadOnly HWND_TOP As New IntPtr(0)
    Private ReadOnly HWND_TOPMOST As New IntPtr(-1)
    ''' <summary>
    ''' Each flag is a separate bit, so adding them in ShowAlert gives the same result as Or
    ''' (1+2+&amp;H10 = &amp;H13).
    ''' </summary>
    Private ReadOnly SWP_NOSIZE As UInteger = &H1
    Private ReadOnly SWP_NOMOVE As UInteger = &H2
    Private ReadOnly SWP_NOACTIVATE As UInteger = &H10

    ''' <summary>
    ''' Only ShowAlert calls this, to raise the window to topmost without moving, resizing or
    ''' activating it.
    ''' </summary>
    Declare Auto Function SetWindowPos Lib "user32" ( _
       ByVal hWnd As IntPtr, _
       ByVal hWndInsertAfter As IntPtr, _
       ByVal X As Integer, _
       ByVal Y As Integer, _
       ByVal cx As Integer, _
       ByVal cy As Integer, _
       ByVal uFlags As UInteger) As Boolean

    ''' <summary>
    ''' ShowAlert sets the same border style and icon again, so the result does not depend on when
    ''' Load runs.
    ''' </summary>
    Private Sub Alert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        FormBorderStyle = Windows.Forms.FormBorderStyle.None

        Icon = mMain.Icon ' Icon

    End Sub

    Public Event AlertClose(ByVal Alert As Alert)
    ''' <summary>
    ''' Returning True keeps the alert from taking focus away from the window the user is working
    ''' in.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' When blPosition is False, the window keeps its current Left and Top.
    ''' </summary>
    Public Sub ShowAlert(Optional ByVal blPosition As Boolean = True)
        Try
            ' The background is loaded here only to measure it for positioning, and it is disposed
            ' straight afterwards.
            Dim bg As New Bitmap(SkinFile("background"))

            ' Get position
            Dim intPosition As Integer = 0
            ' With no settings, position 0 falls to Case Else, which is the bottom-left corner.
            If CurrentUser.Settings IsNot Nothing Then intPosition = CurrentUser.Settings.AlertPosition

            If blPosition = True Then
                ' Slots at the top grow downward and slots at the bottom grow upward. For example,
                ' with a 100 px background and a working-area bottom of 1040, slot 0 gets Top 940
                ' and slot 1 gets Top 840.
                Select Case intPosition
                    Case 1  ' Top left
                        Me.Left = 6
                        Me.Top = Screen.GetWorkingArea(New Rectangle()).Top + bg.Height * iRegion
                    Case 2  ' Top right
                        ' The right margin is measured from the working area's Width, with 6 px
                        ' kept clear on that side.
                        Me.Left = Screen.GetWorkingArea(New Rectangle()).Width - bg.Width - 6
                        Me.Top = Screen.GetWorkingArea(New Rectangle()).Top + bg.Height * iRegion
                    Case 3  ' Bottom right
                        Me.Left = Screen.GetWorkingArea(New Rectangle()).Width - bg.Width - 6
                        ' iRegion + 1 is used because even slot 0 must sit a full background
                        ' height above Bottom.
                        Me.Top = Screen.GetWorkingArea(New Rectangle()).Bottom - (bg.Height * (iRegion + 1))
                    Case Else   ' Original value
                        Me.Left = 6
                        Me.Top = Screen.GetWorkingArea(New Rectangle()).Bottom - (bg.Height * (iRegion + 1))
                End Select
            End If


            bg.Dispose()

            ' Set the window's style
            FormBorderStyle = Windows.Forms.FormBorderStyle.None
            Icon = mMain.Icon

            ' Draw the window and show it
            Redraw()
            ' SW_SHOWNA shows the window without activating it, which matches
            ' ShowWithoutActivation.
            Win32.ShowWindow(Me.Handle, 8) ' SW_SHOWNA

            ' For TOPMOST
            SetWindowPos(Me.Handle, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE + SWP_NOSIZE + SWP_NOACTIVATE)

            tmrClose.Dispose()
            ' 15 seconds is the default. AlertDuration is in seconds, so a value of 5 gives 5000
            ' ms.
            tmrClose.Interval = 15000
            If Not CurrentUser.Settings Is Nothing Then tmrClose.Interval = CurrentUser.Settings.AlertDuration * 1000
            tmrClose.Start()

        Catch ex As Exception
            ' Any failure, such as a missing Default background, is shown in a message box, and
            ' the timer may then never start.
            MsgBox("Exception on Alert.ShowAlert: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds AlertSkinsPath &amp; skin &amp; "/name.png" and falls back to the Default skin.
    ''' The Default file is not checked, so if it is missing, the later Image.FromFile throws.
    ''' </summary>
    Private Function SkinFile(ByVal strFile As String) As String
        SkinFile = mMain.Alerts.AlertSkinsPath & strSkin & "/" & strFile & ".png"

        If File.Exists(SkinFile) = False Then
            SkinFile = mMain.Alerts.AlertSkinsPath & "Default/" & strFile & ".png"
        End If
    End Function

    ''' <summary>
    ''' Checks only the chosen skin, with no Default fallback. Redraw uses it so that a missing
    ''' status frame falls back to the plain frame.
    ''' </summary>
    Private Function SkinFileExists(ByVal strFile As String) As String
        SkinFileExists = mMain.Alerts.AlertSkinsPath & strSkin & "/" & strFile & ".png"

        Return File.Exists(SkinFileExists)

    End Function
    ''' <summary>
    ''' Builds the path with a backslash, unlike SkinFile. The Default Alert.wav is not checked.
    ''' </summary>
    Public Function SkinWAVFile() As String
        SkinWAVFile = mMain.Alerts.AlertSkinsPath & strSkin & "\Alert.wav"

        If File.Exists(SkinWAVFile) = False Then
            SkinWAVFile = mMain.Alerts.AlertSkinsPath & "Default\Alert.wav"
        End If
    End Function

    ''' <summary>
    ''' The layout file for the skin, falling back to Default\alert.xml when the skin has none.
    ''' </summary>
    Private Function SkinXMLFile() As String
        SkinXMLFile = mMain.Alerts.AlertSkinsPath & strSkin & "\alert.xml"

        If File.Exists(SkinXMLFile) = False Then
            SkinXMLFile = mMain.Alerts.AlertSkinsPath & "Default\alert.xml"
        End If
    End Function
    ''' <summary>
    ''' Composes the whole alert onto a fresh copy of the skin background and hands it to the
    ''' layered window. Any exception is reported in a message box, and the GDI handles are released
    ''' in Finally.
    ''' </summary>
    Public Sub Redraw()
        Dim ScreenDC, hDC, hBitmap, hOldBitmap As IntPtr

        ' If alert.xml is missing or invalid, the empty Catch leaves every layout field at its
        ' default, so all positions are zero and the font names and colors stay Nothing.
        Dim a As New AlertSettings
        Dim xmls As New System.Xml.Serialization.XmlSerializer(GetType(AlertSettings))
        Try
            Using fs As New System.IO.StreamReader(SkinXMLFile())
                a = DirectCast(xmls.Deserialize(fs), AlertSettings)
            End Using
        Catch

        End Try

        ' Reloaded from disk on every call, so earlier hover images and text never build up on the
        ' bitmap.
        bBackground = New Bitmap(SkinFile("background"))
        ' Screen DC plus a compatible memory DC that holds the bitmap for UpdateLayeredWindow.
        ' Both are released in Finally.
        ScreenDC = Win32.GetDC(IntPtr.Zero)
        hDC = Win32.CreateCompatibleDC(ScreenDC)
        hBitmap = IntPtr.Zero
        hOldBitmap = IntPtr.Zero
        Try
            Dim g As Graphics = Graphics.FromImage(bBackground)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
            g.InterpolationMode = Drawing2D.InterpolationMode.High

            ' Close Button
            Dim imgControl As Image
            If bMouseInClose Then
                imgControl = Image.FromFile(SkinFile("close_hover"))
            Else
                imgControl = Image.FromFile(SkinFile("close"))
            End If

            ' The control is sized to its image, so the clickable and hover area matches what is
            ' drawn. The control's mouse events drive bMouseInClose.
            CloseButton.Left = a.CloseButton.X
            CloseButton.Top = a.CloseButton.Y
            CloseButton.Width = imgControl.Width
            CloseButton.Height = imgControl.Height
            g.DrawImage(imgControl, CloseButton.Left, CloseButton.Top, CloseButton.Width, CloseButton.Height)
            imgControl.Dispose()

            ' Pin Button
            If Me.Contact IsNot Nothing Then
                If bPinned = True Then
                    If bMouseInPin Then
                        imgControl = Image.FromFile(SkinFile("pinned_hover"))
                    Else
                        imgControl = Image.FromFile(SkinFile("pinned"))
                    End If
                Else
                    If bMouseInPin Then
                        imgControl = Image.FromFile(SkinFile("pin_hover"))
                    Else
                        imgControl = Image.FromFile(SkinFile("pin"))
                    End If
                End If
                PinButton.Visible = True
                PinButton.Left = a.PinButton.X
                PinButton.Top = a.PinButton.Y
                PinButton.Width = imgControl.Width
                PinButton.Height = imgControl.Height
                g.DrawImage(imgControl, PinButton.Left, PinButton.Top, PinButton.Width, PinButton.Height)
            Else
                PinButton.Visible = False
            End If
            imgControl.Dispose()

            ' Move Button
            If bMouseInMove Then
                imgControl = Image.FromFile(SkinFile("move_hover"))
            Else
                imgControl = Image.FromFile(SkinFile("move"))
            End If
            MoveButton.Left = a.MoveButton.X
            MoveButton.Top = a.MoveButton.Y
            MoveButton.Width = imgControl.Width
            MoveButton.Height = imgControl.Height
            g.DrawImage(imgControl, MoveButton.Left, MoveButton.Top, MoveButton.Width, MoveButton.Height)
            imgControl.Dispose()

            ' Display Picture
            If Not Contact Is Nothing Then
                Contact.DrawDisplayPicture(g, CInt(a.DisplayPicture.X), _
                    CInt(a.DisplayPicture.Y), _
                    CInt(a.DisplayPicture.Width), _
                    CInt(a.DisplayPicture.Height))
            End If

            'Facebook profile picture:
            If Not FBContact Is Nothing AndAlso Not FBContact.ProfilePicSmallSrc Is Nothing Then
                ' A picture is drawn only when the resource manager returns a file and an image
                ' for the URL. The GotResource handler redraws the alert when a resource arrives.
                Dim picFile As String = ResourceManager.GetFile(FBContact.ProfilePicSmallSrc, 0)
                If Not picFile Is Nothing Then
                    Dim dp As Image = ResourceManager.ImageFromPath(picFile)
                    If Not dp Is Nothing Then
                        ' The rectangle starts at the image's own size and is passed to
                        ' Helpers.ResizeRect with the layout width before drawing.
                        Dim r As New Rectangle(CInt(a.DisplayPicture.X), CInt(a.DisplayPicture.Y), dp.Width, dp.Height)
                        Helpers.ResizeRect(r, CLng(a.DisplayPicture.Width))
                        g.DrawImage(dp, r)
                    End If
                End If
            End If

            ' Display Picture Frame
            Dim strFrame As String
            ' The plain frame is kept for statuses that are not listed. A Facebook contact
            ' overrides the messenger status.
            strFrame = "display_picture_frame"
            If Not Contact Is Nothing Then
                Select Case Me.Contact.Status2009
                    Case MessengerDiscovery2.Contact.Statuses.Away
                        strFrame = "display_picture_frame_away"
                    Case MessengerDiscovery2.Contact.Statuses.Busy
                        strFrame = "display_picture_frame_busy"
                    Case MessengerDiscovery2.Contact.Statuses.Online
                        strFrame = "display_picture_frame_available"
                End Select
            End If
            If Not FBContact Is Nothing Then
                Select Case FBContact.Status
                    Case FacebookStatus.Away
                        strFrame = "display_picture_frame_away"
                    Case FacebookStatus.Available
                        strFrame = "display_picture_frame_available"
                End Select
            End If
            ' The frame falls back to the plain one when the skin lacks the status variant, before
            ' SkinFile's Default fallback applies.
            If SkinFileExists(strFrame) = False Then strFrame = "display_picture_frame"

            imgControl = Image.FromFile(SkinFile(strFrame))
            g.DrawImage(imgControl, a.DisplayPictureFrame.X, a.DisplayPictureFrame.Y, imgControl.Width, imgControl.Height)
            imgControl.Dispose()

            ' Status icon
            Dim strStatusIcon As String
            strStatusIcon = "offline"
            If Contact Is Nothing Then
                strStatusIcon = "offline"
            Else
                ' Maps messenger status codes to icon names. For example, "BRB" and "IDL" map to
                ' away, and any unknown code maps to offline.
                Select Case Contact.StatusCode
                    Case "NLN"
                        strStatusIcon = "online"

                    Case "BSY", "PHN"
                        strStatusIcon = "busy"

                    Case "AWY", "BRB", "LUN", "IDL"
                        strStatusIcon = "away"
                    Case Else
                        strStatusIcon = "offline"
                End Select
            End If

            ' Facebook alerts always use the facebook icon, whatever the contact's status.
            If Not FBContact Is Nothing Then strStatusIcon = "facebook"

            imgControl = Image.FromFile(SkinFile(strStatusIcon))
            g.DrawImage(imgControl, a.StatusIcon.X, a.StatusIcon.Y, imgControl.Width, imgControl.Height)
            imgControl.Dispose()

            ' Contact name and alert
            Dim font As Font
            Dim textBrush As SolidBrush
            font = New Font(a.ContactFontName, a.ContactFontSize)
            ' The color is parsed as HTML, so values such as "#RRGGBB" or named colors are
            ' accepted.
            textBrush = New SolidBrush(ColorTranslator.FromHtml(a.ContactFontColor))
            Dim strFormat As New StringFormat
            With strFormat
                ' Only whole lines that fit the layout rectangle are drawn, and text that does not
                ' fit ends with an ellipsis.
                .FormatFlags = StringFormatFlags.LineLimit
                .Trimming = StringTrimming.EllipsisCharacter
            End With

            ' Show contact name or email
            Dim intAlertShowContactBy As Integer = 0
            If CurrentUser.Settings IsNot Nothing Then intAlertShowContactBy = CurrentUser.Settings.AlertShowContactBy
            If Not Contact Is Nothing Then
                If intAlertShowContactBy = 0 Then
                    ' show email
                    g.DrawString(Contact.Email, font, textBrush, a.ContactFontPosition, strFormat)
                Else ' show name
                    If String.IsNullOrEmpty(Contact.DisplayFriendlyName) Then ' friendly name is empty: show email
                        g.DrawString(Contact.Email, font, textBrush, a.ContactFontPosition, strFormat)
                    Else
                        g.DrawString(Contact.DisplayFriendlyName, font, textBrush, a.ContactFontPosition, strFormat)
                    End If
                End If
            End If
            ' Shows the Facebook name, or the ID when the name is empty.
            If Not FBContact Is Nothing Then
                If String.IsNullOrEmpty(FBContact.Name) Then
                    g.DrawString(FBContact.ID, font, textBrush, a.ContactFontPosition, strFormat)
                Else
                    g.DrawString(FBContact.Name, font, textBrush, a.ContactFontPosition, strFormat)
                End If
            End If


            font.Dispose()
            textBrush.Dispose()

            ' Event
            font = New Font(a.EventFontName, a.EventFontSize)
            textBrush = New SolidBrush(ColorTranslator.FromHtml(a.EventFontColor))
            g.DrawString(strEvent, font, textBrush, a.EventFontPosition, strFormat)
            font.Dispose()
            textBrush.Dispose()

            strFormat.Dispose()
            g.Dispose()

            ' Push the bitmap
            hBitmap = bBackground.GetHbitmap(Color.FromArgb(0))

            hOldBitmap = Win32.SelectObject(hDC, hBitmap)

            Dim Sz As New Win32.Size(bBackground.Width, bBackground.Height)

            Dim FromPoint As New Win32.Point(0, 0)

            Dim ToPoint As New Win32.Point(Me.Left, Me.Top)

            Dim Blend As Win32.BLENDFUNCTION
            Blend.BlendOp = Win32.AC_SRC_OVER
            Blend.BlendFlags = 0
            ' 255 adds no extra fade, so only the per-pixel alpha set by AC_SRC_ALPHA decides
            ' transparency.
            Blend.SourceConstantAlpha = 255 'Bitmap = 255, PNG images = 0
            Blend.AlphaFormat = Win32.AC_SRC_ALPHA

            ' Sets both the window's content and its position at ToPoint. This only works because
            ' CreateParams adds WS_EX_LAYERED.
            Win32.UpdateLayeredWindow(Me.Handle, ScreenDC, ToPoint, Sz, hDC, FromPoint, 0, Blend, Win32.ULW_ALPHA)

        Catch ex As Exception
            MsgBox("Exception on Alert.Redraw: " & ex.Message)
        Finally
            ' The old bitmap is selected back into the DC before hBitmap is deleted, because GDI
            ' must not delete a bitmap that is still selected into a DC.
            bBackground.Dispose()
            Win32.ReleaseDC(IntPtr.Zero, ScreenDC)
            If hBitmap <> IntPtr.Zero Then
                Win32.SelectObject(hDC, hOldBitmap)
                Win32.DeleteObject(hBitmap)
            End If
            Win32.DeleteDC(hDC)
        End Try
    End Sub
    ''' <summary>
    ''' When SkinFile is True, the skin's WAV is played with the Default fallback. Otherwise
    ''' FilePath is played if one is given, and nothing plays when it is Nothing.
    ''' </summary>
    Public Sub PlayAlertSound(ByVal FilePath As String, ByVal SkinFile As Boolean)
        If SkinFile = True Then
            Helpers.PlayWav(SkinWAVFile())
        ElseIf FilePath IsNot Nothing Then ' if WAV file is available
            Helpers.PlayWav(FilePath)
        End If
    End Sub

    ''' <summary>
    ''' WS_EX_LAYERED is required for the UpdateLayeredWindow call in Redraw.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams()
            cp.ExStyle = cp.ExStyle Or &H80000 ' WS_EX_LAYERED
            Return cp
        End Get
    End Property

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' A pinned contact is unpinned first, so closing the form also removes it from the pinned
        ' contacts.
        If bPinned = True Then mMain.PinnedContacts.UnPin(Contact)
        Close()
    End Sub


    ''' <summary>
    ''' The hover handlers only flip their flag and redraw, so the matching _hover image appears.
    ''' </summary>
    Private Sub CloseButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.MouseEnter
        bMouseInClose = True
        Redraw()
    End Sub

    Private Sub CloseButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.MouseLeave
        bMouseInClose = False
        Redraw()
    End Sub


    ''' <summary>
    ''' Records where the left button was pressed inside MoveButton. MouseMove uses this offset
    ''' until MouseUp clears the drag.
    ''' </summary>
    Private Sub MoveButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveButton.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then

            'Assigned To Module Level Variable
            IsFormBeingDragged = True

            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Private Sub MoveButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveButton.MouseEnter
        bMouseInMove = True
        Redraw()
    End Sub

    Private Sub MoveButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveButton.MouseLeave
        bMouseInMove = False
        Redraw()
    End Sub

    Private Sub PinButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinButton.MouseEnter
        bMouseInPin = True
        Redraw()
    End Sub

    Private Sub PinButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinButton.MouseLeave
        bMouseInPin = False
        Redraw()
    End Sub

    ''' <summary>
    ''' A middle or right click dismisses the alert, and any other click opens a conversation.
    ''' </summary>
    Private Sub Alert_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Middle Or e.Button = Windows.Forms.MouseButtons.Right Then
            Me.Close()
        Else
            OpenIMWindow()
        End If
    End Sub

    Private Sub Alert_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Stops the auto-close countdown while the pointer is over the alert.
        tmrClose.Dispose()
    End Sub

    Private Sub Alert_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' Restarts the full duration after the pointer leaves, and finishes any unpin that was
        ' requested from a pinned alert.
        tmrClose.Dispose()
        tmrClose.Interval = 15000
        If CurrentUser.Settings IsNot Nothing Then tmrClose.Interval = CurrentUser.Settings.AlertDuration * 1000
        tmrClose.Start()
        If bCloseOnMouseOut Then mMain.PinnedContacts.UnPin(Contact)
    End Sub

    Dim IsFormBeingDragged As Boolean = False
    Dim MouseDownX As Integer
    Dim MouseDownY As Integer

    Private Sub MoveButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveButton.MouseMove

        If IsFormBeingDragged Then
            Dim MousePosition As Point
            MousePosition = New Point()
            ' e is relative to MoveButton, which moves with the form, so the form shifts by the
            ' pointer's offset from the press point. For example, pressing at (10,5) and moving to
            ' (14,3) moves the form by +4, -2.
            MousePosition.X = Me.Location.X + (e.X - MouseDownX)
            MousePosition.Y = Me.Location.Y + (e.Y - MouseDownY)
            Me.Location = MousePosition
            MousePosition = New Point()
        End If
    End Sub

    Private Sub MoveButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveButton.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            IsFormBeingDragged = False
        End If
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        ' Pinned alerts stay open until the user closes them.
        If bPinned = True Then Exit Sub
        Close()
        tmrClose.Dispose()
    End Sub

    ''' <summary>
    ''' On an unpinned alert, this pins the contact, stores the event text and closes this alert. On
    ''' a pinned alert, it only sets the flag so the contact is unpinned on mouse leave. Both paths
    ''' then toggle bPinned and redraw.
    ''' </summary>
    Private Sub PinButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinButton.Click
        If bPinned = True Then
            bCloseOnMouseOut = True ' This code will be reached only in unpinning
        Else
            mMain.PinnedContacts.Pin(Me.Contact.Email)
            mMain.PinnedContacts.UpdateContactEvent(Me.Contact, strEvent)
            Me.Close()
        End If

        bPinned = Not bPinned
        Redraw()
    End Sub

    ''' <summary>
    ''' Adds the messenger contact's email to the alert filter and closes the alert. Facebook
    ''' contacts get a message instead.
    ''' </summary>
    Private Sub DoNotShowAlertsForThisContactToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not Contact Is Nothing Then
            CurrentUser.Settings.AddContactAlertFilter(Contact.Email)
            Close()
        End If


        If Not FBContact Is Nothing Then
            MsgBox("This option is not available for Facebook contacts.")
        End If
    End Sub

    Private Sub OpenIMWindow()
        If Not Contact Is Nothing Then
            WLMAPI.OpenIMWindow(Contact.Email)
        End If
        If Not FBContact Is Nothing Then
            ' The Facebook IM window opens only when the main window's FBWindow and its IMWindows
            ' exist.
            If Not mMain.FBWindow Is Nothing AndAlso Not mMain.FBWindow.IMWindows Is Nothing Then mMain.FBWindow.IMWindows.OpenIMWindow(FBContact)
        End If
    End Sub

    ''' <summary>
    ''' Redraws when the resource manager delivers a resource, so a profile picture that was
    ''' downloading can be drawn.
    ''' </summary>
    Private Sub ResourceManager_GotResource(ByVal strUrl As String, ByVal ID As Long) Handles ResourceManager.GotResource
        Redraw()
    End Sub
End Class
