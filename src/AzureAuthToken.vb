''' <summary>
''' Holds the access to Microsoft Translator for the package (modGlobal.MTTokenProvider). The
''' translator requests send their subscription key with each request, so no token is fetched here.
''' </summary>
Friend Class AzureAuthToken
End Class
