' Finds plugin DLLs in a per-user folder, keeps one LoadedPlugin record per DLL in the shared
' Plugins list, and stores each record's settings in an XML file beside its DLL. LoadPlugins runs
' once and reads those XML files. UpdatePlugins works only after that and adds DLLs that have
' appeared since. RefreshLoadedPlugins applies Enabled changes, and SavePluginData writes the
' settings back. Instances are created only in LoadPlugIn, and Raise_ParseCommand passes a
' protocol command to the live ones.
Imports System.Reflection
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports MessengerDiscovery2Core

''' <summary>
''' Serialized to the XML file beside its DLL; PlugIn is excluded, so the live instance is rebuilt
''' on each run.
''' </summary>
<Serializable()> _
Public Class LoadedPlugin
    <XmlIgnore()> Public PlugIn As IMDPlugin
    Public Enabled As Boolean = True
    Public Path As String
    Public Author As String
    Public Name As String
    Public DeleteOnStartup As Boolean = False
    Public Sub New()
    End Sub
End Class

Class PluginHandler
    Private Shared _path As String
    Public Shared ReadOnly Plugins As New List(Of LoadedPlugin)
    ''' <summary>
    ''' Set by the first LoadPlugins; later calls return at once, and UpdatePlugins does nothing
    ''' until it is set.
    ''' </summary>
    Private Shared _loaded As Boolean
    Shared Sub New()
        EnsurePluginPath()
    End Sub

    Private Shared Sub EnsurePluginPath()
        _path = PluginsDirectory
        ' PluginsDirectory ends in a backslash, so Directory here is the Plugins folder itself;
        ' CreateDirectory also creates any missing parent folders.
        Dim PathInfo As New FileInfo(_path)
        If PathInfo.Directory.Exists = False Then
            Directory.CreateDirectory(_path)
        End If
    End Sub

    Public Shared ReadOnly Property PluginsDirectory() As String
        Get
            Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & _
                "\MessengerDiscovery 2\Plugins\"
        End Get
    End Property

    Public Shared Sub LoadPlugins()
        If _loaded Then Exit Sub
        _loaded = True
        Dim dirpath As New DirectoryInfo(_path)
        Dim plugFileInfo() As FileInfo = dirpath.GetFiles("*.dll")
        For Each plugfile As FileInfo In plugFileInfo
            Try
                Dim curPlugin As New LoadedPlugin
                Dim reader As XmlSerializer
                reader = New XmlSerializer(GetType(LoadedPlugin))
                Try
                    ' The settings file is the DLL path with its last three characters replaced,
                    ' e.g. Foo.dll becomes Foo.xml; if it is missing or unreadable, the defaults
                    ' stand: enabled and not deleted.
                    Using ConfigStream As New StreamReader(plugfile.FullName.Substring(0, plugfile.FullName.Length - 3) & "xml")
                        curPlugin = CType(reader.Deserialize(ConfigStream), LoadedPlugin)
                    End Using
                Catch ex As Exception
                End Try
                curPlugin.Path = plugfile.FullName
                If curPlugin.DeleteOnStartup Then
                    Try
                        File.Delete(plugfile.FullName)
                        File.Delete(plugfile.FullName.Substring(0, plugfile.FullName.Length - 3) & "xml")
                    Catch ex As Exception

                    End Try
                    Continue For
                End If
                ' Disabled plugins are still listed, without an instance, so RefreshLoadedPlugins
                ' can load them later.
                If curPlugin.Enabled Then
                    Dim NewPlugIn As IMDPlugin = LoadPlugIn(plugfile.FullName)
                    If NewPlugIn IsNot Nothing Then
                        NewPlugIn.Initialize()
                        curPlugin.PlugIn = NewPlugIn
                        curPlugin.Author = NewPlugIn.Author
                        curPlugin.Name = NewPlugIn.Name
                    End If
                End If
                Plugins.Add(curPlugin)
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Adds DLLs not yet in Plugins by comparing full paths. Unlike LoadPlugins, it reads no XML
    ''' file and adds a record only when an instance was created, so a DLL with no plugin type is
    ''' tried again on every call.
    ''' </summary>
    Public Shared Sub UpdatePlugins()
        If _loaded = False Then Exit Sub
        Dim dirpath As New DirectoryInfo(_path)
        Dim plugFileInfo() As FileInfo = dirpath.GetFiles("*.dll")
        For Each plugfile As FileInfo In plugFileInfo
            Dim alreadyLoaded As Boolean = False
            For Each item As LoadedPlugin In Plugins
                If item.Path = plugfile.FullName Then
                    alreadyLoaded = True
                    Exit For
                End If
            Next
            If alreadyLoaded Then Continue For
            Try
                Dim curPlugin As New LoadedPlugin
                curPlugin.Path = plugfile.FullName
                Dim NewPlugIn As IMDPlugin = LoadPlugIn(plugfile.FullName)
                If NewPlugIn IsNot Nothing Then
                    NewPlugIn.Initialize()
                    curPlugin.PlugIn = NewPlugIn
                    curPlugin.Author = NewPlugIn.Author
                    curPlugin.Name = NewPlugIn.Name
                    Plugins.Add(curPlugin)
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    Friend Shared Sub RefreshLoadedPlugins()
        For Each PlugIn As LoadedPlugin In Plugins
            ' Disabling only drops the reference, and the loaded assembly stays in the process.
            ' Enabling reloads the plugin from Path and calls Initialize on the new instance.
            If PlugIn.Enabled = False And PlugIn.PlugIn IsNot Nothing Then
                PlugIn.PlugIn = Nothing
            ElseIf PlugIn.Enabled And PlugIn.PlugIn Is Nothing Then
                Dim NewPlugIn As IMDPlugin = LoadPlugIn(PlugIn.Path)
                If NewPlugIn IsNot Nothing Then
                    NewPlugIn.Initialize()
                    PlugIn.PlugIn = NewPlugIn
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each record goes to its own XML file; a failure on one file is ignored and the rest are
    ''' still written.
    ''' </summary>
    Friend Shared Sub SavePluginData()
        Try
            Dim writer As New XmlSerializer(GetType(LoadedPlugin))
            For Each PlugIn As LoadedPlugin In Plugins
                Try
                    Dim ConfigStream As New StreamWriter(PlugIn.Path.Substring(0, PlugIn.Path.Length - 3) & "xml")
                    writer.Serialize(ConfigStream, PlugIn)
                    ConfigStream.Close()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Scans every type in the assembly for one that implements the interface with this full name;
    ''' if several match, the last one's instance is returned. Any load, type or construction error
    ''' yields Nothing.
    ''' </summary>
    Private Shared Function LoadPlugIn(ByVal LoadPath As String) As IMDPlugin
        Dim PluginInterface As System.Type
        Dim PlugIn As IMDPlugin = Nothing

        Try
            Dim ass As Assembly = Assembly.LoadFile(LoadPath)
            Dim types() As Type = ass.GetTypes()

            For Each sendertype As Type In types
                PluginInterface = sendertype.GetInterface("MessengerDiscovery2.IMDPlugin")
                If PluginInterface IsNot Nothing Then
                    PlugIn = CType(ass.CreateInstance(sendertype.FullName), IMDPlugin)
                End If
            Next
        Catch
        End Try

        Return PlugIn
    End Function

    ''' <summary>
    ''' Every enabled plugin with an instance sees the command, even after another has handled it,
    ''' and the result is True if any returned True. An exception stops the pass and returns what
    ''' was gathered so far.
    ''' </summary>
    Friend Shared Function Raise_ParseCommand(ByVal strCommand As String, ByVal strParams As String, ByVal Connection As WLMConnection) As Boolean
        Dim Handled As Boolean = False
        Try
            For Each Plugin As LoadedPlugin In Plugins
                If Plugin.PlugIn IsNot Nothing AndAlso Plugin.Enabled Then
                    If Plugin.PlugIn.ParseCommand(strCommand, strParams, Connection) Then Handled = True
                End If
            Next
        Catch
        End Try
        Return Handled
    End Function

End Class
