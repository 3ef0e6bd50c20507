Imports System.Net
Imports System.Net.Sockets
Imports System.IO

''' <summary>The hidden main form the program's parts reach, and loopback sockets for relays.</summary>
Public Module TestHost
    Private ReadOnly Lock As New Object

    Public Function Main() As MDMain
        SyncLock Lock
            MessengerDiscovery2Core.Settings.values.BridgePort = 0
            ' Mono's HttpUtility otherwise takes its encoder from the web configuration, which takes
            ' over the test host's configuration: appSettings would then read empty.
            System.Web.Util.HttpEncoder.Current = New System.Web.Util.HttpEncoder
            If MDMain.Instance Is Nothing Then OnUi(Sub()
                                                        Dim m As New MDMain
                                                        m.Alerts = New Alerts
                                                        m.PinnedContacts = New PinnedContacts
                                                        Dim log As New frmEventLog
                                                        Dim h As IntPtr = m.Handle, h2 As IntPtr = log.Handle
                                                    End Sub)
            Return MDMain.Instance
        End SyncLock
    End Function

    ''' <summary>Returns both ends of a loopback connection.</summary>
    Public Sub SocketPair(ByRef near As TcpClient, ByRef far As TcpClient)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        near = New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
        far = listener.AcceptTcpClient()
        listener.Stop()
    End Sub

    ''' <summary>
    ''' A relay as MDMain builds it: the returned client talks to the program's client side, the
    ''' returned server to its server side.
    ''' </summary>
    Public Function Relay(ByRef client As TcpClient, ByRef server As TcpClient) As WLMConnection
        Main()
        Dim clientEnd As TcpClient = Nothing, serverEnd As TcpClient = Nothing
        SocketPair(client, clientEnd)
        SocketPair(server, serverEnd)
        Dim connection As New WLMConnection(clientEnd, serverEnd)
        connection.StartTransferTheads()
        client.ReceiveTimeout = 5000
        server.ReceiveTimeout = 5000
        Return connection
    End Function

    Public Sub Send(ByVal peer As TcpClient, ByVal text As String)
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(text)
        peer.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>Reads one line as the relay wrote it, without its line end.</summary>
    Public Function ReadLine(ByVal peer As TcpClient) As String
        Return New MDStreamReader(peer.GetStream()).ReadLine()
    End Function
End Module
