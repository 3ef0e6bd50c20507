' Stand-in for the messenger service (the notification server and its switchboards) that the
' messenger client signs in to and that MessengerDiscovery 2 relays. Loopback only.
'   mono MessengerServer.exe nsPort sbPort [idleSeconds]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module ServerMain
    ''' <summary>All state below is read and changed under this lock.</summary>
    Public ReadOnly Gate As New Object
    ''' <summary>Signed-in notification sessions by lower-case email.</summary>
    Public ReadOnly Users As New Dictionary(Of String, NotificationSession)
    ''' <summary>Each user's list bits (1 forward, 2 allow, 4 block) by contact, kept across sign-ins.</summary>
    Public ReadOnly Lists As New Dictionary(Of String, Dictionary(Of String, Integer))
    ''' <summary>Each user's last friendly name (URL-encoded), kept across sign-ins.</summary>
    Public ReadOnly Names As New Dictionary(Of String, String)
    Public NsPort As Integer = 1863
    Public SbPort As Integer = 1864
    Public IdleSeconds As Integer = 120

    Sub Main(ByVal args() As String)
        If args.Length >= 1 Then NsPort = CInt(args(0))
        If args.Length >= 2 Then SbPort = CInt(args(1)) Else SbPort = NsPort + 1
        If args.Length >= 3 Then IdleSeconds = CInt(args(2))

        Dim ns As New TcpListener(IPAddress.Loopback, NsPort)
        Dim sb As New TcpListener(IPAddress.Loopback, SbPort)
        ns.Start()
        sb.Start()
        Log("Notification server on 127.0.0.1:" & NsPort & ", switchboard on 127.0.0.1:" & SbPort & _
            ", switchboard idle timeout " & IdleSeconds & " s")

        Dim t As New Thread(AddressOf Switchboard.IdleWatch)
        t.IsBackground = True
        t.Start()
        t = New Thread(Sub() AcceptLoop(sb, False))
        t.IsBackground = True
        t.Start()
        AcceptLoop(ns, True)
    End Sub

    Private Sub AcceptLoop(ByVal listener As TcpListener, ByVal notification As Boolean)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim conn As New LineConnection(client)
            Dim t As Thread
            If notification Then
                Dim session As New NotificationSession(conn)
                t = New Thread(AddressOf session.Run)
            Else
                Dim member As New SwitchboardMember(conn)
                t = New Thread(AddressOf member.Run)
            End If
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Public Sub Log(ByVal text As String)
        SyncLock Console.Out
            Try
                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & text)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>The list bits that owner holds for contact.</summary>
    Public Function ListBits(ByVal owner As String, ByVal contact As String) As Integer
        Dim list As Dictionary(Of String, Integer) = Nothing
        If Not Lists.TryGetValue(owner.ToLower, list) Then Return 0
        Dim bits As Integer = 0
        list.TryGetValue(contact.ToLower, bits)
        Return bits
    End Function

    Public Sub SetListBits(ByVal owner As String, ByVal contact As String, ByVal bits As Integer)
        If Not Lists.ContainsKey(owner.ToLower) Then Lists(owner.ToLower) = New Dictionary(Of String, Integer)
        Lists(owner.ToLower)(contact.ToLower) = bits
    End Sub

    ''' <summary>"alice@x", "1:alice@x" and "alice@x;{guid}" all give "alice@x".</summary>
    Public Function PlainEmail(ByVal email As String) As String
        If email.Contains(":") Then email = email.Substring(email.IndexOf(":") + 1)
        If email.Contains(";") Then email = email.Substring(0, email.IndexOf(";"))
        Return email
    End Function

    Public Function FindUser(ByVal email As String) As NotificationSession
        Dim user As NotificationSession = Nothing
        Users.TryGetValue(PlainEmail(email).ToLower, user)
        Return user
    End Function

    Private ReadOnly random As New Random
    Public Function NewAuth() As String
        SyncLock random
            Return random.Next(10000000, 99999999).ToString & "." & random.Next(10000000, 99999999).ToString
        End SyncLock
    End Function

    Public Function NewNumber() As Integer
        SyncLock random
            Return random.Next(10000000, 99999999)
        End SyncLock
    End Function
End Module
