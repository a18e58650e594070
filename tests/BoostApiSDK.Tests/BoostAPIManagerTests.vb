''' <summary>
''' One test a job, each through BoostAPIManager against a stand-in server of its own, then the error
''' paths that the jobs rest on. xunit runs the tests of one class one at a time, so they can't race
''' on the stand-in that the requests reach, the one started last.
''' </summary>
Public Class BoostAPIManagerTests

    ''' <summary>
    ''' Every server below gets this key and merchant, and the manager gets the same key, so the
    ''' Bearer checks pass; any other merchantId would get 404.
    ''' </summary>
    Const ApiKey As String = "test-api-key"
    Const MerchantId As String = "M1"

    ''' <summary>
    ''' xunit makes a new instance for each test, so the manager, _apiError and _jsonResult start
    ''' fresh every time.
    ''' </summary>
    Private ReadOnly _mgr As New BoostAPIManager(ApiKey)
    Private _apiError As New ApiErrorResult
    ''' <summary>
    ''' Passed as the message of each Assert.True, so a failing call shows what the manager left in
    ''' it.
    ''' </summary>
    Private _jsonResult As String = String.Empty

    ''' <summary>
    ''' Each test starts its own server, whose transaction list begins empty, so one test's payments
    ''' never reach another's views or balance.
    ''' </summary>
    Private Shared Function StartServer() As BoostWalletStub.BoostWalletServer
        Return New BoostWalletStub.BoostWalletServer(ApiKey, "merchant", "secret", MerchantId)
    End Function

    ''' <summary>
    ''' Records one completed payment of 12.5 under O1, P1 and posRefNum R1, asserting success so
    ''' that a later step never runs on an empty result.
    ''' </summary>
    Private Function PayByCustomerQR() As ApiPaymentTransactionRequestResult
        Dim postData As New ApiPaymentTransactionRequestData With {.merchantId = MerchantId, .outletId = "O1", .posId = "P1", .posRefNum = "R1", .amount = 12.5, .customerQRCode = "60123456789"}
        Dim apiResult As New ApiPaymentTransactionRequestResult
        Assert.True(_mgr.DoPostPaymentTransactionRequest(postData, apiResult, _jsonResult, _apiError), _jsonResult)
        Return apiResult
    End Function

    ''' <summary>
    ''' Records a pending request of 30; pending transactions don't count toward the balance.
    ''' </summary>
    Private Function RequestPayment() As ApiInitialPaymentTransactionResult
        Dim postData As New ApiInitialPaymentTransactionData With {.merchantId = MerchantId, .outletId = "O1", .posId = "P1", .posRefNum = "R0", .amount = 30}
        Dim apiResult As New ApiInitialPaymentTransactionResult
        Assert.True(_mgr.DoPostInitialPaymentTransactionRequest(postData, apiResult, _jsonResult, _apiError), _jsonResult)
        Return apiResult
    End Function

#Region "Jobs"

    <Fact>
    Public Sub Authentication()
        Using StartServer()
            Dim postData As New ApiAuthenticationData With {.api_key = ApiKey, .password = "secret", .stamp_time = "20261215120000", .username = "merchant"}
            Dim apiResult As New ApiAuthenticationResult
            Assert.True(_mgr.DoPostAuthentication(postData, apiResult, _jsonResult, _apiError), _jsonResult)
            Assert.Equal("authenticated", apiResult.status)
            Assert.Equal("merchant", apiResult.username)
        End Using
    End Sub

    <Fact>
    Public Sub InitialPaymentRequest()
        Using StartServer()
            Dim apiResult As ApiInitialPaymentTransactionResult = RequestPayment()
            Assert.Equal("pending", apiResult.transactionStatus)
            ' The server makes requestId a new Guid in "N" form, 32 hex digits without dashes.
            Assert.False(String.IsNullOrEmpty(apiResult.requestId))
        End Using
    End Sub

    <Fact>
    Public Sub CancelPayment()
        Using StartServer()
            Dim requestId As String = RequestPayment().requestId
            Dim postData As New ApiCancelPaymentTransactionData With {.merchantId = MerchantId, .outletId = "O1", .posId = "P1", .posRefNum = "R0", .requestId = requestId}
            Dim apiResult As New ApiCancelPaymentTransactionResult
            Assert.True(_mgr.DoPostCancelPaymentTransaction(postData, apiResult, _jsonResult, _apiError), _jsonResult)
            Assert.Equal(requestId, apiResult.requestId)
            ' The request is still pending here, so the cancel succeeds and the same requestId
            ' comes back.
            Assert.Equal("cancelled", apiResult.transactionStatus)
        End Using
    End Sub

    <Fact>
    Public Sub CustomerQRPayment()
        Using StartServer()
            Dim apiResult As ApiPaymentTransactionRequestResult = PayByCustomerQR()
            Assert.Equal("completed", apiResult.transactionStatus)
            ' "6789" is the last four characters of the QR code "60123456789".
            Assert.Equal("6789", apiResult.customerLast4DigitMSISDN)
            ' 12.5 has an exact Single value, so comparing with 12.5F needs no tolerance.
            Assert.Equal(12.5F, apiResult.amount)
            ' Only the date is compared, because the server stamps the payment with its own clock.
            Assert.Equal(Date.Today, apiResult.transactionTime.Date)
        End Using
    End Sub

    <Fact>
    Public Sub RefundVoidsThePayment()
        Using StartServer()
            Dim boostRefNum As String = PayByCustomerQR().boostRefNum
            Dim postData As New ApiRefundTransactionData With {.merchantId = MerchantId, .outletId = "O1", .posId = "P1", .posRefNum = "R2", .boostRefNum = boostRefNum}
            Dim apiResult As New ApiRefundTransactionResult
            Assert.True(_mgr.DoPostRefundTransaction(postData, apiResult, _jsonResult, _apiError), _jsonResult)
            Assert.Equal(boostRefNum, apiResult.linkBoostRefNum)
            ' The refund is recorded as a transaction of its own with a new boostRefNum, while
            ' linkBoostRefNum and amount come from the payment.
            Assert.NotEqual(boostRefNum, apiResult.boostRefNum)
            Assert.Equal(12.5F, apiResult.amount)
        End Using
    End Sub

    <Fact>
    Public Sub PaymentAcknowledgement()
        Using StartServer()
            Dim boostRefNum As String = PayByCustomerQR().boostRefNum
            Dim postData As New ApiPaymentAcknowledgementData With {.merchantId = MerchantId, .outletId = "O1", .posId = "P1", .boostRefNum = boostRefNum}
            Dim apiResult As New ApiPaymentAcknowledgementResult
            Assert.True(_mgr.DoPostPaymentAcknowledgement(postData, apiResult, _jsonResult, _apiError), _jsonResult)
            Assert.Equal(boostRefNum, apiResult.boostRefNum)
            ' Acknowledgement returns the payment's stored status unchanged.
            Assert.Equal("completed", apiResult.transactionStatus)
        End Using
    End Sub

    <Fact>
    Public Sub ViewSingleTransaction()
        Using StartServer()
            Dim boostRefNum As String = PayByCustomerQR().boostRefNum
            Dim apiResult As New ApiViewSingleTransactionResult
            Assert.True(_mgr.DoGetViewSingleTransaction(boostRefNum, apiResult, _jsonResult), _jsonResult)
            ' The single view returns the whole recorded transaction, so posRefNum and
            ' transactionType are the values the helper's payment was stored with.
            Assert.Equal("R1", apiResult.posRefNum)
            Assert.Equal("payment", apiResult.transactionType)
            Assert.Equal(12.5F, apiResult.amount)
        End Using
    End Sub

    <Fact>
    Public Sub ViewTransactionByMerchantOutletAndPosRefNum()
        Using StartServer()
            Dim boostRefNum As String = PayByCustomerQR().boostRefNum
            Dim apiResult As New ApiViewTransactionResultByMerchantOutletPosRefIdResult
            ' The server returns the latest transaction with outlet O1 and posRefNum R1;
            ' merchantId is only checked against its account.
            Assert.True(_mgr.DoGetViewSingleTransactionByMerchantIdByOutletIdByPosRefNum(MerchantId, "O1", "R1", apiResult, _jsonResult), _jsonResult)
            Assert.Equal(boostRefNum, apiResult.boostRefNum)
        End Using
    End Sub

    <Fact>
    Public Sub TransactionLog()
        Using StartServer()
            Dim boostRefNum As String = PayByCustomerQR().boostRefNum
            Dim apiResult As New ApiViewTransactionLogResult
            ' The today-to-tomorrow window takes in the payment stamped just now.
            Assert.True(_mgr.DoGetViewTransactionLog(MerchantId, "O1", "P1", Date.Today.ToString("yyyy-MM-dd"), Date.Today.AddDays(1).ToString("yyyy-MM-dd"), apiResult, _jsonResult), _jsonResult)
            ' Each Assert.Single requires exactly one item: one outlet, one POS under it and one
            ' log entry. The server leaves out an outlet that has no entries.
            Dim entry As ApiViewTransactionLogResult.Transactionlog = Assert.Single(Assert.Single(Assert.Single(apiResult.oultlets).poses).transactionLog)
            Assert.Equal(boostRefNum, entry.boostRefNum)
        End Using
    End Sub

    <Fact>
    Public Sub MerchantWalletBalance()
        Using StartServer()
            PayByCustomerQR()
            Dim apiResult As New ApiViewMerchantWalletBalanceResult
            Assert.True(_mgr.DoGetMerchantWalletBalance(MerchantId, apiResult, _jsonResult), _jsonResult)
            Assert.Equal(MerchantId, apiResult.merchantId)
            ' The one completed payment of 12.5, with no refund, makes up the whole balance.
            Assert.Equal(12.5F, apiResult.balance)
        End Using
    End Sub

#End Region

#Region "Error paths"

    <Fact>
    Public Sub HttpErrorReturnsFalseWithStatusCodeAndBody()
        Using StartServer()
            Dim apiResult As New ApiViewMerchantWalletBalanceResult
            ' With another key the server answers 401 with a JSON message; the test expects
            ' jsonResult to begin with the status code and end with that body.
            Assert.False(New BoostAPIManager("wrong-key").DoGetMerchantWalletBalance(MerchantId, apiResult, _jsonResult))
            Assert.StartsWith("Status Code : 401", _jsonResult)
            Assert.EndsWith("{""message"":""Wrong or missing api key""}", _jsonResult)
        End Using
    End Sub

    <Fact>
    Public Sub NoAnswerReturnsFalseWithFixedText()
        ' The server is disposed at once, so requests still go to its port but nothing answers
        ' there, and the test expects exactly this text in jsonResult.
        StartServer().Dispose()
        Dim apiResult As New ApiViewMerchantWalletBalanceResult
        Assert.False(_mgr.DoGetMerchantWalletBalance(MerchantId, apiResult, _jsonResult))
        Assert.Equal("Error excception. Web Exception has no web resposne.", _jsonResult)
    End Sub

    <Fact>
    Public Sub TransactionLogIntoNothingReturnsFalseWithExceptionMessage()
        Using StartServer()
            ' Nothing stands in place of the result object; the test expects False and a
            ' jsonResult beginning "Exception message:" rather than an exception escaping the
            ' call.
            Assert.False(_mgr.DoGetViewTransactionLog(MerchantId, "O1", "P1", "2026-01-01", "2026-12-31", Nothing, _jsonResult))
            Assert.StartsWith("Exception message:", _jsonResult)
        End Using
    End Sub

#End Region

End Class
