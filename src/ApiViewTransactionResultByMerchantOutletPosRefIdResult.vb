''' <summary>
''' Holds one transaction record as plain get/set properties over private fields, with no validation
''' or conversion. Its members are the same as those of ApiViewSingleTransactionResult except that
''' requestId and initiatorAlias are absent. Values copied between the two types therefore cover
''' every member here, while those two have no counterpart.
''' </summary>
Public Class ApiViewTransactionResultByMerchantOutletPosRefIdResult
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

    ''' <summary>
    ''' posRefNum is a free String, and nothing here checks that it, merchantId or outletId is set,
    ''' non-empty or unique.
    ''' </summary>
    Dim _posRefNum As String
    Public Property posRefNum() As String
        Get
            Return _posRefNum
        End Get
        Set(ByVal value As String)
            _posRefNum = value
        End Set
    End Property

    Dim _transactionType As String
    Public Property transactionType() As String
        Get
            Return _transactionType
        End Get
        Set(ByVal value As String)
            _transactionType = value
        End Set
    End Property

    ''' <summary>
    ''' Single precision applies here too: 123456789.12 would be stored as 123456792, since above
    ''' 2^26 the gap between representable values is 8.
    ''' </summary>
    Dim _amount As Single
    Public Property amount() As Single
        Get
            Return _amount
        End Get
        Set(ByVal value As Single)
            _amount = value
        End Set
    End Property

    ''' <summary>
    ''' Date is a value type, so an unset transactionTime reads back as the Date default of year 1
    ''' rather than Nothing.
    ''' </summary>
    Dim _transactionTime As Date
    Public Property transactionTime() As Date
        Get
            Return _transactionTime
        End Get
        Set(ByVal value As Date)
            _transactionTime = value
        End Set
    End Property

    Dim _boostRefNum As String
    Public Property boostRefNum() As String
        Get
            Return _boostRefNum
        End Get
        Set(ByVal value As String)
            _boostRefNum = value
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

    Dim _linkBoostRefNum As String
    Public Property linkBoostRefNum() As String
        Get
            Return _linkBoostRefNum
        End Get
        Set(ByVal value As String)
            _linkBoostRefNum = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike transactionTime, this is a String, so no date conversion happens when it is assigned
    ''' or read.
    ''' </summary>
    Dim _linkTransactionTime As String
    Public Property linkTransactionTime() As String
        Get
            Return _linkTransactionTime
        End Get
        Set(ByVal value As String)
            _linkTransactionTime = value
        End Set
    End Property
End Class
