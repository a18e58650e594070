''' <summary>
''' Checks that serializing a payment request with the manager's JSON settings yields exactly one
''' expected compact JSON string.
''' </summary>
Public Class JsonSerializerSettingTests

    <Fact>
    Public Sub RequestBodyLeavesOutNothingAndSortsKeysByName()
        Dim reqData As New ApiInitialPaymentTransactionData
        reqData.merchantId = "M1"
        reqData.outletId = "O1"
        reqData.posId = "P1"
        reqData.amount = 12.5

        Dim jsonString As String = JsonConvert.SerializeObject(reqData, New BoostAPIManager().GetJsonSerializerSetting())

        ' The comparison is on exact text, so any change in key order, spacing or emitted
        ' properties fails the test.
        Assert.Equal("{""amount"":12.5,""merchantId"":""M1"",""outletId"":""O1"",""posId"":""P1""}", jsonString)
    End Sub

End Class
