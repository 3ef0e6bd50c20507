' Hosts the Facebook chat bar that sits with the contact list. It signs a FacebookChat session in
' and out, mirrors online contacts into ContactListView, and routes chat events to the IM windows
' held by IMWindows. Chat-library events can arrive off the UI thread, so each handler that
' touches controls first re-invokes itself through a matching delegate. Sign-in runs FBChatSignIn,
' then FBChat.Login, then SignInProgress, whose LoggedIn case loads profile, height and contacts;
' FBChatSignOut undoes all of it. Mouse handlers share the Resize flags, bMouseDown and
' ShowHighlight, and Paint recomputes iResizeEnd and button positions that those handlers read.
Imports FBStatus = FacebookChat.FacebookStatus
Imports System.Runtime.InteropServices
Imports System.Text

Public Class FacebookWindow

    ''' <summary>
    ''' Path of the user's profile picture on disk, set on LoggedIn from ResourceManager.GetFile and
    ''' replaced by ResourceManager_GotResource; UpdateWLMDPToFacebookProfilePic uses it only once
    ''' the file exists.
    ''' </summary>
    Private UserImagePath As String

    ''' <summary>
    ''' Overlays for the top resize strip: the plain pair is drawn while hovering and the highlight
    ''' pair while dragging. All four stay Nothing when the constructor leaves early, and Paint
    ''' checks each before drawing.
    ''' </summary>
    Private ResizeImage As Image
    Private ResizeHighlightImage As Image
    Private ResizeArrowsImage As Image
    Private ResizeArrowsHighlightImage As Image

    ''' <summary>
    ''' Fills lpRect with the window's bounds in screen coordinates; the side and bottom drag
    ''' branches read the contact-list window's current rectangle with it before calling
    ''' SetWindowPos.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowRect")> _
    Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, _
    ByRef lpRect As RECT) As Boolean
    End Function

    ''' <summary>
    ''' Layout matches the Win32 RECT: four 32-bit edges in Left, Top, Right, Bottom order, so field
    ''' order must not change. Width is Right - Left and height is Bottom - Top.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Moves and sizes a window in one call. The side drags pass flag 16 (SWP_NOACTIVATE) so the
    ''' contact-list window is not activated, while the bottom drag passes 0.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, _
       ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, _
       ByVal Y As Integer, ByVal cx As Integer, _
       ByVal cy As Integer, ByVal uFlags As UInteger) As Boolean
    End Function


    ''' <summary>
    ''' Walks the top-level windows, calling the callback once per handle until it returns False;
    ''' FacebookChatAlreadyOnline uses it with EnumOutput.
    ''' </summary>
    Public Declare Function EnumWindows Lib "user32" (ByVal x As MyDelegateCallBack, ByVal y As Integer) As Integer
    Public Delegate Function MyDelegateCallBack(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean

    ''' <summary>
    ''' Copies up to cch - 1 characters of a window title into lpString; EnumOutput sizes the buffer
    ''' at 255.
    ''' </summary>
    <DllImport("user32", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function GetWindowText(ByVal hwnd As IntPtr, ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer
    End Function

    ''' <summary>
    ''' Handles the private MD_MESSAGE notification, choosing the action from WParam; every message,
    ''' handled or not, still reaches MyBase.WndProc at the end.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case MD_MESSAGE
                Select Case m.WParam
                    Case New IntPtr(FBUI_UPDATEBGCOLOR)
                        ' Before any user email is known, colour updates are dropped and the bar
                        ' keeps its current colour.
                        If CurrentUser.Email Is Nothing Then Return

                        ' Only a changed colour is applied, and open IM windows are given the same
                        ' colour so they match the bar.
                        If BackColor <> RegistrySettings.GetWLMColour(MDMain.Instance) Then
                            BackColor = RegistrySettings.GetWLMColour(MDMain.Instance)
                            If IMWindows IsNot Nothing Then IMWindows.UpdateBGColor(BackColor)
                        End If
                    Case New IntPtr(FBUI_HIDE)
                        Hide()
                    Case New IntPtr(FBUI_MENUHIDE)
                        ' Closes whichever of the two shared popup menus is open; a menu already
                        ' hidden is left alone.
                        If MDMain.Instance.FacebookMenuStrip.Visible Then MDMain.Instance.FacebookMenuStrip.Hide()
                        If MDMain.Instance.TrayMenuStrip.Visible Then MDMain.Instance.TrayMenuStrip.Hide()
                End Select
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Applies the colour stored for the given email. Any exception while reading it is swallowed,
    ''' and the current BackColor stays.
    ''' </summary>
    Protected Friend Sub UpdateColor(ByVal sEmail As String)
        Try
            Dim color As Color = RegistrySettings.GetWLMColour(sEmail)
            If BackColor <> color Then BackColor = color
        Catch ex As Exception

        End Try

    End Sub

    Private Const MD_MESSAGE As Integer = 99011
    Private Const FBUI_UPDATEBGCOLOR As Integer = 1
    Private Const FBUI_HIDE As Integer = 2
    Private Const FBUI_UPDATEFRAME As Integer = 3
    Private Const FBUI_MENUHIDE As Integer = 4

    ''' <summary>
    ''' Resource ID passed to ResourceManager.GetFile for the profile picture and matched again in
    ''' ResourceManager_GotResource, so both places must use this same constant.
    ''' </summary>
    Private Const User_Small_Picture As Long = 2

    Private SignInAnimation As MDAnimation
    Private UserName As MDLabel2
    Private StatusUpdate As MDLabel2
    Private NoContacts As MDLabel2

    ''' <summary>
    ''' X of the user-name label; Paint sets it to 34 under Aero and 37 otherwise.
    ''' </summary>
    Private SignInTextX As Integer = 37
    ''' <summary>
    ''' Header image stretched across the top of the bar. It is Nothing when Background.png is
    ''' missing, and Paint then draws nothing.
    ''' </summary>
    Private BGImage As Image


    ''' <summary>
    ''' Owner of the open chat windows. It is created in FBChatSignIn and closed and cleared in
    ''' FBChatSignOut.
    ''' </summary>
    Public IMWindows As FacebookIMWindowManager
    Protected Friend HasClickedSignOut As Boolean

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Me.Icon = My.Resources.MainIcon

        ' ResourceManager is declared WithEvents, so assigning it here also wires
        ' ResourceManager_GotResource.
        ResourceManager = New FBResourceManager

        BackColor = RegistrySettings.GetWLMColour(MDMain.Instance)

        ' Each pair of buttons is created on the form. Which button of a pair shows is set later
        ' by the sign-in/out handlers and RefreshFacebookButton; MDOfflineButton starts visible
        ' and MDButton hidden.
        MDButton = New MDButton2(Me, "Facebook", "MDButton")
        MDButton.Visible = False
        MDOfflineButton = New MDButton2(Me, "Facebook", "MDOfflineButton")
        MDOfflineButton.X = Width - MDOfflineButton.Width
        MDOfflineButton.Y = 0
        MDOfflineButton.Visible = True

        SignInAnimation = New MDAnimation(Me, "Facebook", "signinwait", 18, 18)
        SignInAnimation.X = 42
        SignInAnimation.Y = 10

        FBButton = New MDButton2(Me, "Facebook", "FBButton")
        FBButton.Visible = False
        FBOfflineButton = New MDButton2(Me, "Facebook", "FBOfflineButton")
        FBOfflineButton.Visible = False

        ' Both views share MDMain's status icon list; the ImageIndex values 0, 1 and 2 set in
        ' ReloadContactList and UpdateContactListContact index into it.
        ContactListView.LargeImageList = MDMain.Instance.lstStatusIcons
        ContactListView.SmallImageList = MDMain.Instance.lstStatusIcons

        ' Second line under the user name, made visible only once the profile carries a status
        ' update.
        StatusUpdate = New MDLabel2(Me, New Rectangle(44, 15, 250, 100), _
                                    "Current Facebook status", _
                                    New Font(Font.Name, 8), _
                                    New SolidBrush(Color.FromArgb(200, 0, 0, 0)))
        StatusUpdate.Visible = False
        StatusUpdate.Glow(3)

        NoContacts = New MDLabel2(Me, New Rectangle(5, 55, 200, 100), _
                                  Language.Facebook("NoOnline", "There are no online contacts."), _
                                  New Font(Font.Name, 10), _
                                  Brushes.Gray)

        ' When Background.png is missing the constructor returns here. BGImage, the resize images
        ' and UserName then stay Nothing, and the Messenger sign-in and sign-out events are never
        ' subscribed.
        Dim bgImagePath As String = MDMain.DataPath & "/Facebook/Background.png"

        If (Not System.IO.File.Exists(bgImagePath)) Then Exit Sub

        BGImage = Image.FromFile(bgImagePath)

        ResizeImage = Image.FromFile(Helpers.ResFile("Facebook", "resize.png"))
        ResizeHighlightImage = Image.FromFile(Helpers.ResFile("Facebook", "resize_highlight.png"))
        ResizeArrowsImage = Image.FromFile(Helpers.ResFile("Facebook", "resizearrows.png"))
        ResizeArrowsHighlightImage = Image.FromFile(Helpers.ResFile("Facebook", "resizearrows_highlight.png"))

        UserName = New MDLabel2(Me, New Rectangle(44, 15, 250, 100), _
                                    "User name", _
                                    New Font(Font.Name, 10), _
                                    New SolidBrush(Color.Black))
        UserName.Visible = False
        UserName.Glow(3)

        ' These subscriptions are the only route to MDEvents_SignIn and MDEvents_SignOut, tying
        ' the bar's state to the Messenger session.
        AddHandler MessengerEvents.SignIn, AddressOf MDEvents_SignIn
        AddHandler MessengerEvents.SignOut, AddressOf MDEvents_SignOut
    End Sub


    'Protected- the code can be in a sub class
    Protected Friend WithEvents FBChat As FacebookChat.FacebookChat

    ''' <summary>
    ''' Set from FBChat.Contacts on sign-in; ReloadContactList reads its online list.
    ''' </summary>
    Private WithEvents FBContacts As FacebookChat.FacebookContacts
    Private WithEvents ResourceManager As FBResourceManager

    Private WithEvents FBButton As MDButton2
    Private WithEvents FBOfflineButton As MDButton2
    Private WithEvents MDButton As MDButton2
    Private WithEvents MDOfflineButton As MDButton2

    ''' <summary>
    ''' iResizeEnd is the height in pixels of the top resize strip, measured from the client top;
    ''' Paint overwrites the initial 5 with 8 under Aero or 9 otherwise.
    ''' </summary>
    Private iResizeStart As Integer = 0
    Private iResizeEnd As Integer = 5

    ''' <summary>
    ''' Drag state: bMouseDown and the Resize flags are set by MouseDown and cleared together by
    ''' MouseUp. MouseDown takes a single branch, so at most one flag is set per press.
    ''' </summary>
    Private bMouseDown As Boolean
    Private iMouseDownY As Integer
    Private iMouseDownX As Integer
    ''' <summary>
    ''' ShowHighlight is True while the pointer is over the top strip of an online bar. Paint draws
    ''' the resize overlay while it is set, and MouseDown treats it as a top-edge press.
    ''' </summary>
    Private ShowHighlight As Boolean
    Private ResizeTop As Boolean
    Private ResizeRight As Boolean
    Private ResizeLeft As Boolean
    Private ResizeBottom As Boolean

    ''' <summary>
    ''' Runs when Messenger signs in: swaps to MDButton, then signs into Facebook automatically only
    ''' when both stored credentials are non-empty and AutoFBLogin is on.
    ''' </summary>
    Private Sub MDEvents_SignIn()
        FBOfflineButton.Visible = False
        MDButton.Visible = True

        RefreshFacebookButton()

        If Not String.IsNullOrEmpty(CurrentUser.Settings.FBEmail) And Not String.IsNullOrEmpty(CurrentUser.Settings.FBPassword) Then
            If CurrentUser.Settings.AutoFBLogin Then FBChatSignIn()
        End If

        Refresh()
    End Sub


    ''' <summary>
    ''' Ends any Facebook session along with Messenger's; FBChatSignOut returns at once when none is
    ''' active.
    ''' </summary>
    Private Sub MDEvents_SignOut()
        FBOfflineButton.Visible = True
        MDButton.Visible = False

        UserName.Visible = False

        FBChatSignOut()
        RefreshFacebookButton()
        HasClickedSignOut = False
    End Sub

    Protected Friend Sub RefreshLanguage()
        NoContacts.Text = Language.Facebook("NoOnline", "There are no online contacts.")
    End Sub

    ''' <summary>
    ''' Picks one drag mode from where the press lands in client coordinates. The top strip, or
    ''' anywhere while the highlight shows, sizes the bar. Without Aero, the 3-pixel left and right
    ''' margins and the 4-pixel bottom margin size the contact-list window. Example with width 300,
    ''' height 200 and iResizeEnd 9: a press at (1, 50) sets ResizeLeft, one at (150, 197) sets
    ''' ResizeBottom, and one at (150, 50) clears all flags.
    ''' </summary>
    Private Sub FacebookWindow_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Ignores a second MouseDown before MouseUp, so a drag already chosen is not switched.
        If bMouseDown Then Exit Sub
        bMouseDown = True

        If PointToClient(MousePosition).Y <= iResizeEnd Or ShowHighlight Then
            ResizeTop = True
        ElseIf PointToClient(MousePosition).Y > iResizeEnd And PointToClient(MousePosition).X < 3 And Not IsAero Then
            ResizeLeft = True
        ElseIf PointToClient(MousePosition).Y > iResizeEnd And PointToClient(MousePosition).X > ClientRectangle.Width - 3 And Not IsAero Then
            ResizeRight = True
        ElseIf PointToClient(MousePosition).Y > ClientRectangle.Height - 4 And Not IsAero Then
            ResizeBottom = True
        Else
            Me.Cursor = Nothing
            ResizeTop = False
            ResizeRight = False
            ResizeLeft = False
            ResizeBottom = False
        End If

        bMouseDown = True

        ' The press position is kept for the top drag, which adds iMouseDownY so the edge stays
        ' under the same point of the grip.
        iMouseDownY = PointToClient(MousePosition).Y
        iMouseDownX = PointToClient(MousePosition).X
        Invalidate()
    End Sub

    ''' <summary>
    ''' Leaving the form drops the hover highlight and cursor; drag flags stay as they are until
    ''' MouseUp.
    ''' </summary>
    Private Sub FacebookWindow_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.Cursor = Nothing
        ShowHighlight = False
        Invalidate()
    End Sub

    ''' <summary>
    ''' Last height sent to WLMAPI, so a move that yields the same height makes no extra call or
    ''' repaint.
    ''' </summary>
    Private oldSize As Integer

    ''' <summary>
    ''' While a drag mode is set, each move resizes live; afterwards the cursor shape is set from
    ''' the zone the pointer is over.
    ''' </summary>
    Private Sub FacebookWindow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove


        If ResizeTop Or PointToClient(MousePosition).Y <= iResizeEnd Then
            ' The top strip reacts only once the chat is online; these exits also skip the cursor
            ' update at the end of the method.
            If FBChat Is Nothing Then Exit Sub
            If Not FBChat.Online Then Exit Sub
            If Me.Cursor <> Cursors.SizeNS Then
                Me.Cursor = Cursors.SizeNS
                If Not ShowHighlight Then
                    ShowHighlight = True
                    Invalidate()
                End If
            End If
            If bMouseDown Then
                ' The new height grows by how far the pointer went above the press point. Example:
                ' Height 200, press at Y 4 and pointer now at Y -30 give 200 + 30 + 4 = 234.
                ' Anything below 35 is clamped to 35, and the value is stored in FacebookHeight,
                ' which LoggedIn restores.
                Dim iHeight As Integer = Height - PointToClient(MousePosition).Y
                iHeight += iMouseDownY

                If iHeight < 35 Then iHeight = 35

                CurrentUser.Settings.FacebookHeight = iHeight

                If oldSize <> iHeight Then
                    WLMAPI.SetMDWindowHeight(iHeight) 'WLM
                    oldSize = iHeight
                    Refresh()
                End If
            End If

        ElseIf ResizeLeft Then
            'Sub resize WLM
            Dim mousePos As Point = PointToClient(MousePosition)
            ' The left edge follows the pointer. X is relative to this form, so the contact-list
            ' window's left moves by X and its width shrinks by the same amount. Example: Left
            ' 100, Right 400 and X -12 give Left 88 and width 312.
            Dim windowRect As New RECT
            GetWindowRect(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle, windowRect)

            SetWindowPos(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle, 0, windowRect.Left + mousePos.X, windowRect.Top, windowRect.Right - windowRect.Left - mousePos.X, windowRect.Bottom - windowRect.Top, 16)
            Refresh()
        ElseIf ResizeRight Then
            'size WLM
            Dim windowRect As New RECT
            GetWindowRect(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle, windowRect)

            ' Width here uses screen coordinates from MousePosition, plus 10 pixels. Example: Left
            ' 100 and the pointer at screen X 450 give width 360; left and top stay.
            SetWindowPos(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle, 0, windowRect.Left, windowRect.Top, MousePosition.X - windowRect.Left + 10, windowRect.Bottom - windowRect.Top, 16)
            Refresh()
        ElseIf ResizeBottom Then
            Dim windowRect As New RECT
            GetWindowRect(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle, windowRect)
            ' Height is worked out the same way: Top 50 and the pointer at screen Y 600 give
            ' height 560, keeping the width. Flags are 0 here, unlike the side drags.
            SetWindowPos(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle, IntPtr.Zero, windowRect.Left, windowRect.Top, windowRect.Right - windowRect.Left, MousePosition.Y - windowRect.Top + 10, 0)
            Refresh()
        End If

        ' Mirrors the zones MouseDown tests, so the cursor hints which mode a press there would
        ' start.
        If PointToClient(MousePosition).Y <= iResizeEnd Or ResizeTop Then
            Me.Cursor = Cursors.SizeNS
        ElseIf PointToClient(MousePosition).Y > iResizeEnd And PointToClient(MousePosition).X < 3 And Not IsAero Then
            Me.Cursor = Cursors.SizeWE
        ElseIf PointToClient(MousePosition).Y > iResizeEnd And PointToClient(MousePosition).X > ClientRectangle.Width - 3 And Not IsAero Then
            Me.Cursor = Cursors.SizeWE
        ElseIf PointToClient(MousePosition).Y > ClientRectangle.Height - 4 And Not IsAero Then
            Me.Cursor = Cursors.SizeNS
        Else
            ' Outside every zone the highlight is dropped, with a repaint only when it was
            ' showing.
            Me.Cursor = Nothing
            If ShowHighlight Then
                ShowHighlight = False
                Invalidate()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Ends every drag, and repaints if the highlight is showing so the overlay switches from the
    ''' dragging image back to the hover image.
    ''' </summary>
    Private Sub FacebookWindow_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        bMouseDown = False
        ResizeTop = False
        ResizeRight = False
        ResizeLeft = False
        ResizeBottom = False
        If ShowHighlight Then
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Draws the bar and also refreshes layout state that other handlers read: iResizeEnd, the
    ''' button X positions and SignInTextX depend on IsAero and are recomputed only here.
    ''' </summary>
    Private Sub FacebookWindow_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        With e.Graphics

            If BGImage Is Nothing Then Exit Sub

            Dim iSource As New Rectangle(0, 0, BGImage.Width, BGImage.Height)
            ' Only the width is stretched; the image keeps its own height.
            Dim iDest As New Rectangle(0, 0, Me.Width, BGImage.Height)

            .DrawImage(BGImage, iDest, iSource, GraphicsUnit.Pixel)

            ' Three rows of fading black along the top edge, at alpha 50, 20 and 10, form a
            ' shadow.
            Using p0 As New Pen(Color.FromArgb(50, 0, 0, 0)), p1 As New Pen(Color.FromArgb(20, 0, 0, 0)), p2 As New Pen(Color.FromArgb(10, 0, 0, 0))
                .DrawLine(p0, 0, 0, Me.Width, 0)
                .DrawLine(p1, 0, 1, Me.Width, 1)
                .DrawLine(p2, 0, 2, Me.Width, 2)
            End Using

            ' The white area below y 45 is where ContactListView sits, since Resize puts its Top
            ' at 45.
            .FillRectangle(Brushes.White, New RectangleF(0, 45, Me.Width, Me.Height - 45))

            If IsAero Then
                iResizeEnd = 8
                MDButton.X = Me.Width - MDButton.Width - 1
                MDOfflineButton.X = Me.Width - MDOfflineButton.Width - 1
                FBButton.X = 1
                FBOfflineButton.X = 1
                SignInTextX = 34

            Else
                ' Without Aero the bar draws its own border on the left, bottom and right; the top
                ' is left to the shadow lines.
                Dim p As New Pen(Color.FromArgb(255, 68, 68, 68))

                .DrawLine(p, 0, 0, 0, Me.Height)
                .DrawLine(p, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
                .DrawLine(p, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
                p.Dispose()

                iResizeEnd = 9
                MDButton.X = Me.Width - MDButton.Width - 3
                MDOfflineButton.X = Me.Width - MDOfflineButton.Width - 3
                FBButton.X = 3
                FBOfflineButton.X = 3
                SignInTextX = 37
            End If

            If ShowHighlight Then
                If bMouseDown Then
                    If ResizeHighlightImage IsNot Nothing Then .DrawImage(ResizeHighlightImage, 0, 0, Me.Width, ResizeHighlightImage.Height)
                    ' The arrows are centred horizontally: with width 300 and a 20-pixel arrow
                    ' image, X = 150 - 10 = 140.
                    If ResizeArrowsHighlightImage IsNot Nothing Then .DrawImage(ResizeArrowsHighlightImage, CInt(ClientRectangle.Width / 2 - ResizeArrowsHighlightImage.Width / 2), 2, ResizeArrowsHighlightImage.Width, ResizeArrowsHighlightImage.Height)
                Else
                    If ResizeImage IsNot Nothing Then .DrawImage(ResizeImage, 0, 0, Me.Width, ResizeImage.Height)
                    If ResizeArrowsImage IsNot Nothing Then .DrawImage(ResizeArrowsImage, CInt(ClientRectangle.Width / 2 - ResizeArrowsImage.Width / 2), 2, ResizeArrowsImage.Width, ResizeArrowsImage.Height)
                End If
            End If

            ' Vertical padding centres content in a tall bar but is capped at 5. Height 45 gives
            ' 5, 41 gives 3 and 35 gives 0. Below 35 the cap does not apply and the value turns
            ' negative: 30 gives -2, because CInt rounds -2.5 to even.
            Dim iYPadding As Integer = CInt((Height - 35) / 2)
            If Height > 35 And iYPadding > 5 Then iYPadding = 5
            If UserName IsNot Nothing Then

                UserName.Width = ClientRectangle.Width - 75
                ' With a status line the name moves up to make room; without one it sits 6 pixels
                ' lower, centred alone.
                If StatusUpdate.Visible Then
                    UserName.X = SignInTextX
                    UserName.Y = iYPadding + 2
                    StatusUpdate.X = UserName.X
                    StatusUpdate.Y = iYPadding + 18
                    StatusUpdate.Width = UserName.Width
                Else
                    UserName.X = SignInTextX
                    UserName.Y = iYPadding + 8
                    StatusUpdate.Width = UserName.Width
                End If
            End If

            ' List visibility follows its item count, so an empty list is hidden and the area
            ' behind it shows instead.
            If ContactListView IsNot Nothing Then
                If ContactListView.Items.Count > 0 And Not ContactListView.Visible Then
                    ContactListView.Visible = True
                ElseIf ContactListView.Items.Count = 0 And ContactListView.Visible Then
                    ContactListView.Visible = False
                End If

            End If

            If UserName IsNot Nothing And CurrentUser.Settings IsNot Nothing Then
                If Not UserName.Visible And MDMain.Instance.Online() And _
                    Not String.IsNullOrEmpty(CurrentUser.Settings.FBEmail) _
                    And Not String.IsNullOrEmpty(CurrentUser.Settings.FBPassword) _
                    And FBChat Is Nothing Then
                    UserName.Visible = False
                End If
            End If

        End With
    End Sub


    ''' <summary>
    ''' Lays out buttons, animation, label and list for the new size; the button layout is skipped
    ''' while MDButton is still Nothing, as when Resize fires before the constructor creates it.
    ''' </summary>
    Private Sub FacebookWindow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        If MDButton IsNot Nothing Then
            MDButton.Y = 1
            FBButton.Y = 0
            MDOfflineButton.Y = 1
            FBOfflineButton.Y = 0

            SignInAnimation.X = 42
            SignInAnimation.Y = 8

            If Height > 35 Then
                ' Uses the same 0–5 padding as Paint, applied only when Height is above 35; at 35
                ' or less the buttons keep Y 1 and the animation Y 8.
                Dim iYPadding As Integer = CInt((Height - 35) / 2)
                If iYPadding > 5 Then iYPadding = 5
                MDButton.Y = 1 + iYPadding
                FBButton.Y = 1 + iYPadding
                SignInAnimation.Y += iYPadding
            End If

            NoContacts.Width = ClientRectangle.Width - NoContacts.X - 5
        End If

        ContactListView.BorderStyle = BorderStyle.None
        ContactListView.Top = 45
        ContactListView.Left = 1
        ContactListView.Width = ClientRectangle.Width - 2
        If IsAero Then
            ContactListView.Height = Height - ContactListView.Top
        Else
            ContactListView.Height = Height - ContactListView.Top - 1

        End If
        ContactListView.Columns(0).Width = ContactListView.Width - 25

        Me.Invalidate()
    End Sub


    ''' <summary>
    ''' Opens the shared tray menu at the pointer, converted to coordinates relative to the button.
    ''' </summary>
    Private Sub MDButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MDButton.Click
        Dim ControlRelativeToForm As Point = MDButton.PointToClient(Cursor.Position)
        MDMain.Instance.TrayMenuStrip.Show(MDButton.AsControl, ControlRelativeToForm)
    End Sub


    Private Delegate Sub DS_FBChatSignOut()
    ''' <summary>
    ''' Ends the Facebook session and resets the bar, marshalling calls from other threads onto the
    ''' UI thread through Invoke. It returns at once when FBChat is Nothing; that ends the loop
    ''' through RefreshFacebookButton, which calls back here.
    ''' </summary>
    Protected Friend Sub FBChatSignOut()
        If Me.InvokeRequired Then
            Dim d As New DS_FBChatSignOut(AddressOf Me.FBChatSignOut)
            Me.Invoke(d)
        Else
            If FBChat Is Nothing Then Exit Sub
            Try
                ' Listeners hear of the sign-out before the session objects are released.
                MessengerEvents.RaiseFacebookSignOut()

                MDMain.Instance.SetCurrentFacebook(CurrentUser.Settings.FBEmail, False)
                SignInAnimation.Visible = False
                ' Height is saved only while online, so a cancelled or failed sign-in keeps the
                ' stored height rather than whatever height the bar had during sign-in.
                If FBChat.Online Then CurrentUser.Settings.FacebookHeight = Height
                FBChat.Logout()
                FBChat = Nothing
                MDMain.Instance.FBChat = Nothing
                If ContactListView IsNot Nothing Then ContactListView.Items.Clear()
                MDMain.Instance.FBContacts = Nothing
                StatusUpdate.Visible = False
                IMWindows.CloseWindows()
                IMWindows = Nothing
            Catch ex As Exception

            End Try

            ' These steps run even if a step above threw. FBChat is therefore Nothing before
            ' RefreshFacebookButton runs, and that call cannot start a second sign-out. The bar
            ' then collapses to 35, the same minimum the top drag allows.
            UserName.Visible = False
            FBChat = Nothing
            ContactListView.Items.Clear()
            WLMAPI.SetMDWindowHeight(35)
            RefreshFacebookButton()
        End If
    End Sub


    Private Delegate Sub DS_FBChatSignIn()
    ''' <summary>
    ''' Starts a Facebook session only when EnableFacebook and ShowMDBar are on. It runs on the UI
    ''' thread and refuses a second session in this process, or one another instance already holds
    ''' for the same email. The outcome arrives later through SignInProgress.
    ''' </summary>
    Protected Friend Sub FBChatSignIn()
        If Not CurrentUser.Settings.EnableFacebook Or Not MessengerDiscovery2Core.Settings.values.ShowMDBar Then Exit Sub

        If Me.InvokeRequired Then
            Dim d As New DS_FBChatSignIn(AddressOf Me.FBChatSignIn)
            Me.Invoke(d)
        Else
            If FBChat IsNot Nothing Then Exit Sub

            If FacebookChatAlreadyOnline(CurrentUser.Settings.FBEmail) Then
                Language.ShowError("FacebookAlreadyOnline", "You are already signed into Facebook on another instance of Messenger.")
                Exit Sub
            End If

            ' SetCurrentFacebook with True here is paired with the False call in FBChatSignOut.
            MDMain.Instance.SetCurrentFacebook(CurrentUser.Settings.FBEmail, True)
            SignInAnimation.Visible = True
            ' FBChat is WithEvents, so this assignment hooks up every FBChat handler before Login
            ' is called.
            FBChat = New FacebookChat.FacebookChat(CurrentUser.Settings.FBEmail, CurrentUser.Settings.FBPassword)
            If CurrentUser.Settings IsNot Nothing Then FBChat.ContactLoadingInterval = CurrentUser.Settings.FBContactRefresh
            FBContacts = FBChat.Contacts
            MDMain.Instance.FBChat = FBChat
            MDMain.Instance.FBContacts = FBContacts

            IMWindows = New FacebookIMWindowManager(MDMain.Instance)
            ' An empty name label shows while the animation spins; ProfileUpdated or LoggedIn
            ' fills it.
            UserName.Text = ""
            UserName.Visible = True
            FBChat.Login()
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Result flag written by EnumOutput during the EnumWindows walk and read once the walk
    ''' returns; FacebookChatAlreadyOnline resets it first.
    ''' </summary>
    Dim AlreadySignedIn As Boolean
    ''' <summary>
    ''' Callback for each top-level window. A title containing "MessengerDiscovery 2.Net" on a
    ''' handle other than MDMain's own marks the email as taken when MDMain.GetCurrentFacebook
    ''' reports it for that window. It returns True so every window is checked; titles longer than
    ''' 254 characters are cut.
    ''' </summary>
    Public Function EnumOutput(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim windowText As New StringBuilder(255)
        GetWindowText(hwnd, windowText, windowText.Capacity)

        If windowText.ToString().Contains("MessengerDiscovery 2.Net") Then
            If hwnd <> MDMain.Instance.Handle Then
                If MDMain.Instance.GetCurrentFacebook(hwnd, CurrentUser.Settings.FBEmail) Then AlreadySignedIn = True
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' EnumWindows calls back synchronously, so AlreadySignedIn holds the complete answer by the
    ''' time it returns.
    ''' </summary>
    Private Function FacebookChatAlreadyOnline(ByVal email As String) As Boolean


        AlreadySignedIn = False
        Dim myCallBack As New FacebookWindow.MyDelegateCallBack(AddressOf EnumOutput)
        EnumWindows(myCallBack, 0)

        Return AlreadySignedIn
    End Function


    ''' <summary>
    ''' Shows FBButton when a session is online, and FBOfflineButton when there is none or it is
    ''' still signing in. When Facebook is disabled or the bar is hidden, both buttons hide and any
    ''' session ends.
    ''' </summary>
    Protected Friend Sub RefreshFacebookButton()
        If Not CurrentUser.Settings.EnableFacebook Or Not MessengerDiscovery2Core.Settings.values.ShowMDBar Then
            FBButton.Visible = False
            FBOfflineButton.Visible = False
            If FBChat IsNot Nothing Then FBChatSignOut()
            GoTo SkipCheck
        End If
        If FBChat Is Nothing Then
            FBButton.Visible = False
            FBOfflineButton.Visible = True
        Else
            If FBChat.Online Then
                FBButton.Visible = True
                FBOfflineButton.Visible = False
            Else
                FBButton.Visible = False
                FBOfflineButton.Visible = True
            End If
        End If
SkipCheck:
        ' The colon-joined statements all belong to the If, so the sign-out happens only while
        ' Messenger is offline.
        If Not MDMain.Instance.Online Then FBOfflineButton.Visible = False : FBButton.Visible = False : FBChatSignOut()

        Invalidate()
    End Sub


    Private Delegate Sub DS_ContactStatusChange(ByVal Contact As FacebookChat.FacebookContact, ByVal PreviousStatus As FacebookChat.FacebookStatus)
    ''' <summary>
    ''' Updates the open chat window and the list row. An alert is raised only for a change between
    ''' Offline and Available/Away; a change such as Available to Away raises none.
    ''' </summary>
    Private Sub FBChat_ContactStatusChange(ByVal Contact As FacebookChat.FacebookContact, ByVal PreviousStatus As FacebookChat.FacebookStatus) Handles FBChat.ContactStatusChange
        If Me.InvokeRequired Then
            Dim d As New DS_ContactStatusChange(AddressOf FBChat_ContactStatusChange)
            Me.Invoke(d, New Object() {Contact, PreviousStatus})
        Else
            IMWindows.UpdateContactStatus(Contact)
            UpdateContactListContact(Contact)

            If PreviousStatus = FBStatus.Offline And (Contact.Status = FBStatus.Available Or Contact.Status = FBStatus.Away) Then
                'Contact just came online

                If CurrentUser.Settings.FBAlert_SignIn Then
                    ' FBSounds picks the alert sound: 0 plays online.wav from the Facebook data
                    ' folder, 1 the default alert skin sound, and 2 none. Any other value shows no
                    ' alert.
                    Select Case CurrentUser.Settings.FBSounds
                        Case 0
                            MDMain.Instance.Alerts.ShowFacebookAlert(Contact, Language.EventLog("SignedIn", "Signed in"), MDMain.DataPath & "\Facebook\online.wav")
                        Case 1
                            MDMain.Instance.Alerts.ShowFacebookAlert(Contact, Language.EventLog("SignedIn", "Signed in"), MDMain.DataPath & "\Alert Skins\Default\Alert.wav")
                        Case 2
                            MDMain.Instance.Alerts.ShowFacebookAlert(Contact, Language.EventLog("SignedIn", "Signed in"), Nothing)
                    End Select
                End If

            ElseIf (PreviousStatus = FBStatus.Away Or PreviousStatus = FBStatus.Available) And Contact.Status = FBStatus.Offline Then
                'Contact just went offline
                If CurrentUser.Settings.FBAlert_SignOut Then
                    Select Case CurrentUser.Settings.FBSounds
                        ' For sign-out, 0 and 1 share the default alert sound.
                        Case 0, 1
                            MDMain.Instance.Alerts.ShowFacebookAlert(Contact, Language.EventLog("SignedOut", "Signed out"), MDMain.DataPath & "\Alert Skins\Default\Alert.wav")
                        Case 2
                            MDMain.Instance.Alerts.ShowFacebookAlert(Contact, Language.EventLog("SignedOut", "Signed out"), Nothing)
                    End Select
                End If

            End If
        End If
    End Sub


    Private Delegate Sub DS_MessageReceived(ByVal message As FacebookChat.Messages.ReceivedMessage)
    ''' <summary>
    ''' Routes an incoming message to the chat window for its sender.
    ''' </summary>
    Private Sub MessageReceived(ByVal message As FacebookChat.Messages.ReceivedMessage) Handles FBChat.MessageReceived
        If Me.InvokeRequired Then
            Dim d As New DS_MessageReceived(AddressOf MessageReceived)
            Me.Invoke(d, New Object() {message})
        Else
            ' Find returns Nothing when it could not make the window, and has shown why.
            Dim imWindow As FacebookIMWindow = IMWindows.Find(message.From)
            If imWindow IsNot Nothing Then imWindow.MessageReceived(message)
        End If
    End Sub


    Private Delegate Sub DS_MessageSent(ByVal Message As FacebookChat.Messages.SentMessage)
    ''' <summary>
    ''' Unlike the other handlers, any failure here is shown to the user in a message box with its
    ''' stack trace.
    ''' </summary>
    Private Sub FBChat_MessageSent(ByVal Message As FacebookChat.Messages.SentMessage) Handles FBChat.MessageSent
        Try
            If Me.InvokeRequired Then
                Dim d As New DS_MessageSent(AddressOf FBChat_MessageSent)
                Me.Invoke(d, New Object() {Message})
            Else
                With IMWindows.Find(Message.To)
                    .MessageSent(Message)
                End With

            End If
        Catch ex As Exception

            MsgBox("Message sent exception: " & ex.Message() & ex.StackTrace())
        End Try
    End Sub


    ''' <summary>
    ''' Refreshes name and status text on profile changes; an empty status update leaves the
    ''' previous status text in place.
    ''' </summary>
    Private Sub FBChat_ProfileUpdated() Handles FBChat.ProfileUpdated
        If Not String.IsNullOrEmpty(FBChat.User.StatusUpdate) Then
            StatusUpdate.Visible = True
            ' Status text is the update followed by its time field, separated by a space.
            StatusUpdate.Text = String.Format("{0} {1}", FBChat.User.StatusUpdate, FBChat.User.StatusUpdateOn)
            UpdateWLMPSMToFacebookStatus()
        End If
        UserName.Text = FBChat.User.FullName
    End Sub


    ''' <summary>
    ''' A library logout runs the full sign-out; FBChatSignOut returns at once if the session is
    ''' already cleared.
    ''' </summary>
    Private Sub FBChat_SignedOut() Handles FBChat.LoggedOut
        FBChatSignOut()
    End Sub


    Private Delegate Sub DS_SignInProgress(ByVal Progress As FacebookChat.ELogInProgress, ByVal Errors As FacebookChat.ErrorMessages)
    ''' <summary>
    ''' Handles the sign-in outcome on the UI thread; any exception from these steps is swallowed.
    ''' </summary>
    Public Sub SignInProgress(ByVal Progress As FacebookChat.ELogInProgress, ByVal Errors As FacebookChat.ErrorMessages) Handles FBChat.LogInProgress
        Try
            If Me.InvokeRequired Then
                Dim d As New DS_SignInProgress(AddressOf SignInProgress)
                Me.Invoke(d, New Object() {Progress, Errors})
            Else
                Select Case Progress
                    Case FacebookChat.ELogInProgress.InvalidUsernamePass, FacebookChat.ELogInProgress.AttemptsExceeded, _
                         FacebookChat.ELogInProgress.Maintenance, FacebookChat.ELogInProgress.UnknownLoginError
                        ' The four failure results all end the session first and then explain;
                        ' only the bad-credentials case offers to open the Facebook settings page.
                        FBChatSignOut()
                        If Progress = FacebookChat.ELogInProgress.AttemptsExceeded Then
                            MessageBox.Show(Language.ErrorMessage("FacebookSignInExceeded", "You have a high number of invalid login attempts for your account." & vbNewLine & vbNewLine & "Please try again later."), "MessengerDiscovery", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ElseIf Progress = FacebookChat.ELogInProgress.Maintenance Then
                            MessageBox.Show(Language.ErrorMessage("FacebookMaintenance", "Your account is temporarily unavailable due to site maintenance." & vbNewLine & vbNewLine & "Please try again later."), "MessengerDiscovery", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ElseIf Progress = FacebookChat.ELogInProgress.InvalidUsernamePass Then
                            If MessageBox.Show(Language.ErrorMessage("FacebookPasswordFailed", "Facebook sign in failed due to an incorrect email/password combination." & vbNewLine & vbNewLine & "Would you like to change your login details now?"), "MessengerDiscovery", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                MDMain.Instance.ShowSettings(SettingsForms.Facebook_settings, 1)
                            End If
                        Else
                            MessageBox.Show(Language.ErrorMessage("FacebookUnknown", "Facebook could not sign in due to the following problem:") & " " & Errors.ErrorMessageExtended, "MessengerDiscovery", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If

                    Case FacebookChat.ELogInProgress.LoggedIn
                        ' Requests the profile picture under User_Small_Picture. If the returned
                        ' file is not on disk yet, the sync below does nothing, and
                        ' ResourceManager_GotResource repeats it later.
                        UserImagePath = ResourceManager.GetFile(MDMain.Instance.FBChat.User.ProfilePicLargeSrc, User_Small_Picture)
                        UpdateWLMDPToFacebookProfilePic()
                        If Not String.IsNullOrEmpty(FBChat.User.StatusUpdate) Then
                            StatusUpdate.Visible = True
                            StatusUpdate.Text = String.Format("{0} {1}", FBChat.User.StatusUpdate, FBChat.User.StatusUpdateOn)
                            UpdateWLMPSMToFacebookStatus()
                        End If
                        UserName.Text = FBChat.User.FullName
                        ' Restores the height saved by the last top drag or sign-out.
                        WLMAPI.SetMDWindowHeight(CurrentUser.Settings.FacebookHeight)
                        ReloadContactList()
                        SignInAnimation.Visible = False
                        RefreshFacebookButton()
                        ' Listeners are told only after the list and buttons show the signed-in
                        ' state.
                        MessengerEvents.RaiseFacebookSignIn()

                    Case FacebookChat.ELogInProgress.LoginFailed
                        ' The error text is read from FBChat before FBChatSignOut clears it, so
                        ' this order must stay.
                        MessageBox.Show(Language.ErrorMessage("FacebookSignInFail", "There was a problem signing into Facebook. Pease try again later.") & _
                                        vbNewLine & vbNewLine & FBChat.ErrorMessage & vbNewLine & FBChat.ErrorMessageExtended, _
                                        "MessengerDiscovery", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        FBChatSignOut()
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the whole list from FBContacts.OnlineList(), with icon 0 for Available, 2 for Away
    ''' and 1 for everything else. BeginUpdate and EndUpdate batch the adds into one redraw.
    ''' </summary>
    Private Sub ReloadContactList()
        ContactListView.Items.Clear()
        ContactListView.BeginUpdate()
        For Each Contact As FacebookChat.FacebookContact In FBContacts.OnlineList()
            Dim iNewContact As New ListViewItem
            iNewContact.Text = Contact.Name()
            iNewContact.Tag = Contact
            Select Case Contact.Status
                Case FacebookChat.FacebookStatus.Available
                    iNewContact.ImageIndex = 0
                Case FacebookChat.FacebookStatus.Away
                    iNewContact.ImageIndex = 2
                Case Else
                    iNewContact.ImageIndex = 1
            End Select
            ContactListView.Items.Add(iNewContact)

        Next
        ContactListView.EndUpdate()
        Invalidate()
        ContactListView.Invalidate()
    End Sub

    ''' <summary>
    ''' Finds the row whose Tag equals the contact, then removes it for Offline or adds or updates
    ''' it otherwise. No row is added for a contact with ID 0 or an empty name, and the list is
    ''' re-sorted after each change.
    ''' </summary>
    Private Sub UpdateContactListContact(ByVal Contact As FacebookChat.FacebookContact)
        Dim FoundItem As ListViewItem = Nothing
        For Each Item As ListViewItem In ContactListView.Items()
            If Contact.Equals(Item.Tag) Then
                FoundItem = Item
                Exit For
            End If
        Next


        If Contact.Status = FacebookChat.FacebookStatus.Offline Then
            ContactListView.Items.Remove(FoundItem)
            ContactListView.Sort()
            Invalidate()
            Exit Sub
        ElseIf Contact.ID = 0 Then
            Exit Sub
        ElseIf String.IsNullOrEmpty(Contact.Name) Then
            Exit Sub
        End If

        If FoundItem Is Nothing Then
            FoundItem = New ListViewItem
            ContactListView.Items.Add(FoundItem)
        End If

        FoundItem.Text = Contact.Name()
        FoundItem.Tag = Contact

        Select Case Contact.Status
            Case FacebookChat.FacebookStatus.Available
                FoundItem.ImageIndex = 0
            Case FacebookChat.FacebookStatus.Away
                FoundItem.ImageIndex = 2
            Case Else
                FoundItem.ImageIndex = 1
        End Select

        ContactListView.Sort()
        Invalidate()
    End Sub


    Private Sub ContactListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactListView.DoubleClick
        ' Opens a chat only when exactly one row is selected and it carries a contact; when Find
        ' returns Nothing, nothing is shown.
        If ContactListView.SelectedItems.Count <> 1 Then Exit Sub
        If ContactListView.SelectedItems(0).Tag Is Nothing Then Exit Sub

        Dim Contact As FacebookChat.FacebookContact = ContactListView.SelectedItems(0).Tag
        Dim imWindow As FacebookIMWindow = IMWindows.Find(Contact)
        If imWindow Is Nothing Then Exit Sub
        imWindow.Show()
        imWindow.BringToFront()
    End Sub

    Private Sub MDOfflineButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MDOfflineButton.Click
        ' Reuses MDButton's handler, which ignores its arguments.
        MDButton_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the Facebook menu with its sign item reading "Sign out"; nothing happens while
    ''' Messenger is offline.
    ''' </summary>
    Private Sub FBButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FBButton.Click
        If Not MDMain.Instance.Online Then Exit Sub
        MDMain.Instance.SignInOutToolStripMenuItem.Text = Language.Menu("SignOut", "Sign out")
        Dim ControlRelativeToForm As Point = FBButton.PointToClient(Cursor.Position)
        MDMain.Instance.FacebookMenuStrip.Show(FBButton.AsControl(), ControlRelativeToForm)
    End Sub


    Private Delegate Sub DS_TypingContact(ByVal Contact As FacebookChat.FacebookContact, ByVal Typing As Boolean)
    Private Sub TypingContact(ByVal Contact As FacebookChat.FacebookContact, ByVal Typing As Boolean) Handles FBChat.TypingContact
        If Me.InvokeRequired Then
            Dim d As New DS_TypingContact(AddressOf TypingContact)
            Me.Invoke(d, New Object() {Contact, Typing})
        Else
            ' Find returns Nothing when it could not make the window, and has shown why.
            Dim imWindow As FacebookIMWindow = IMWindows.Find(Contact)
            If imWindow IsNot Nothing Then imWindow.ContactTyping(Typing)
        End If
    End Sub

    ''' <summary>
    ''' Shows the same menu, with the sign item reading "Sign in", or "Cancel sign in" when a
    ''' session exists but is not yet online.
    ''' </summary>
    Private Sub FBOfflineButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FBOfflineButton.Click

        If Not MDMain.Instance.Online Then Exit Sub

        MDMain.Instance.SignInOutToolStripMenuItem.Text = Language.Menu("SignIn", "Sign in")

        If FBChat IsNot Nothing Then
            If Not FBChat.Online Then MDMain.Instance.SignInOutToolStripMenuItem.Text = Language.Menu("CancelSignIn", "Cancel sign in")
        End If

        Dim ControlRelativeToForm As Point = MDButton.PointToClient(Cursor.Position)
        MDMain.Instance.FacebookMenuStrip.Show(MDButton.AsControl(), ControlRelativeToForm)
    End Sub


    ''' <summary>
    ''' Called when ResourceManager has fetched a URL. Only the profile-picture ID is handled: its
    ''' local path replaces UserImagePath before the display picture is resynced.
    ''' </summary>
    Private Sub ResourceManager_GotResource(ByVal strUrl As String, ByVal ID As Long) Handles ResourceManager.GotResource
        Select Case ID
            Case User_Small_Picture
                UserImagePath = ResourceManager.PathFromURL(strUrl)
                UpdateWLMDPToFacebookProfilePic()
        End Select
    End Sub

    ''' <summary>
    ''' Pushes the profile picture to WLMAPI as the display picture, only when
    ''' FacebookSyncProfilePic is on and the file exists.
    ''' </summary>
    Protected Friend Sub UpdateWLMDPToFacebookProfilePic()
        If CurrentUser.Settings Is Nothing Then Exit Sub
        If Not CurrentUser.Settings.FacebookSyncProfilePic Then Exit Sub

        If Not String.IsNullOrEmpty(UserImagePath) AndAlso IO.File.Exists(UserImagePath) Then
            WLMAPI.ChangeDisplayPicture(UserImagePath)
        End If
    End Sub

    ''' <summary>
    ''' Copies the Facebook status into the personal message through WLMAPI when FacebookSyncStatus
    ''' is on; empty statuses are not sent.
    ''' </summary>
    Protected Friend Sub UpdateWLMPSMToFacebookStatus()
        If CurrentUser.Settings Is Nothing Then Exit Sub
        If Not CurrentUser.Settings.FacebookSyncStatus Then Exit Sub
        If FBChat Is Nothing Then Exit Sub
        If Not String.IsNullOrEmpty(FBChat.User.StatusUpdate) Then WLMAPI.ChangePSM(FBChat.User.StatusUpdate)
    End Sub

    ''' <summary>
    ''' Reports whether desktop composition is on; this API exists only from Windows major version
    ''' 6.
    ''' </summary>
    <DllImport("dwmapi.dll")> _
        Private Shared Function DwmIsCompositionEnabled(ByRef enabled As Integer) As Integer
    End Function

    ''' <summary>
    ''' True only when the OS major version is at least 6 and composition is reported on; any
    ''' exception, such as a missing dwmapi.dll, gives False. It is queried again on every read,
    ''' including every mouse move.
    ''' </summary>
    Public Shared ReadOnly Property IsAero() As Boolean
        Get
            Try
                If System.Environment.OSVersion.Version.Major < 6 Then Return False
                Dim aeroEnabled As Integer = 0
                DwmIsCompositionEnabled(aeroEnabled)
                If aeroEnabled = 0 Then Return False
            Catch
                Return False
            End Try

            Return True
        End Get
    End Property

    Private Delegate Sub DS_MessageFailed(ByVal Message As FacebookChat.Messages.SendMessage, ByVal reason As FacebookChat.EMessageFailedReason)
    ''' <summary>
    ''' Passes a message that failed to send to its recipient's chat window; the reason is not
    ''' passed on.
    ''' </summary>
    Private Sub FBChat_MessageFailed(ByVal message As FacebookChat.Messages.SendMessage, ByVal reason As FacebookChat.EMessageFailedReason) Handles FBChat.MessageFailed
        If Me.InvokeRequired Then
            Dim d As New DS_MessageFailed(AddressOf FBChat_MessageFailed)
            Me.Invoke(d, New Object() {message, reason})
        Else
            ' Find returns Nothing when it could not make the window, and has shown why.
            Dim imWindow As FacebookIMWindow = IMWindows.Find(message.To)
            If imWindow IsNot Nothing Then imWindow.MessageFailed(message)
        End If
    End Sub


End Class
