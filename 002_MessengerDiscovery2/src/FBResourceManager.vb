Imports System.Net
Imports System.Threading

''' <summary>
''' Keeps Facebook pictures in a cache folder. GetFile gives the cached file's path, or Nothing while
''' it is downloaded in the background; GotResource then comes on the UI thread.
''' </summary>
Public Class FBResourceManager
    Public Event GotResource(ByVal strUrl As String, ByVal ID As Long)
    Private ReadOnly Context As SynchronizationContext = SynchronizationContext.Current

    Public Shared ReadOnly Property CachePath() As String
        Get
            Return IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MessengerDiscovery 2"), "Facebook Cache")
        End Get
    End Property

    ''' <summary>The cache file for a URL, named by the URL's hash; Nothing for an empty URL.</summary>
    Public Function PathFromURL(ByVal strUrl As String) As String
        If String.IsNullOrEmpty(strUrl) Then Return Nothing
        Using sha As New System.Security.Cryptography.SHA1Managed
            Dim hash As String = BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(strUrl))).Replace("-", "")
            Return IO.Path.Combine(CachePath, hash & IO.Path.GetExtension(New Uri(strUrl).AbsolutePath))
        End Using
    End Function

    Public Function GetFile(ByVal strUrl As String, ByVal ID As Long) As String
        Dim strPath As String = PathFromURL(strUrl)
        If strPath Is Nothing Then Return Nothing
        If IO.File.Exists(strPath) Then Return strPath
        ThreadPool.QueueUserWorkItem(Sub() Download(strUrl, strPath, ID))
        Return Nothing
    End Function

    Private Sub Download(ByVal strUrl As String, ByVal strPath As String, ByVal ID As Long)
        Try
            IO.Directory.CreateDirectory(CachePath)
            Using client As New WebClient
                client.DownloadFile(strUrl, strPath & ".part")
            End Using
            If Not IO.File.Exists(strPath) Then IO.File.Move(strPath & ".part", strPath)
        Catch
            Exit Sub
        End Try
        If Context Is Nothing Then RaiseGotResource(strUrl, ID) Else Context.Post(Sub() RaiseGotResource(strUrl, ID), Nothing)
    End Sub

    Private Sub RaiseGotResource(ByVal strUrl As String, ByVal ID As Long)
        RaiseEvent GotResource(strUrl, ID)
    End Sub

    ''' <summary>Loads the image without keeping its file locked; Nothing when it can't be read.</summary>
    Public Function ImageFromPath(ByVal strPath As String) As Image
        If String.IsNullOrEmpty(strPath) OrElse Not IO.File.Exists(strPath) Then Return Nothing
        Try
            Using stream As New IO.MemoryStream(IO.File.ReadAllBytes(strPath))
                Return New Bitmap(Image.FromStream(stream))
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Public Function ImageFromURL(ByVal strUrl As String) As Image
        Return ImageFromPath(PathFromURL(strUrl))
    End Function
End Class
