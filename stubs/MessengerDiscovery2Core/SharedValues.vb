' Stand-in for the values the bridge shares between the program and the messenger client.
Namespace MessengerDiscovery2Core
    Public Class SharedValues
        Public Shared CLCaption As String
        Public Shared LanguageFilePath As String
        Public Shared MDBarHeight As Integer

        Public Shared ReadOnly Property DiscoveryPort() As Integer
            Get
                Return Settings.values.DiscoveryPort
            End Get
        End Property

        ''' <summary>The messenger window gives the bar the height the program asks for.</summary>
        Public Shared Event MDBarHeightChanged(ByVal Height As Integer)

        Public Shared Sub SetMDBarHeight(ByVal Height As Integer)
            MDBarHeight = Height
            RaiseEvent MDBarHeightChanged(Height)
        End Sub

        Public Shared Sub UpdateMDBar()
        End Sub
    End Class

    ''' <summary>The messenger client's windows: there is no real client window here.</summary>
    Public Class MessengerWindows
        Public Shared ContactListWindowHandle As IntPtr = IntPtr.Zero
    End Class
End Namespace
