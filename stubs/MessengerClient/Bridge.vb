' Stand-in for the messenger client's side of the bridge (MessengerDiscovery2Core.MessengerAPI):
' a loopback line channel on which the client reports SIGNIN email, SIGNOUT, BLOCKED email 1|0 and
' the toast replies, and takes the bridge's requests (carried out by ClientMain.BridgeRequest).
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Module Bridge
    Private port As Integer
    Private writer As StreamWriter

    ''' <summary>Connects to 127.0.0.1:port, and again whenever the channel ends.</summary>
    Public Sub Start(ByVal bridgePort As Integer)
        port = bridgePort
        Dim t As New Thread(AddressOf Run)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Run()
        Dim told As Boolean = False
        Do
            Try
                Dim client As New TcpClient("127.0.0.1", port)
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim w As New StreamWriter(stream)
                w.AutoFlush = True
                Say("(bridge channel open on port " & port & ")")
                told = False
                SyncLock Gate
                    writer = w
                    ' Tells a bridge that comes up late what it missed.
                    If SignedIn Then Send("SIGNIN " & MyEmail)
                    For Each email As String In Blocked
                        Send("BLOCKED " & email & " 1")
                    Next
                End SyncLock
                Dim line As String = reader.ReadLine()
                Do Until line Is Nothing
                    Say("<< [bridge] " & line)
                    SyncLock Gate
                        BridgeRequest(line)
                    End SyncLock
                    line = reader.ReadLine()
                Loop
                SyncLock Gate
                    writer = Nothing
                End SyncLock
                client.Close()
                Say("(bridge channel closed)")
            Catch ex As Exception
                If Not told Then Say("(bridge channel: waiting for 127.0.0.1:" & port & ")")
                told = True
            End Try
            Thread.Sleep(1000)
        Loop
    End Sub

    Public Sub Send(ByVal line As String)
        SyncLock Gate
            If writer Is Nothing Then Return
            Say(">> [bridge] " & line)
            Try
                writer.WriteLine(line)
            Catch ex As Exception
                writer = Nothing
            End Try
        End SyncLock
    End Sub
End Module
