' Wraps the MessengerAPI library for the rest of the program and routes its callbacks back in.
' Until HookEvents runs, ContactTileDirectory is Nothing and no toast or sign-in callbacks reach
' this class. ShowNativeWLMAlert registers each toast under a random id in the shared WLMToasts
' dictionary. The click and options handlers look that id up to open a chat or a settings form,
' and the close handler removes it. Most remaining shared methods forward a single call to
' MessengerAPI.Wrapper.
Imports MessengerDiscovery2Core
Imports System.IO
Imports System.Runtime.InteropServices

Public Class WLMAPI
    ' POSTMESSAGE() API
#Region "POST MESSAGE"
    ''' <summary>
    ''' Bound to the ANSI user32 entry points with Integer handles and parameters; SetLastError
    ''' keeps the Win32 error code for Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("USER32", EntryPoint:="PostMessageA", CharSet:=CharSet.Ansi, ExactSpelling:=True, _
                SetLastError:=True)> _
    Private Shared Function PostMessage( _
                        ByVal hwnd As Integer, _
                        ByVal wMsg As Integer, _
                        ByVal wParam As Integer, _
                        ByVal lParam As Integer) _
                    As Integer
    End Function
    <DllImport("USER32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, ExactSpelling:=True, _
                SetLastError:=True)> _
    Private Shared Function SendMessage( _
                        ByVal hwnd As Integer, _
                        ByVal wMsg As Integer, _
                        ByVal wParam As Integer, _
                        ByVal lParam As Integer) _
                    As Integer
    End Function

#End Region

    ' CONTACT TILE
    Private Shared _contactTileDirectory As String

    ''' <summary>
    ''' Maps a toast id to the Contact or FacebookContact it was shown for; ShowNativeWLMAlert adds
    ''' entries and they are removed only when the toast closes.
    ''' </summary>
    Private Shared WLMToasts As New Dictionary(Of Integer, Object) ' int >> MDUserMsgObj (fc or c)

    Friend Shared Sub HookEvents()
        ' Uses LocalApplicationData/Temp/MessengerCache when it exists, otherwise
        ' %TEMP%/MessengerCache without checking that folder.
        _contactTileDirectory = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + _
                                "/Temp/MessengerCache"
        If Not Directory.Exists(_contactTileDirectory) _
        Then _contactTileDirectory = Environment.GetEnvironmentVariable("TEMP") + "/MessengerCache"

        AddHandler MessengerAPI.Toasts.ToastClicked, New MessengerAPI.ToastClickedEventHandler(AddressOf ToastClickHandler)
        AddHandler MessengerAPI.Toasts.ToastOptionsClicked, _
            New MessengerAPI.ToastOptionsClickedEventHandler(AddressOf ToastOptionsClickedHandler)
        AddHandler MessengerAPI.Toasts.ToastClosed, New MessengerAPI.ToastClosedEventHandler(AddressOf ToastClosedHandler)

        ' Sign-in and sign-out are only forwarded as MessengerEvents notifications.
        AddHandler MessengerAPI.Wrapper.OnSignIn, New MessengerAPI.SignInHandler(AddressOf SignInHandler)
        AddHandler MessengerAPI.Wrapper.OnSignOut, New MessengerAPI.SignOutHandler(AddressOf SignOutHandler)
    End Sub

    Private Shared Sub SignInHandler()
        MessengerEvents.RaiseSignIn()
    End Sub

    Private Shared Sub SignOutHandler()
        MessengerEvents.RaiseSignOut()
    End Sub

    ' CONTACT TILES
    Public Shared ReadOnly Property ContactTileDirectory() As String
        Get
            Return _contactTileDirectory
        End Get
    End Property

    ' WLM TOASTS
    Private Shared Sub ToastClickHandler(ByVal id As Integer)
        ' Unknown ids, such as that of a toast already closed, are ignored. The two type checks
        ' are independent, and a FacebookContact opens a chat only when the Facebook window and
        ' its IM windows exist.
        If Not WLMToasts.ContainsKey(id) Then Exit Sub

        Dim o As Object = WLMToasts(id)
        If o Is Nothing Then Exit Sub

        If TypeOf o Is FacebookChat.FacebookContact Then
            Dim fc As FacebookChat.FacebookContact = CType(o, FacebookChat.FacebookContact)
            If Not MDMain.Instance.FBWindow Is Nothing Then
                If Not MDMain.Instance.FBWindow.IMWindows Is Nothing Then
                    MDMain.Instance.FBWindow.IMWindows.OpenIMWindow(fc)
                End If
            End If
        End If

        If TypeOf o Is Contact Then
            Dim c As Contact = CType(o, Contact)
            c.OpenIMWindow()
        End If
    End Sub

    ''' <summary>
    ''' The options button opens the settings form that matches the kind of contact the toast was
    ''' shown for.
    ''' </summary>
    Private Shared Sub ToastOptionsClickedHandler(ByVal Cause As Integer)
        If Not WLMToasts.ContainsKey(Cause) Then Exit Sub

        Dim o As Object = WLMToasts(Cause)
        If o Is Nothing Then Exit Sub

        If TypeOf o Is FacebookChat.FacebookContact Then
            MDMain.Instance.ShowSettings(SettingsForms.Facebook_settings, 0) ' facebook settings form
        End If

        If TypeOf o Is Contact Then
            MDMain.Instance.ShowSettings(SettingsForms.Alert_settings, 0) ' alert settings form
        End If
    End Sub

    Private Shared Sub ToastClosedHandler(ByVal id As Integer, ByVal reason As Integer)
        If Not WLMToasts.ContainsKey(id) Then Exit Sub

        WLMToasts.Remove(id)
    End Sub

    ' MethodS
    Public Enum MDSTATUS As Integer
        ONLINE = 2
        BE_RIGHT_BACK = 14
        BUSY = 10
        AWAY = 34
        ON_THE_PHONE = 50
        OUT_TO_LUNCH = 66
        APPEAR_OFFLINE = 6
        IDLE = 18
    End Enum

    Public Shared Sub Block(ByVal strEmail As String, ByVal blocked As Boolean)
        MessengerAPI.Wrapper.Block(strEmail, blocked)
    End Sub

    Public Shared Sub SignOut()
        MessengerAPI.Wrapper.SignOut() ' logoff contact
    End Sub

    ''' <summary>
    ''' Builds the toast text as a name line plus the lower-cased text. A Contact shows its e-mail,
    ''' or its DisplayFriendlyName when AlertShowContactBy is 1 and that name is not empty, and a
    ''' FacebookContact shows its Name. For example, Text "Has Signed In" gives the name, a line
    ''' break and "has signed in".
    ''' </summary>
    Public Shared Sub ShowNativeWLMAlert(ByVal Text As String, ByVal contact As Object)
        If String.IsNullOrEmpty(Text) Then Exit Sub
        If contact Is Nothing Then Exit Sub

        Dim strEmailDisplayname As String = Nothing
        If TypeOf contact Is Contact Then
            Dim c As Contact = CType(contact, Contact)
            strEmailDisplayname = c.Email
            ' Without loaded settings, no toast is shown for a Contact at all.
            If CurrentUser.Settings Is Nothing Then Exit Sub
            If CurrentUser.Settings.AlertShowContactBy = 1 AndAlso Not String.IsNullOrEmpty(c.DisplayFriendlyName) _
            Then strEmailDisplayname = c.DisplayFriendlyName
        End If
        If TypeOf contact Is FacebookChat.FacebookContact Then
            Dim fc As FacebookChat.FacebookContact = CType(contact, FacebookChat.FacebookContact)
            strEmailDisplayname = fc.Name
        End If

        ' For any other object type the name stays Nothing, which concatenates as an empty string,
        ' leaving a leading line break.
        strEmailDisplayname = strEmailDisplayname + vbNewLine + Text.ToLower()
        ' Int(Rnd() * 10000) gives 0 to 9999, and ids are redrawn until one not in WLMToasts turns
        ' up, so open toasts never share an id.
        Dim toastId As Integer = CInt(Int(Rnd() * 10000))
        Do While WLMToasts.ContainsKey(toastId)
            toastId = CInt(Int(Rnd() * 10000))
        Loop
        ' The id is stored before ShowToast, so the handlers can already resolve it once the toast
        ' is up.
        WLMToasts.Add(toastId, contact)

        MessengerAPI.Toasts.ShowToast(strEmailDisplayname, toastId)
    End Sub

    Public Shared Function IsBlocked(ByVal strEmail As String) As Boolean
        Return MessengerAPI.Wrapper.ContactBlocked(strEmail)
    End Function

    Public Shared Sub ChangeStatus(ByVal Status As MessengerAPI.Wrapper.WLMStatus)
        MessengerAPI.Wrapper.ChangeStatus(Status)
    End Sub

    Public Shared Function DeleteContact(ByVal Contact As Contact, ByVal Confrim As Boolean) As Boolean
        If Contact Is Nothing Then Return False
        ' With Confrim, any answer other than No goes ahead with the deletion.
        If Confrim AndAlso MsgBox(String.Format(Language.Contacts("DeleteAsk", "Are you sure you want to delete {0}?"), _
                                Contact.Email), _
                  MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                  "MessengerDiscovery") = MsgBoxResult.No _
           Then Return False

        ' The e-mail is recorded in the registry and dropped from the local contact list and saved
        ' settings before MessengerAPI is asked to delete it. True means the deletion went ahead;
        ' False means a null contact or a No answer.
        RegistrySettings.SaveString("DeleteContact", Contact.Email, False)
        ContactHandler.Contacts.Remove(Contact)
        UserSettings.Save()
        MessengerAPI.Wrapper.DeleteContact(Contact.Email)
        Return True
    End Function

    Public Shared Sub ChangeDisplayPicture(ByVal strPath As String)
        MessengerAPI.Wrapper.ChangeDisplayPicture(strPath)
    End Sub

    Public Shared Sub ChangePSM(ByVal strPSM As String)
        MessengerAPI.Wrapper.ChangePSM(strPSM)
    End Sub

    Public Shared Sub ChangeFriendlyName(ByVal strFN As String)
        MessengerAPI.Wrapper.ChangeFriendlyName(strFN)
    End Sub

    Public Shared Sub SetMDWindowHeight(ByVal Height As Integer)
        SharedValues.SetMDBarHeight(Height)
    End Sub

    Public Shared Sub OpenIMWindow(ByVal strEmail As String)
        MessengerAPI.Wrapper.OpenIMWindow(strEmail)
    End Sub
End Class
