Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms

' The program's parts are shared statics (MDMain.Instance, CurrentUser.Settings), and two threads
' building forms at once upset Mono's drawing: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The hidden main form and the event log on a thread of their own that pumps messages, as the
''' program has them, so the parts that Invoke onto the UI thread run; the bridge channel on a free
''' port; and the event log's rows.
''' </summary>
Public Module MessengerTestHost
    Private ReadOnly Lock As New Object
    Private Started As Boolean
    Private BridgeEnd As MDStreamReader

    Public Function UiMain() As MDMain
        SyncLock Lock
            If Not Started Then
                TestHost.Main()
                OnUi(Sub() Language.Refreshlanguage()) ' as MDMain's Load does: it relabels the windows
                Started = True
            End If
        End SyncLock
        Return MDMain.Instance
    End Function

    ''' <summary>The event log's rows as "email: event", once what was queued for it has run.</summary>
    Public Function Rows() As List(Of String)
        Return OnUi(Function()
                        Dim l As New List(Of String)
                        For Each item As ListViewItem In frmEventLog.Instance.lstEvents.Items
                            l.Add(item.SubItems(1).Text & ": " & item.SubItems(2).Text)
                        Next
                        Return l
                    End Function)
    End Function

    ''' <summary>Connects as the messenger client to the bridge channel, once.</summary>
    Public Sub OpenBridge()
        SyncLock Lock
            If BridgeEnd Is Nothing Then
                MessengerDiscovery2Core.MessengerAPI.Wrapper.ChangePSM(Nothing)
                Dim listener As TcpListener = GetType(MessengerDiscovery2Core.MessengerAPI).GetField("listener", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
                Dim c As New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
                c.ReceiveTimeout = 5000
                BridgeEnd = New MDStreamReader(c.GetStream())
                Thread.Sleep(300)
            End If
        End SyncLock
    End Sub

    ''' <summary>The next line the program sent over the bridge channel to the messenger client.</summary>
    Public Function BridgeLine() As String
        Return BridgeEnd.ReadLine()
    End Function

    ''' <summary>A line and its payload, as the relay's peers write them.</summary>
    Public Sub SendPayload(ByVal peer As TcpClient, ByVal header As String, ByVal payload As String)
        Send(peer, header & " " & Encoding.UTF8.GetByteCount(payload) & vbCrLf & payload)
    End Sub

    Public Function TextMessage(ByVal text As String) As String
        Return "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & "X-MMS-IM-Format: FN=Arial; EF=B; CO=ff; PF=22" & vbCrLf & vbCrLf & text
    End Function

    ''' <summary>Reads lines, with the payload of those that carry one, until one starts with the prefix; returns it with its payload.</summary>
    Public Function ReadUntil(ByVal reader As MDStreamReader, ByVal prefix As String) As String
        Do
            Dim line As String = reader.ReadLine()
            Dim fields() As String = line.Split(" "c)
            Dim payload As String = ""
            If "MSG UBX UUX ADL RML NFY SDG".Contains(fields(0)) AndAlso IsNumeric(fields(fields.Length - 1)) Then
                Dim b(CInt(fields(fields.Length - 1)) - 1) As Byte
                reader.ReadAbsolute(b)
                payload = vbCrLf & Encoding.UTF8.GetString(b)
            End If
            If line.StartsWith(prefix) Then Return line & payload
        Loop
    End Function
End Module
