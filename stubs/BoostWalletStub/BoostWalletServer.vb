''' <summary>
''' Stand-in for the Boost wallet server, for the example and the tests. It listens on 127.0.0.1 at
''' a free port, holds one merchant account and the transactions recorded since it started, and
''' answers the SDK's requests at the paths that ApiUrl gives. Dispose stops it.
''' </summary>
Public Class BoostWalletServer
    Implements IDisposable

    ''' <summary>
    ''' The port of the stand-in started last; LocalRequestCreator sends every request there.
    ''' </summary>
    Friend Shared LastPort As Integer

    Private ReadOnly _apiKey, _username, _password, _merchantId As String
    Private ReadOnly _transactions As New List(Of JObject)
    Private ReadOnly _listener As New HttpListener

    Public Sub New(apiKey As String, username As String, password As String, merchantId As String)
        _apiKey = apiKey
        _username = username
        _password = password
        _merchantId = merchantId

        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        _listener.Start()

        LastPort = port
        ' A prefix is taken once a process; later calls return False and change nothing.
        WebRequest.RegisterPrefix(ApiUrl.BaseAuthUrl, New LocalRequestCreator)
        Dim worker As New Threading.Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

    ''' <summary>
    ''' Answers one request at a time until the listener is closed.
    ''' </summary>
    Private Sub Serve()
        Do
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception
                ' GetContext fails once Dispose has closed the listener.
                Return
            End Try

            Dim answer As JObject
            Try
                answer = Route(context.Request)
                context.Response.StatusCode = 200
            Catch ex As StubError
                answer = New JObject From {{"message", ex.Message}}
                context.Response.StatusCode = ex.Status
            End Try

            Dim bytes() As Byte = Encoding.UTF8.GetBytes(answer.ToString(Formatting.None))
            context.Response.ContentType = "application/json; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Route(request As HttpListenerRequest) As JObject
        Dim path As String = request.RawUrl
        ' An empty path segment names no address here.
        If path.Contains("//") Then Throw New StubError(404, "No such address: " & path)

        If request.HttpMethod = "POST" Then
            Dim body As JObject
            Using reader As New IO.StreamReader(request.InputStream, Encoding.UTF8)
                body = JObject.Parse(reader.ReadToEnd())
            End Using

            ' Authentication is the one address that takes no Authorization header.
            If path = PathOf(ApiUrl.PostAuthenticationURL) Then Return Authenticate(body)
            CheckApiKey(request)

            Select Case path
                Case PathOf(ApiUrl.PostInitialPaymentTransRequest)
                    ' The SDK posts a cancel to this address too; only a cancel carries a requestId.
                    If String.IsNullOrEmpty(body.Value(Of String)("requestId")) Then Return RequestPayment(body)
                    Return CancelPayment(body)
                Case PathOf(ApiUrl.PostPaymentTransRequestCustomer)
                    Return PayByCustomerQR(body)
                Case PathOf(ApiUrl.PostVoidTrans)
                    Return VoidPayment(body)
                Case PathOf(ApiUrl.PostPaymentAcknowledgement)
                    CheckRequest(body, "merchantId", "outletId", "posId", "boostRefNum")
                    Return Pick(Find("boostRefNum", body.Value(Of String)("boostRefNum")), "boostRefNum", "transactionStatus")
            End Select
        Else
            CheckApiKey(request)

            Dim values() As String = Segments(path, ApiUrl.GetViewSingleTransByMerchantByPosOutletByPosRefNum)
            If values IsNot Nothing AndAlso values.Length = 3 Then Return FindByReference(values)
            values = Segments(path, ApiUrl.GetViewTransLog)
            If values IsNot Nothing AndAlso values.Length = 5 Then Return TransactionLog(values)
            values = Segments(path, ApiUrl.GetMerchantWalletBalance)
            If values IsNot Nothing AndAlso values.Length = 1 Then Return WalletBalance(values(0))
            values = Segments(path, ApiUrl.GetViewSingleTrans)
            If values IsNot Nothing AndAlso values.Length = 1 Then Return Find("boostRefNum", values(0))
        End If

        Throw New StubError(404, "No such address: " & path)
    End Function

#Region "Answers"

    Private Function Authenticate(body As JObject) As JObject
        If body.Value(Of String)("api_key") <> _apiKey OrElse body.Value(Of String)("username") <> _username OrElse body.Value(Of String)("password") <> _password Then
            Throw New StubError(401, "Wrong api_key, username or password")
        End If
        Return New JObject From {{"username", _username}, {"status", "authenticated"}}
    End Function

    Private Function RequestPayment(body As JObject) As JObject
        CheckRequest(body, "merchantId", "outletId", "posId", "posRefNum")
        Dim payment As JObject = Record(body, "payment", "pending", CheckAmount(body))
        payment("requestId") = Guid.NewGuid().ToString("N")
        Return Pick(payment, "requestId", "transactionStatus")
    End Function

    Private Function CancelPayment(body As JObject) As JObject
        CheckRequest(body, "merchantId", "outletId", "posId", "posRefNum", "requestId")
        Dim payment As JObject = Find("requestId", body.Value(Of String)("requestId"))
        If payment.Value(Of String)("transactionStatus") <> "pending" Then Throw New StubError(400, "The request is no longer pending")
        payment("transactionStatus") = "cancelled"
        Return Pick(payment, "requestId", "transactionStatus")
    End Function

    Private Function PayByCustomerQR(body As JObject) As JObject
        CheckRequest(body, "merchantId", "outletId", "posId", "posRefNum", "customerQRCode")
        Dim payment As JObject = Record(body, "payment", "completed", CheckAmount(body))
        Dim qrCode As String = body.Value(Of String)("customerQRCode")
        payment("customerLast4DigitMSISDN") = qrCode.Substring(Math.Max(0, qrCode.Length - 4))
        Return Pick(payment, "boostRefNum", "amount", "transactionTime", "customerLast4DigitMSISDN", "transactionStatus")
    End Function

    Private Function VoidPayment(body As JObject) As JObject
        CheckRequest(body, "merchantId", "outletId", "posId", "posRefNum", "boostRefNum")
        Dim payment As JObject = Find("boostRefNum", body.Value(Of String)("boostRefNum"))
        Dim boostRefNum As String = payment.Value(Of String)("boostRefNum")
        If payment.Value(Of String)("transactionType") <> "payment" OrElse payment.Value(Of String)("transactionStatus") <> "completed" OrElse
           _transactions.Any(Function(t) t.Value(Of String)("linkBoostRefNum") = boostRefNum) Then
            Throw New StubError(400, "Not a completed payment, or voided already: " & boostRefNum)
        End If
        Dim void As JObject = Record(body, "void", "completed", payment.Value(Of Decimal)("amount"))
        void("linkBoostRefNum") = boostRefNum
        void("linkTransactionTime") = payment.Value(Of Date)("transactionTime").ToString("o")
        Return Pick(void, "boostRefNum", "linkBoostRefNum", "amount", "transactionStatus")
    End Function

    Private Function FindByReference(values() As String) As JObject
        CheckRequest(New JObject From {{"merchantId", values(0)}, {"outletId", values(1)}, {"posRefNum", values(2)}}, "merchantId", "outletId", "posRefNum")
        Dim found As JObject = _transactions.LastOrDefault(Function(t) t.Value(Of String)("outletId") = values(1) AndAlso t.Value(Of String)("posRefNum") = values(2))
        If found Is Nothing Then Throw New StubError(404, "No transaction for " & String.Join("/", values))
        Return found
    End Function

    Private Function TransactionLog(values() As String) As JObject
        CheckRequest(New JObject From {{"merchantId", values(0)}, {"outletId", values(1)}, {"posId", values(2)}}, "merchantId", "outletId", "posId")
        Dim startTime, endTime As Date
        If Not Date.TryParse(values(3), CultureInfo.InvariantCulture, DateTimeStyles.None, startTime) OrElse
           Not Date.TryParse(values(4), CultureInfo.InvariantCulture, DateTimeStyles.None, endTime) Then
            Throw New StubError(400, "Can't read the times " & values(3) & " and " & values(4))
        End If

        Dim entries As JObject() = _transactions.Where(Function(t) t.Value(Of String)("outletId") = values(1) AndAlso t.Value(Of String)("posId") = values(2) AndAlso
                                                           t.Value(Of Date)("transactionTime") >= startTime AndAlso t.Value(Of Date)("transactionTime") <= endTime) _
            .Select(Function(t) Pick(t, "posRefNum", "transactionType", "amount", "transactionTime", "boostRefNum", "customerLast4DigitMSISDN", "transactionStatus")).ToArray()
        Dim outlets As New JArray
        If entries.Length > 0 Then
            Dim pos As New JObject From {{"posId", values(2)}, {"transactionLog", New JArray(entries)}}
            outlets.Add(New JObject From {{"outletId", values(1)}, {"poses", New JArray(pos)}})
        End If
        Return New JObject From {{"outlets", outlets}}
    End Function

    Private Function WalletBalance(merchantId As String) As JObject
        CheckRequest(New JObject From {{"merchantId", merchantId}}, "merchantId")
        Dim balance As Decimal = _transactions.Where(Function(t) t.Value(Of String)("transactionStatus") = "completed") _
            .Sum(Function(t) If(t.Value(Of String)("transactionType") = "void", -1D, 1D) * t.Value(Of Decimal)("amount"))
        Return New JObject From {{"merchantId", _merchantId}, {"balance", balance}}
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Records a transaction with every field of a single-transaction view; those that don't apply stay null.
    ''' </summary>
    Private Function Record(body As JObject, transactionType As String, transactionStatus As String, amount As Decimal) As JObject
        Dim transaction As New JObject From {
            {"merchantId", _merchantId}, {"outletId", body("outletId")}, {"posId", body("posId")}, {"posRefNum", body("posRefNum")},
            {"transactionType", transactionType}, {"amount", amount}, {"transactionTime", Date.Now},
            {"boostRefNum", Guid.NewGuid().ToString("N")}, {"customerLast4DigitMSISDN", Nothing}, {"transactionStatus", transactionStatus},
            {"linkBoostRefNum", Nothing}, {"linkTransactionTime", Nothing}, {"requestId", Nothing}, {"initiatorAlias", _username}}
        _transactions.Add(transaction)
        Return transaction
    End Function

    Private Function Find(key As String, value As String) As JObject
        Dim found As JObject = _transactions.FirstOrDefault(Function(t) t.Value(Of String)(key) = value)
        If found Is Nothing Then Throw New StubError(404, "No transaction with " & key & " " & value)
        Return found
    End Function

    Private Shared Function Pick(transaction As JObject, ParamArray keys() As String) As JObject
        Return New JObject(keys.Select(Function(key) New JProperty(key, transaction(key))))
    End Function

    Private Sub CheckApiKey(request As HttpListenerRequest)
        If request.Headers("Authorization") <> "Bearer " & _apiKey Then Throw New StubError(401, "Wrong or missing api key")
    End Sub

    ''' <summary>
    ''' 400 for a required value left empty, then 404 for a merchant other than the account's.
    ''' </summary>
    Private Sub CheckRequest(values As JObject, ParamArray required() As String)
        For Each key As String In required
            If String.IsNullOrEmpty(values.Value(Of String)(key)) Then Throw New StubError(400, key & " is required")
        Next
        If values.Value(Of String)("merchantId") <> _merchantId Then Throw New StubError(404, "Unknown merchantId " & values.Value(Of String)("merchantId"))
    End Sub

    Private Shared Function CheckAmount(body As JObject) As Decimal
        Dim amount As Decimal = body.Value(Of Decimal)("amount")
        If amount <= 0 Then Throw New StubError(400, "amount must be above 0")
        Return amount
    End Function

    Private Shared Function PathOf(url As String) As String
        Return New Uri(url).PathAndQuery
    End Function

    ''' <summary>
    ''' The path values after the address that url gives, or Nothing when path is not under it.
    ''' </summary>
    Private Shared Function Segments(path As String, url As String) As String()
        Dim prefix As String = PathOf(url)
        If Not path.StartsWith(prefix) Then Return Nothing
        Return path.Substring(prefix.Length).Split("/"c).Select(AddressOf Uri.UnescapeDataString).ToArray()
    End Function

    Private Class StubError
        Inherits Exception

        Public ReadOnly Status As Integer

        Public Sub New(status As Integer, message As String)
            MyBase.New(message)
            Me.Status = status
        End Sub
    End Class

#End Region

End Class
