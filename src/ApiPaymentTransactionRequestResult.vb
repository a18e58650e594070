''' <summary>
''' Holds the answer to a customer-QR payment. boostRefNum is the reference that acknowledgement,
''' single-transaction view and refund take next; amount comes back as sent, and transactionTime is
''' when the server recorded the payment. customerLast4DigitMSISDN holds the QR code's last four
''' characters, or the whole code when it is shorter, and transactionStatus is "completed" on
''' success in the tests.
''' </summary>
Public Class ApiPaymentTransactionRequestResult
    Dim _boostRefNum As String
    Public Property boostRefNum() As String
        Get
            Return _boostRefNum
        End Get
        Set(ByVal value As String)
            _boostRefNum = value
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

    Dim _transactionTime As Date
    Public Property transactionTime() As Date
        Get
            Return _transactionTime
        End Get
        Set(ByVal value As Date)
            _transactionTime = value
        End Set
    End Property

    Dim _customerLast4DigitMSISDN As String
    Public Property customerLast4DigitMSISDN() As String
        Get
            Return _customerLast4DigitMSISDN
        End Get
        Set(ByVal value As String)
            _customerLast4DigitMSISDN = value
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
