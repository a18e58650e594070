''' <summary>
''' Holds a merchant's id and wallet balance as a Single; in the test one completed 12.5 payment
''' with no refund gives a balance of 12.5.
''' </summary>
Public Class ApiViewMerchantWalletBalanceResult
    Dim _merchantId As String
    Public Property merchantId() As String
        Get
            Return _merchantId
        End Get
        Set(ByVal value As String)
            _merchantId = value
        End Set
    End Property

    Dim _balance As Single
    Public Property balance() As Single
        Get
            Return _balance
        End Get
        Set(ByVal value As Single)
            _balance = value
        End Set
    End Property

End Class
