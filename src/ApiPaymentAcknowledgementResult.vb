''' <summary>
''' Holds the boostRefNum and transactionStatus of an acknowledgement answer; the test expects the
''' payment's own boostRefNum and its stored status unchanged, "completed".
''' </summary>
Public Class ApiPaymentAcknowledgementResult
    Dim _boostRefNum As String
    Public Property boostRefNum() As String
        Get
            Return _boostRefNum
        End Get
        Set(ByVal value As String)
            _boostRefNum = value
        End Set
    End Property

    Dim _transactionStatus As String
    Public Property transactionStatus() As String
        Get
            Return _transactionStatus
        End Get
        Set(ByVal value As String)
            _transactionStatus = value
        End Set
    End Property

End Class
