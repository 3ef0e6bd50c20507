''' <summary>
''' The known contacts of the signed-in user, kept in the user's settings.
''' </summary>
Public Class ContactHandler
    Public Shared ReadOnly Property Contacts() As List(Of Contact)
        Get
            Return CurrentUser.Settings.Contacts
        End Get
    End Property

    ''' <summary>Case-insensitive. With create set, an unknown email is added to the list.</summary>
    Public Shared Function Find(ByVal strEmail As String, ByVal create As Boolean) As Contact
        If String.IsNullOrEmpty(strEmail) Then Return Nothing
        SyncLock Contacts
            For Each c As Contact In Contacts
                If String.Equals(c.Email, strEmail, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            If Not create Then Return Nothing
            Dim NewContact As New Contact
            NewContact.Email = strEmail
            Contacts.Add(NewContact)
            Return NewContact
        End SyncLock
    End Function

    ''' <summary>The list loads and saves with the user's settings file; every contact starts offline.</summary>
    Public Shared Sub Load()
        For Each c As Contact In Contacts
            c.StatusCode = Nothing
            c.PreviousStatusCode = Nothing
        Next
    End Sub

    Public Shared Sub Save()
    End Sub
End Class
