Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' One thread with a message loop that owns the main form, so that the program's Invoke and
''' BeginInvoke calls on it are answered whichever test thread makes them.
''' </summary>
Public Module UiThread
    Private Parking As Control

    ''' <summary>
    ''' Runs the action on the UI thread, waits for it and rethrows what it threw. After 20 s it
    ''' fails, naming the open forms (a message box would wait for ever).
    ''' </summary>
    Public Sub OnUi(ByVal action As Action)
        SyncLock GetType(UiThread)
            If Parking Is Nothing Then
                Dim ready As New ManualResetEvent(False)
                Dim t As New Thread(Sub()
                                        Parking = New Control
                                        Dim h As IntPtr = Parking.Handle
                                        ready.Set()
                                        Application.Run()
                                    End Sub)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                ready.WaitOne()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        Dim r As IAsyncResult = Parking.BeginInvoke(New MethodInvoker(Sub()
                                             Try
                                                 action()
                                             Catch ex As Exception
                                                 failure = ex
                                             End Try
                                         End Sub))
        If Not r.AsyncWaitHandle.WaitOne(20000) Then
            Dim names As String = ""
            For Each f As Form In Application.OpenForms : names &= f.GetType().Name & ":" & f.Text & ":" & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)) & "; " : Next
            Throw New TimeoutException("The UI thread is still busy; open: " & names)
        End If
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Public Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Dim result As T
        OnUi(Sub() result = f())
        Return result
    End Function

    ''' <summary>Lets the UI thread handle its messages (timers, queued calls) for a while.</summary>
    Public Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub
End Module
