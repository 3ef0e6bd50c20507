' Stand-in for the bridge's API into the messenger client. Every call goes as one line over a
' loopback channel (Settings.values.BridgePort) to the messenger client stand-in, which carries it
' out on the protocol; the lines the client sends back raise the sign-in, sign-out and toast events.
'   to the client:   STATUS code | SIGNOUT | BLOCK email 1|0 | DELETE email | DP path | PSM text |
'                    NAME text | OPENIM email | TOAST id text   (text with line breaks as \n)
'   from the client: SIGNIN email | SIGNOUT | BLOCKED email 1|0 | TOASTCLICK id | TOASTOPTIONS id |
'                    TOASTCLOSE id reason
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace MessengerDiscovery2Core
    Public Class MessengerAPI
        Public Delegate Sub SignInHandler()
        Public Delegate Sub SignOutHandler()
        Public Delegate Sub ToastClickedEventHandler(ByVal id As Integer)
        Public Delegate Sub ToastOptionsClickedEventHandler(ByVal Cause As Integer)
        Public Delegate Sub ToastClosedEventHandler(ByVal id As Integer, ByVal reason As Integer)

        Private Shared listener As TcpListener
        Private Shared writer As StreamWriter
        Private Shared ReadOnly blocked As New List(Of String)

        ''' <summary>Starts listening for the messenger client on first use.</summary>
        Shared Sub New()
            Try
                listener = New TcpListener(IPAddress.Loopback, Settings.values.BridgePort)
                listener.Start()
                Dim t As New Thread(AddressOf AcceptClients)
                t.IsBackground = True
                t.Start()
            Catch ex As Exception
                Console.WriteLine("Bridge channel: " & ex.Message)
            End Try
        End Sub

        Private Shared Sub AcceptClients()
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = client.GetStream()
                writer = New StreamWriter(stream)
                writer.AutoFlush = True
                Dim reader As New StreamReader(stream)
                Try
                    Dim line As String = reader.ReadLine()
                    Do Until line Is Nothing
                        Received(line)
                        line = reader.ReadLine()
                    Loop
                Catch
                End Try
                writer = Nothing
            Loop
        End Sub

        Private Shared Sub Received(ByVal line As String)
            Dim parts() As String = line.Split(" "c)
            Select Case parts(0)
                Case "SIGNIN" : Wrapper.RaiseSignIn()
                Case "SIGNOUT" : Wrapper.RaiseSignOut()
                Case "BLOCKED"
                    SyncLock blocked
                        blocked.Remove(parts(1).ToLower)
                        If parts(2) = "1" Then blocked.Add(parts(1).ToLower)
                    End SyncLock
                Case "TOASTCLICK" : Toasts.RaiseClicked(CInt(parts(1)))
                Case "TOASTOPTIONS" : Toasts.RaiseOptionsClicked(CInt(parts(1)))
                Case "TOASTCLOSE" : Toasts.RaiseClosed(CInt(parts(1)), CInt(parts(2)))
            End Select
        End Sub

        Friend Shared Sub Send(ByVal line As String)
            Try
                If writer IsNot Nothing Then writer.WriteLine(line.Replace(vbCrLf, "\n").Replace(vbLf, "\n"))
            Catch
            End Try
        End Sub

        Public Class Wrapper
            Public Enum WLMStatus
                WLMStatus_Online
                WLMStatus_Busy
                WLMStatus_Away
                WLMStatus_BeRightBack
                WLMStatus_OnThePhone
                WLMStatus_OutToLunch
                WLMStatus_Idle
                WLMStatus_InvisibleAppearingOffline
            End Enum

            ''' <summary>Hooking the sign-in events opens the channel, so the client's sign-in reaches them.</summary>
            Shared Sub New()
                System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(MessengerAPI).TypeHandle)
            End Sub

            Public Shared Event OnSignIn As SignInHandler
            Public Shared Event OnSignOut As SignOutHandler

            Friend Shared Sub RaiseSignIn()
                RaiseEvent OnSignIn()
            End Sub

            Friend Shared Sub RaiseSignOut()
                RaiseEvent OnSignOut()
            End Sub

            Public Shared Sub ChangeStatus(ByVal Status As WLMStatus)
                Dim codes() As String = {"NLN", "BSY", "AWY", "BRB", "PHN", "LUN", "IDL", "HDN"}
                Send("STATUS " & codes(Status))
            End Sub

            Public Shared Sub SignOut()
                Send("SIGNOUT")
            End Sub

            Public Shared Sub Block(ByVal strEmail As String, ByVal blocked As Boolean)
                Send("BLOCK " & strEmail & If(blocked, " 1", " 0"))
            End Sub

            Public Shared Function ContactBlocked(ByVal strEmail As String) As Boolean
                SyncLock MessengerAPI.blocked
                    Return MessengerAPI.blocked.Contains(strEmail.ToLower)
                End SyncLock
            End Function

            Public Shared Sub DeleteContact(ByVal strEmail As String)
                Send("DELETE " & strEmail)
            End Sub

            Public Shared Sub ChangeDisplayPicture(ByVal strPath As String)
                Send("DP " & strPath)
            End Sub

            Public Shared Sub ChangePSM(ByVal strPSM As String)
                Send("PSM " & strPSM)
            End Sub

            Public Shared Sub ChangeFriendlyName(ByVal strFN As String)
                Send("NAME " & strFN)
            End Sub

            Public Shared Sub OpenIMWindow(ByVal strEmail As String)
                Send("OPENIM " & strEmail)
            End Sub
        End Class

        Public Class Toasts
            Public Shared Event ToastClicked As ToastClickedEventHandler
            Public Shared Event ToastOptionsClicked As ToastOptionsClickedEventHandler
            Public Shared Event ToastClosed As ToastClosedEventHandler

            Public Shared Sub ShowToast(ByVal text As String, ByVal id As Integer)
                Send("TOAST " & id & " " & text)
            End Sub

            Friend Shared Sub RaiseClicked(ByVal id As Integer)
                RaiseEvent ToastClicked(id)
            End Sub

            Friend Shared Sub RaiseOptionsClicked(ByVal id As Integer)
                RaiseEvent ToastOptionsClicked(id)
            End Sub

            Friend Shared Sub RaiseClosed(ByVal id As Integer, ByVal reason As Integer)
                RaiseEvent ToastClosed(id, reason)
            End Sub
        End Class
    End Class
End Namespace
