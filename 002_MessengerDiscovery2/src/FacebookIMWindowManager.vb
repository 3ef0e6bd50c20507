''' <summary>
''' Keeps one chat window per contact ID and routes status, colour and shutdown changes to the open
''' windows. Find either returns a live window or builds one with the stored colour, announces it
''' and tracks it in Windows. The FormClosed handler takes each window back out of that list, so the
''' list follows what the user closes.
''' </summary>
Public Class FacebookIMWindowManager
    Private mMain As MDMain
    Public Windows As New List(Of FacebookIMWindow)

    Public Sub New(ByVal oMain As MDMain)
        mMain = oMain
    End Sub

    Public Function Find(ByVal Contact As FacebookChat.FacebookContact) As FacebookIMWindow
        Try
            For Each IMWindow As FacebookIMWindow In Windows
                ' Windows match on contact ID alone, and disposed ones are passed over, so a
                ' disposed window never blocks creating a new one.
                If IMWindow.Contact.ID = Contact.ID AndAlso Not IMWindow.IsDisposed Then Return IMWindow
            Next
            ' No current window exists, so create one
            Dim NewW As FacebookIMWindow = New FacebookIMWindow(mMain, Contact, RegistrySettings.GetWLMColour(mMain))
            ' Without this handler, closed windows would stay in Windows after the user closes
            ' them.
            AddHandler NewW.FormClosed, AddressOf FacebookIMWindow_FormClosed
            MessengerEvents.RaiseFacebookIMWindowOpened(NewW)
            Windows.Add(NewW)
            Return NewW
        Catch ex As Exception
            MsgBox("Exception on FacebookIMWindowManager.Find: " & ex.Message)
        End Try
        ' Reached only when the search or creation throws. The error is shown, and callers get Nothing.
        Return Nothing
    End Function

    Public Function OpenIMWindow(ByVal oContact As FacebookChat.FacebookContact) As FacebookIMWindow
        ' Find creates the window when none is open, so this shows either an existing or a new
        ' one; when creating it fails, nothing is shown.
        Dim IMWindow As FacebookIMWindow = mMain.FBWindow.IMWindows.Find(oContact)
        If IMWindow Is Nothing Then Return Nothing
        If IMWindow.WindowState = FormWindowState.Minimized Then IMWindow.WindowState = FormWindowState.Normal
        IMWindow.Show()
        IMWindow.BringToFront()
        Return IMWindow
    End Function

    Public Sub UpdateContactStatus(ByVal Contact As FacebookChat.FacebookContact)
        For Each IMWindow As FacebookIMWindow In Windows
            ' Invalidate only queues a repaint, so the window redraws itself from the contact's
            ' current state.
            If IMWindow.Contact.ID = Contact.ID AndAlso Not IMWindow.IsDisposed Then IMWindow.Invalidate()
        Next
    End Sub

    Public Sub CloseWindows()
        Try
            ' Close raises FormClosed, which removes the window from Windows, so looping over
            ' Windows itself would change the list during the For Each and throw.
            Dim WindowsCopy As New List(Of FacebookIMWindow)(Windows)
            For Each Window As FacebookIMWindow In WindowsCopy
                Window.Close()
            Next
            WindowsCopy.Clear()
            Windows.Clear()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub UpdateBGColor(ByVal BGColor As Color)
        Try
            For Each IMWindow As FacebookIMWindow In Windows
                If Not IMWindow.IsDisposed Then IMWindow.UpdateBGColor(BGColor)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FacebookIMWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Windows.Remove(CType(sender, FacebookIMWindow))
    End Sub
End Class
