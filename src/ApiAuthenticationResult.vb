''' <summary>
''' Holds the username and status of an authentication answer; after a successful call the test
''' expects status "authenticated" and its own username back.
''' </summary>
Public Class ApiAuthenticationResult
    Dim _username As String
    Public Property username() As String
        Get
            Return _username
        End Get
        Set(ByVal value As String)
            _username = value
        End Set
    End Property

    Dim _status As String
    Public Property status() As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property

End Class
