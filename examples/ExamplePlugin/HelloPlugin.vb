''' <summary>
''' An example plugin: answers !hello in the conversation window with a greeting, counting the
''' greetings it gave; Configure shows that count.
''' </summary>
Public Class HelloPlugin
    Implements IMDPlugin

    Private Greetings As Integer

    Public Sub Initialize() Implements IMDPlugin.Initialize
        Greetings = 0
    End Sub

    Public ReadOnly Property Author() As String Implements IMDPlugin.Author
        Get
            Return "Example Author"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IMDPlugin.Name
        Get
            Return "Hello Plugin"
        End Get
    End Property

    Public ReadOnly Property Icon() As Icon Implements IMDPlugin.Icon
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>Returns True for the commands this plugin handles; the program answers the rest.</summary>
    Public Function ParseCommand(ByVal Command As String, ByVal Params As String, ByVal Connection As WLMConnection) As Boolean Implements IMDPlugin.ParseCommand
        If Command <> "hello" Then Return False
        Greetings += 1
        ' To the user's own window only: the contact sees nothing.
        Connection.SendActionMessage("Hello from the example plugin" & If(String.IsNullOrEmpty(Params), "", ", " & Params) & "!", True, False)
        Return True
    End Function

    Public Sub Delete() Implements IMDPlugin.Delete
    End Sub

    Public Sub Configure() Implements IMDPlugin.Configure
        MsgBox(Name & " has said hello " & Greetings & " time(s).", MsgBoxStyle.Information, Name)
    End Sub
End Class
