''' <summary>
''' Holds the answer to a refund. boostRefNum is the refund's own new reference, linkBoostRefNum is
''' the payment it reverses, and amount is copied from that payment rather than sent. In the test a
''' 12.5 payment gives a refund of 12.5 whose boostRefNum differs from the payment's.
''' </summary>
Public Class ApiRefundTransactionResult
    Dim _boostRefNum As String
    Public Property boostRefNum() As String
        Get
            Return _boostRefNum
        End Get
        Set(ByVal value As String)
            _boostRefNum = value
        End Set
    End Property

    Dim _linkBoostRefNum As String
    Public Property linkBoostRefNum() As String
        Get
            Return _linkBoostRefNum
        End Get
        Set(ByVal value As String)
            _linkBoostRefNum = value
        End Set
    End Property

    Dim _amount As Single
    Public Property amount() As Single
        Get
            Return _amount
        End Get
        Set(ByVal value As Single)
            _amount = value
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
