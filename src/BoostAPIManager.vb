Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

''' <summary>
''' Each call builds a new WebClient, sends one JSON request, and reports the outcome through ByRef
''' arguments. The Boolean return says whether the HTTP call and the parsing both succeeded. The
''' apiErrorResponse arguments are never assigned, so error details reach the caller only through
''' jsonResult.
''' </summary>
Public Class BoostAPIManager

#Region "Properties"

    '' For BoostAPI to pass to backend API for retrieving permission for service that need to be subscripe in Boost
    Private _apiKey As String
    ''' <summary>
    ''' The <strong> Boost API Key </strong> that will be distributed by Boost IT to every user that is accessing the API.
    ''' </summary>
    ''' <value>
    ''' <para>You need to set the Boost Api here as String.</para>
    ''' </value>
    Public Property ApiKey As String
        Get
            Return _apiKey
        End Get
        Set(ByVal value As String)
            _apiKey = value
        End Set
    End Property


    Const _jsonContentType As String = "application/json"


#End Region

    ''' <summary>
    ''' With this constructor the key stays Nothing until ApiKey is set, and SetApiClientHeader
    ''' would then send "Bearer " with no token.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(boostApiKey As String)
        _apiKey = boostApiKey
    End Sub

#Region "Post Functions"

    ''' <summary>
    ''' Check your correctness of your credential.
    ''' </summary>
    ''' <param name="PostData">[In] The <c>ApiAuthenticationData</c> object to be used as <strong>POST data</strong>. Must be json serialize parsable.</param>
    ''' <param name="apiResult">[out] This Function will provide you the output of the API call. The <c>ApiAuthenticationResult</c> object to be used as result container.</param>
    ''' <param name="jsonResult">[out] If you need to get the actual json response from the API Call, you can use this parameter, else just leave blank after calling this function.</param>
    ''' <param name="apiErrorResponse">[OUT] The <c>APIErrorResult</c> object. The error description is returned in jsonResult.</param>
    ''' <returns> Function will return <c>True</c> if the request have successfully executed, <c>False</c> if the request have caught some error or exception.</returns>
    ''' <remarks>
    ''' The Function will return false value on <strong>Exceptions </strong> and <strong>Webexception.</strong> The description of the error
    ''' will be state in the jsonResult for easy access in debugging purposes.
    ''' </remarks>
    ''' <example>
    ''' This is how you should call this function.
    ''' <code>
    ''' Dim mgr as BoostApiSDK.BoostApiManager = new BoostApiSDK.BoostApiManager("api_key_here")
    ''' 
    ''' Dim reqData as new BoostApiSDK.ApiAuthenticationData
    ''' reqData.api_key = "api_key_here"  
    ''' reqData.password = "123456"
    ''' reqData.stamp_time = "stamp_time_genrated"
    ''' reqData.username = "Username_here"
    ''' 
    ''' Dim result as new BoostApiSDK.ApiAuthenticationResult
    ''' Dim apierror as new BoostApiSDK.ApiErrorResult
    ''' Dim jsonResult as String = String.Empty
    ''' 
    ''' Dim sdkresult as boolean = mgr.DoPostAuthentication(reqData, result, jsonResult, apierror)
    ''' 
    '''If sdkresult then
    '''    System.Console.Write(result.ToString)
    '''Else
    '''    System.Console.Write(jsonResult)
    '''End If
    '''
    ''' </code>
    ''' </example>
    Public Function DoPostAuthentication(PostData As ApiAuthenticationData, ByRef apiResult As ApiAuthenticationResult, ByRef jsonResult As String, ByRef apiErrorResponse As ApiErrorResult) As Boolean
        '' the url of the server to POST
        Dim strApiUrlPost As String = ApiUrl.PostAuthenticationURL
        Dim apiMethod As String = "POST"

        ' The request body uses GetJsonSerializerSetting, so null properties are left out and keys
        ' are written in alphabetical order.
        Dim jsonString As String = JsonConvert.SerializeObject(PostData, GetJsonSerializerSetting)

#Region "Request Seting"

        Using client As New WebClient

            ' Only Content-Type is set here, so authentication requests carry no Authorization
            ' header.
            client.Headers.Set("Content-Type", _jsonContentType)

            Try
                ' WebClient throws WebException for any non-success HTTP status, so a status such
                ' as 401 ends in the first Catch and not in the Return True path.
                jsonResult = client.UploadString(strApiUrlPost, apiMethod.ToUpper(), jsonString)
                ' A body that is not valid JSON for this type throws here. The general handler
                ' then overwrites jsonResult, and the raw response text is lost.
                apiResult = JsonConvert.DeserializeObject(Of ApiAuthenticationResult)(jsonResult)
            
                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                ' Any exception that is not a WebException, including JSON parse errors, replaces
                ' jsonResult with a short summary of its messages.
                jsonResult = GeneralExceptionHandling(ex)
                Return False
    
            End Try
        End Using

#End Region

    End Function


    ''' <summary>
    ''' This follows the same pattern as DoPostAuthentication but sends the Bearer key through
    ''' SetApiClientHeader.
    ''' </summary>
    Public Function DoPostInitialPaymentTransactionRequest(PostData As ApiInitialPaymentTransactionData, ByRef apiResult As ApiInitialPaymentTransactionResult, ByRef jsonResult As String, ByRef apiErrorResponse As ApiErrorResult) As Boolean
        '' the url of the server to POST
        Dim strApiUrlPost As String = ApiUrl.PostInitialPaymentTransRequest
        Dim apiMethod As String = "POST"

        Dim jsonString As String = JsonConvert.SerializeObject(PostData, GetJsonSerializerSetting)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)
           
            Try
                jsonResult = client.UploadString(strApiUrlPost, apiMethod.ToUpper(), jsonString)
                apiResult = JsonConvert.DeserializeObject(Of ApiInitialPaymentTransactionResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region
        
    End Function

    Public Function DoPostCancelPaymentTransaction(PostData As ApiCancelPaymentTransactionData, ByRef apiResult As ApiCancelPaymentTransactionResult, ByRef jsonResult As String, ByRef apiErrorResponse As ApiErrorResult) As Boolean
        '' the url of the server to POST
        Dim strApiUrlPost As String = ApiUrl.PostInitialPaymentTransRequest
        Dim apiMethod As String = "POST"

        Dim jsonString As String = JsonConvert.SerializeObject(PostData, GetJsonSerializerSetting)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)
            Try
                jsonResult = client.UploadString(strApiUrlPost, apiMethod.ToUpper(), jsonString)
                apiResult = JsonConvert.DeserializeObject(Of ApiCancelPaymentTransactionResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region

    End Function


    Public Function DoPostPaymentTransactionRequest(PostData As ApiPaymentTransactionRequestData, ByRef apiResult As ApiPaymentTransactionRequestResult, ByRef jsonResult As String, ByRef apiErrorResponse As ApiErrorResult) As Boolean
        '' the url of the server to POST
        Dim strApiUrlPost As String = ApiUrl.PostPaymentTransRequestCustomer
        Dim apiMethod As String = "POST"

        Dim jsonString As String = JsonConvert.SerializeObject(PostData, GetJsonSerializerSetting)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)
            Try
                jsonResult = client.UploadString(strApiUrlPost, apiMethod.ToUpper(), jsonString)
                apiResult = JsonConvert.DeserializeObject(Of ApiPaymentTransactionRequestResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region

    End Function


    Public Function DoPostRefundTransaction(PostData As ApiRefundTransactionData, ByRef apiResult As ApiRefundTransactionResult, ByRef jsonResult As String, ByRef apiErrorResponse As ApiErrorResult) As Boolean
        '' the url of the server to POST
        Dim strApiUrlPost As String = ApiUrl.PostVoidTrans
        Dim apiMethod As String = "POST"

        Dim jsonString As String = JsonConvert.SerializeObject(PostData, GetJsonSerializerSetting)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)
            Try
                jsonResult = client.UploadString(strApiUrlPost, apiMethod.ToUpper(), jsonString)
                apiResult = JsonConvert.DeserializeObject(Of ApiRefundTransactionResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region

    End Function


    Public Function DoPostPaymentAcknowledgement(PostData As ApiPaymentAcknowledgementData, ByRef apiResult As ApiPaymentAcknowledgementResult, ByRef jsonResult As String, ByRef apiErrorResponse As ApiErrorResult) As Boolean
        '' the url of the server to POST
        Dim strApiUrlPost As String = ApiUrl.PostPaymentAcknowledgement
        Dim apiMethod As String = "POST"

        Dim jsonString As String = JsonConvert.SerializeObject(PostData, GetJsonSerializerSetting)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)
            Try
                jsonResult = client.UploadString(strApiUrlPost, apiMethod.ToUpper(), jsonString)
                apiResult = JsonConvert.DeserializeObject(Of ApiPaymentAcknowledgementResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region

    End Function

#End Region

#Region "Get Function"

    Public Function DoGetViewSingleTransaction(transactionId As String, ByRef apiResult As ApiViewSingleTransactionResult, ByRef jsonResult As String) As Boolean
        '' the url of the server to GET
        Dim urlToFormat As String = ApiUrl.GetViewSingleTrans & "{0}"
        ' The id is inserted as-is and is not URL-encoded, so a slash or a question mark in it
        ' changes the path or the query.
        Dim strApiUrlGet As String = String.Format(urlToFormat, transactionId)
     
#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)

            Try
                jsonResult = client.DownloadString(strApiUrlGet)
                apiResult = JsonConvert.DeserializeObject(Of ApiViewSingleTransactionResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region
    End Function


    Public Function DoGetViewSingleTransactionByMerchantIdByOutletIdByPosRefNum(merchantId As String, outLetId As String, posRefNum As String, ByRef apiResult As ApiViewTransactionResultByMerchantOutletPosRefIdResult, ByRef jsonResult As String) As Boolean
        '' the url of the server to GET
        Dim urlToFormat As String = ApiUrl.GetViewSingleTransByMerchantByPosOutletByPosRefNum & "{0}/{1}/{2}"
        ' The three values become consecutive path segments in this order, e.g. "M1/O2/R3". None
        ' of them is escaped.
        Dim strApiUrlGet As String = String.Format(urlToFormat, merchantId, outLetId, posRefNum)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)

            Try
                jsonResult = client.DownloadString(strApiUrlGet)
                apiResult = JsonConvert.DeserializeObject(Of ApiViewTransactionResultByMerchantOutletPosRefIdResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region
    End Function

    Public Function DoGetViewTransactionLog(merchantId As String, outletId As String, posId As String, startTime As String, endTime As String, ByRef apiResult As ApiViewTransactionLogResult, ByRef jsonResult As String) As Boolean
        '' the url of the server to GET
        Dim urlToFormat As String = ApiUrl.GetViewTransLog & "{0}/{1}/{2}/{3}/{4}"
        ' The five values are joined as path segments, so startTime and endTime must already be in
        ' a form the server accepts in a URL path.
        Dim strApiUrlGet As String = String.Format(urlToFormat, merchantId, outletId, posId, startTime, endTime)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)

            Try
                jsonResult = client.DownloadString(strApiUrlGet)

                ' Only the "outlets" array is read from the response. A response without it makes
                ' Item return Nothing, so ToString throws and the call returns False.
                Dim parsedJson As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(jsonResult)
                Dim jsonSingle As String = parsedJson.Item("outlets").ToString()
                Dim outletArray() As ApiViewTransactionLogResult.Outlet = JsonConvert.DeserializeObject(Of ApiViewTransactionLogResult.Outlet())(jsonSingle)
                ' apiResult must already be an instance when passed in, because only its oultlets
                ' field is filled here. Other fields in the response are not copied.
                apiResult.oultlets = outletArray

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region
    End Function

    Public Function DoGetMerchantWalletBalance(merchantId As String, ByRef apiResult As ApiViewMerchantWalletBalanceResult, ByRef jsonResult As String) As Boolean
        '' the url of the server to GET
        Dim urlToFormat As String = ApiUrl.GetMerchantWalletBalance & "{0}"
        Dim strApiUrlGet As String = String.Format(urlToFormat, merchantId)

#Region "Request Seting"

        Using client As New WebClient
            SetApiClientHeader(client, _jsonContentType)

            Try
                jsonResult = client.DownloadString(strApiUrlGet)
                apiResult = JsonConvert.DeserializeObject(Of ApiViewMerchantWalletBalanceResult)(jsonResult)

                Return True

            Catch Wex As WebException
                jsonResult = ReturnWebExceptionResponse(Wex)
                Return False
            Catch ex As Exception
                jsonResult = GeneralExceptionHandling(ex)
                Return False

            End Try
        End Using

#End Region
    End Function

#End Region

#Region "Private functions"

    Private Function SetApiClientHeader(ByRef client As WebClient, contentTypeValue As String) As WebClient
        ' The API key is sent as a bearer token. It is read on every call, so changing ApiKey
        ' affects the next request.
        client.Headers.Set("Authorization", "Bearer " & _apiKey)
        client.Headers.Set("Content-Type", contentTypeValue)
        Return client
    End Function

    ''' <summary>
    ''' The result is empty when there are no messages. Only the first inner exception is included
    ''' and deeper ones are dropped.
    ''' </summary>
    Private Function GeneralExceptionHandling(ex As Exception) As String
        Dim exceptionSummary As String = String.Empty
        If ex.Message IsNot Nothing Then
            exceptionSummary += "Exception message: " & ex.Message & System.Environment.NewLine
        End If
        Dim ie As Exception = ex.InnerException
        If ie IsNot Nothing AndAlso ie.Message IsNot Nothing Then
            exceptionSummary += "Inner Exception message: " & ie.Message & System.Environment.NewLine
        End If
        Return exceptionSummary
    End Function

    ''' <summary>
    ''' Response is Nothing when no HTTP reply arrived, for example on a DNS failure or a timeout,
    ''' and the fixed text is returned then.
    ''' </summary>
    Private Function ReturnWebExceptionResponse(webEx As WebException) As String
        Dim summaryException As String = "Error excception. Web Exception has no web resposne."
        If webEx.Response IsNot Nothing Then
            ' This cast assumes an HTTP response. A non-HTTP WebResponse would throw here, outside
            ' any Try in this function, so the exception reaches the caller.
            Dim statusCode As Integer = CType(webEx.Response, HttpWebResponse).StatusCode
            ' Example output: "Status Code : 401", then "Status Description : Unauthorized", then
            ' the response body.
            summaryException = String.Format("Status Code : {0}", statusCode) & System.Environment.NewLine
            summaryException &= String.Format("Status Description : {0}", CType(webEx.Response, HttpWebResponse).StatusDescription) & System.Environment.NewLine

            ' The body is decoded as UTF-8 whatever charset the server declares.
            Using reader As StreamReader = New StreamReader(webEx.Response.GetResponseStream(), System.Text.Encoding.UTF8)
                summaryException += reader.ReadToEnd()
            End Using
        End If

        Return summaryException
    End Function

    ''' <summary>
    ''' These settings are passed only when requests are serialized. Responses are deserialized with
    ''' Json.NET defaults, so the Missing/ObjectCreation options do not affect them.
    ''' </summary>
    Public Function GetJsonSerializerSetting() As JsonSerializerSettings
        Dim jsonSettings As JsonSerializerSettings = New JsonSerializerSettings
        ' A property left as Nothing does not appear in the request JSON at all, rather than being
        ' sent as null.
        jsonSettings.NullValueHandling = NullValueHandling.Ignore
        jsonSettings.ObjectCreationHandling = ObjectCreationHandling.Replace
        jsonSettings.MissingMemberHandling = MissingMemberHandling.Ignore
        jsonSettings.ReferenceLoopHandling = ReferenceLoopHandling.Ignore
        jsonSettings.ContractResolver = New OrderedContractResolver()
        Return jsonSettings
    End Function

    ''' <summary>
    ''' Serialized properties are sorted by name, so key order in the body does not follow
    ''' declaration order. For example, api_key, password, stamp_time and username are written in
    ''' that order.
    ''' </summary>
    Public Class OrderedContractResolver
        Inherits DefaultContractResolver
        Protected Overrides Function CreateProperties(ByVal type As Type, ByVal memberSerialization As MemberSerialization) As IList(Of JsonProperty)
            ' The sort uses the default string comparer on the JSON property name, so renaming a
            ' property or adding a JsonProperty name can move its key.
            Return MyBase.CreateProperties(type, memberSerialization).OrderBy(Function(p) p.PropertyName).ToList()
        End Function
    End Class

#End Region

End Class
