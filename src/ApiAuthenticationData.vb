''' <summary>
''' Holds the four values of an authentication request as plain read-write properties with no
''' checks. The example fills stamp_time as yyyyMMddHHmmss; the local server compares only api_key,
''' username and password with its account and never reads stamp_time.
''' </summary>
Public Class ApiAuthenticationData
    Dim _api_key As String
    Public Property api_key() As String
        Get
            Return _api_key
        End Get
        Set(ByVal value As String)
            _api_key = value
        End Set
    End Property

    Dim _password As String
    Public Property password() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property

    Dim _stamp_time As String
    Public Property stamp_time() As String
        Get
            Return _stamp_time
        End Get
        Set(ByVal value As String)
            _stamp_time = value
        End Set
    End Property

    Dim _username As String
    Public Property username() As String
        Get
            Return _username
        End Get
        Set(ByVal value As String)
            _username = value
        End Set
    End Property

End Class
