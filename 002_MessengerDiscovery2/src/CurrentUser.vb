''' <summary>
''' The signed-in user. It inherits Contact only for its Statuses; the user's own contact record is
''' AsContact.
''' </summary>
Public NotInheritable Class CurrentUser
    Inherits Contact

    Public Shared Settings As CurrentUserSettings = UserSettings.Values
    Public Shared FriendlyName As String
    Public Shared MSNObj As String
    Public Shared ReadOnly AsContact As New Contact

    Private Sub New()
    End Sub

    Public Shared Shadows Property Email() As String
        Get
            Return AsContact.Email
        End Get
        Set(ByVal value As String)
            AsContact.Email = value
        End Set
    End Property

    Public Shared Shadows Property FriendlyNameEncoded() As String
        Get
            Return AsContact.FriendlyNameEncoded
        End Get
        Set(ByVal value As String)
            AsContact.FriendlyNameEncoded = value
        End Set
    End Property

    Public Shared Shadows Property StatusCode() As String
        Get
            Return AsContact.StatusCode
        End Get
        Set(ByVal value As String)
            AsContact.StatusCode = value
        End Set
    End Property

    Public Shared Shadows ReadOnly Property PreviousStatusCode() As String
        Get
            Return AsContact.PreviousStatusCode
        End Get
    End Property

    Public Shared Shadows ReadOnly Property Status() As Statuses
        Get
            Return AsContact.Status
        End Get
    End Property

    ''' <summary>The program's folder in the user's application data (made if missing), there before any sign-in.</summary>
    Public Shared ReadOnly Property StorePath() As String
        Get
            Return IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MessengerDiscovery 2")).FullName
        End Get
    End Property
End Class
