''' <summary>
''' A caller's part: starts the stand-in Boost wallet server with an account of its own, then calls
''' every job of BoostAPIManager once and prints the Boolean that came back and the jsonResult.
''' </summary>
Module Program

    ''' <summary>
    ''' The manager and the server get the same ApiKey, and the server gets this user name, password
    ''' and merchant too, so its checks pass until the password changes at the end.
    ''' </summary>
    Const ApiKey As String = "example-api-key"
    Const UserName As String = "example-merchant"
    Const Password As String = "123456"
    Const MerchantId As String = "M100"
    Const OutletId As String = "OUTLET-1"
    Const PosId As String = "POS-1"

    Sub Main()
        ' Every call must run inside this block: building the server routes the SDK's requests to
        ' its port, and disposing it closes the listener, after which nothing answers.
        Using server As New BoostWalletServer(ApiKey, UserName, Password, MerchantId)
            Dim mgr As New BoostAPIManager(ApiKey)
            ' Each Post job gets this same apiError, while Show prints only the Boolean and
            ' jsonResult.
            Dim apiError As New ApiErrorResult
            ' One string serves every call and Show prints it right after each, so each printed
            ' line holds what that call left there.
            Dim jsonResult As String = String.Empty

            Dim authData As New ApiAuthenticationData
            authData.api_key = ApiKey
            authData.password = Password
            ' yyyyMMddHHmmss gives 14 digits from the year down to the second; the server compares
            ' only api_key, username and password.
            authData.stamp_time = Date.Now.ToString("yyyyMMddHHmmss")
            authData.username = UserName
            Dim authResult As New ApiAuthenticationResult
            Show("Authenticate", mgr.DoPostAuthentication(authData, authResult, jsonResult, apiError), jsonResult)

            Dim initialData As New ApiInitialPaymentTransactionData
            initialData.merchantId = MerchantId
            initialData.outletId = OutletId
            initialData.posId = PosId
            initialData.posRefNum = "REF-0001"
            ' The server refuses an amount of zero or less with status 400.
            initialData.amount = 25.5
            Dim initialResult As New ApiInitialPaymentTransactionResult
            Show("Initial payment request", mgr.DoPostInitialPaymentTransactionRequest(initialData, initialResult, jsonResult, apiError), jsonResult)

            Dim cancelData As New ApiCancelPaymentTransactionData
            cancelData.merchantId = MerchantId
            cancelData.outletId = OutletId
            cancelData.posId = PosId
            cancelData.posRefNum = "REF-0001"
            ' The requestId returned above names the request to cancel; the server cancels only a
            ' request still pending.
            cancelData.requestId = initialResult.requestId
            Dim cancelResult As New ApiCancelPaymentTransactionResult
            Show("Cancel payment", mgr.DoPostCancelPaymentTransaction(cancelData, cancelResult, jsonResult, apiError), jsonResult)

            Dim paymentData As New ApiPaymentTransactionRequestData
            paymentData.merchantId = MerchantId
            paymentData.outletId = OutletId
            paymentData.posId = PosId
            paymentData.posRefNum = "REF-0002"
            paymentData.amount = 12.3
            ' The server keeps the last four characters of this code, here "6789", as
            ' customerLast4DigitMSISDN.
            paymentData.customerQRCode = "60123456789"
            Dim paymentResult As New ApiPaymentTransactionRequestResult
            Show("Customer-QR payment", mgr.DoPostPaymentTransactionRequest(paymentData, paymentResult, jsonResult, apiError), jsonResult)

            Dim ackData As New ApiPaymentAcknowledgementData
            ackData.merchantId = MerchantId
            ackData.outletId = OutletId
            ackData.posId = PosId
            ' The QR payment's boostRefNum is the key that the acknowledgement, the views and the
            ' refund below all use.
            ackData.boostRefNum = paymentResult.boostRefNum
            Dim ackResult As New ApiPaymentAcknowledgementResult
            Show("Payment acknowledgement", mgr.DoPostPaymentAcknowledgement(ackData, ackResult, jsonResult, apiError), jsonResult)

            Dim singleResult As New ApiViewSingleTransactionResult
            Show("View transaction", mgr.DoGetViewSingleTransaction(paymentResult.boostRefNum, singleResult, jsonResult), jsonResult)

            Dim refResult As New ApiViewTransactionResultByMerchantOutletPosRefIdResult
            Show("View by merchant, outlet and posRefNum", mgr.DoGetViewSingleTransactionByMerchantIdByOutletIdByPosRefNum(MerchantId, OutletId, "REF-0002", refResult, jsonResult), jsonResult)

            Dim refundData As New ApiRefundTransactionData
            refundData.merchantId = MerchantId
            refundData.outletId = OutletId
            refundData.posId = PosId
            ' A new posRefNum for the refund itself; the server refunds a payment once, so a
            ' second refund of it gets 400.
            refundData.posRefNum = "REF-0003"
            refundData.boostRefNum = paymentResult.boostRefNum
            Dim refundResult As New ApiRefundTransactionResult
            Show("Refund (void)", mgr.DoPostRefundTransaction(refundData, refundResult, jsonResult, apiError), jsonResult)

            Dim logResult As New ApiViewTransactionLogResult
            ' Both bounds parse as midnight, and the server keeps transactions timed at or between
            ' them, so this covers everything recorded today.
            Show("Transaction log", mgr.DoGetViewTransactionLog(MerchantId, OutletId, PosId, Date.Today.ToString("yyyy-MM-dd"), Date.Today.AddDays(1).ToString("yyyy-MM-dd"), logResult, jsonResult), jsonResult)

            Dim balanceResult As New ApiViewMerchantWalletBalanceResult
            ' When every call above succeeded, only completed transactions count: the 25.5 request
            ' was cancelled and the 12.3 payment is offset by its refund, so the balance nets to
            ' zero.
            Show("Wallet balance", mgr.DoGetMerchantWalletBalance(MerchantId, balanceResult, jsonResult), jsonResult)

            ' authData is reused with only the password changed, so the server answers 401.
            authData.password = "wrong-password"
            Show("Authenticate with a wrong password", mgr.DoPostAuthentication(authData, authResult, jsonResult, apiError), jsonResult)
        End Using
    End Sub

    Private Sub Show(callName As String, sdkResult As Boolean, jsonResult As String)
        Console.WriteLine("{0}: {1}", callName, sdkResult)
        ' Newlines become spaces so each answer prints on one indented line.
        Console.WriteLine("    " & jsonResult.Replace(Environment.NewLine, " "))
    End Sub

End Module
