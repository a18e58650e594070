''' <summary>
''' Stand-in for the Boost wallet server, for the example and the tests: every request that the SDK
''' makes to ApiUrl.BaseAuthUrl goes to the stand-in started last, at the same path and query.
''' </summary>
Friend Class LocalRequestCreator
    Implements IWebRequestCreate

    Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
        Return WebRequest.Create("http://127.0.0.1:" & BoostWalletServer.LastPort & uri.PathAndQuery)
    End Function

End Class
