Imports System.Web.Services.Protocols
Imports Xunit

Public Class HugeIntegerTests
    <Fact>
    Public Sub UrlChangeKeepsCredentialsWhenTheStartingAddressIsNotLocal()
        ' The test host reads no config, so the client starts at the setting's default, remote
        ' address, which counts as a credentials choice made by the caller.
        Dim client As New HugeInteger()
        Dim remote As String = client.Url
        Assert.False(client.UseDefaultCredentials)
        client.Url = "http://localhost:8765/hugeinteger/hugeinteger.asmx"
        ' Set through the base class, so the shadowing property never sees it.
        Dim protocol As SoapHttpClientProtocol = client
        protocol.UseDefaultCredentials = True
        client.Url = remote
        Assert.True(protocol.UseDefaultCredentials)
        Assert.Equal(remote, protocol.Url)
    End Sub
End Class
