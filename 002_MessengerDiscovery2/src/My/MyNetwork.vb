' Stand-in for My.Computer.Network.DownloadFile (Microsoft.VisualBasic.Devices.Network): Mono's
' throws a NullReferenceException in its progress dialog. This one downloads the file as the call
' asks (time-out, credentials, overwrite), without the progress dialog.
Imports System.IO
Imports System.Net

Namespace My
    Friend Class MyNetwork
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Shadows Sub DownloadFile(ByVal address As String, ByVal destinationFileName As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal overwrite As Boolean)
            If Not overwrite AndAlso File.Exists(destinationFileName) Then Throw New IOException("The file exists: " & destinationFileName)
            Dim request As WebRequest = WebRequest.Create(address)
            request.Timeout = connectionTimeout
            If Not String.IsNullOrEmpty(userName) Then request.Credentials = New NetworkCredential(userName, password)
            Using response As WebResponse = request.GetResponse(), source As Stream = response.GetResponseStream(), target As Stream = File.Create(destinationFileName)
                source.CopyTo(target)
            End Using
        End Sub
    End Class
End Namespace
