''' <summary>
''' Holds the service's endpoint addresses as constants, each built by appending a path to one of
''' two base strings; the authentication base ends in a slash but the API base does not, so every
''' API path starts with one, and entries ending in a slash or question mark expect callers to
''' append identifiers or query text.
''' </summary>
Public Module ApiUrl

 Public Const BaseAuthUrl As String = "https://stage-wallet.boostorium.com/"
 Public Const PostAuthenticationURL As String = BaseAuthUrl & "authentication/"

 Public Const BaseUrl As String = "https://stage-wallet.boostorium.com/api/v1.0"

 Public Const PostInitialPaymentTransRequest As String = BaseUrl & "/cloud/transaction/payment/req?"
 Public Const PostPaymentTransRequestCustomer As String = BaseUrl & "/cloud/transaction/payment/customerQR"
 Public Const PostVoidTrans As String = BaseUrl & "/cloud/transaction/void/"
 Public Const PostPaymentAcknowledgement As String = BaseUrl & "/cloud/transaction/payment/ack/"

 Public Const GetViewSingleTrans As String = BaseUrl & "/cloud/transaction/"
 Public Const GetViewSingleTransByMerchantByPosOutletByPosRefNum As String = BaseUrl & "/cloud/transaction/ref/"
 Public Const GetViewTransLog As String = BaseUrl & "/cloud/transaction_history/"
 Public Const GetMerchantWalletBalance As String = BaseUrl & "/cloud/wallet/"

End Module
