''' <summary>
''' Contract each plugin meets: describing itself, handling commands over a connection,
''' configuration and deletion.
''' </summary>
Public Interface IMDPlugin

	Sub Initialize()

	ReadOnly Property Author() As String
	ReadOnly Property Name() As String
	ReadOnly Property Icon() As Icon

	Function ParseCommand(ByVal Command As String, ByVal Params As String, ByVal Connection As WLMConnection) As Boolean

	Sub Delete()
	Sub Configure()

End Interface
