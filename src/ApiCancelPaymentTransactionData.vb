''' <summary>
''' Carries the five values of a request to cancel a payment, as plain properties with no checks.
''' requestId must be the one an initial payment request returned; with posRefNum and the merchant,
''' outlet and POS ids it names that request, and the local server cancels it only while it is still
''' pending.
''' </summary>
Public Class ApiCancelPaymentTransactionData
    Dim _merchantId As String
    Public Property merchantId() As String
        Get
            Return _merchantId
        End Get
        Set(ByVal value As String)
            _merchantId = value
        End Set
    End Property

    Dim _outletId As String
    Public Property outletId() As String
        Get
            Return _outletId
        End Get
        Set(ByVal value As String)
            _outletId = value
        End Set
    End Property

    Dim _posId As String
    Public Property posId() As String
        Get
            Return _posId
        End Get
        Set(ByVal value As String)
            _posId = value
        End Set
    End Property

    Dim _posRefNum As String
    Public Property posRefNum() As String
        Get
            Return _posRefNum
        End Get
        Set(ByVal value As String)
            _posRefNum = value
        End Set
    End Property

    Dim _requestId As String
    Public Property requestId() As String
        Get
            Return _requestId
        End Get
        Set(ByVal value As String)
            _requestId = value
        End Set
    End Property

End Class
