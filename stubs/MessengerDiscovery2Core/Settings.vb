' Stand-in for the MessengerDiscovery2Core bridge that runs inside the messenger client: its general
' settings store, kept for real in an XML file under the user's application data folder.
Imports System.IO
Imports System.Xml.Serialization

Namespace MessengerDiscovery2Core
    Public Class Settings
        Public Shared values As GeneralSettings = Load()

        Public Enum ShowContactByTypes
            Email = 0
            DisplayName = 1
        End Enum

        Public Shared ReadOnly Property FilePath() As String
            Get
                Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MessengerDiscovery 2"), "GeneralSettings.xml")
            End Get
        End Property

        Private Shared Function Load() As GeneralSettings
            Try
                If File.Exists(FilePath) Then
                    Using reader As New StreamReader(FilePath)
                        Return CType(New XmlSerializer(GetType(GeneralSettings)).Deserialize(reader), GeneralSettings)
                    End Using
                End If
            Catch
            End Try
            Return New GeneralSettings
        End Function

        Public Shared Sub SaveSettings()
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
            Using writer As New StreamWriter(FilePath)
                Dim serializer As New XmlSerializer(GetType(GeneralSettings))
                serializer.Serialize(writer, values)
            End Using
        End Sub
    End Class

    Public Class GeneralSettings
        Public Language As String
        Public LastNN, LastNN2, LastNN3, LastNN4, LastNN5, LastNN6 As String
        Public ShowMDBar As Boolean = True
        Public MDTrayMenu As Boolean = True
        Public CopyV2102AlertSkin As Boolean
        Public DisableDoubleClickGroup As Boolean
        Public DisablePhotoshare As Boolean
        Public NoBlink As Boolean
        Public NoNudgeShake As Boolean
        Public RecvBringToFront As Boolean
        Public ShowRecentFN As Boolean
        Public UnlimitedFileTransfer As Boolean
        Public UnlimitedNudges As Boolean
        ''' <summary>The loopback port the messenger client is pointed at, and the program listens on.</summary>
        Public DiscoveryPort As Integer = 1864
        ''' <summary>The loopback port of the line channel to the messenger client stand-in.</summary>
        Public BridgePort As Integer = 1865
    End Class
End Namespace
