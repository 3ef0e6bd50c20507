''' <summary>
''' Update details: build number, download and what's-new links, a force flag, and ad link and text.
''' The class is marked serializable.
''' </summary>
<Serializable()>
Public Class Update
    Public VersionBuild As Integer
    Public DownloadURL As String = "http://www.vendor.example"
    Public WhatsNewURL As String = "http://www.vendor.example"
    Public ForceUpdate As Boolean = False
    Public AdUrl As String
    Public AdText As String
End Class
