Namespace My
    ''' <summary>My.Computer, with the Network that downloads through MyNetwork.</summary>
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Network() As MyNetwork
            Get
                Return New MyNetwork
            End Get
        End Property
    End Class
End Namespace
