''' <summary>
''' Holds the requestId and transactionStatus of an initial payment request; the test expects a
''' non-empty requestId and status "pending", and the example passes requestId on to the cancel.
''' </summary>
Public Class ApiInitialPaymentTransactionResult
    Dim _requestId As String
    Public Property requestId() As String
        Get
            Return _requestId
        End Get
        Set(ByVal value As String)
            _requestId = value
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
