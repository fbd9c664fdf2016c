''' <summary>
''' Needs stubs/start: the stand-in check server behind www.proxycheck.example and tinyproxy on 127.0.0.1:8888.
''' </summary>
Public Class ProxyServerTests

    Private Const Proxy As String = "127.0.0.1:8888"

    <Fact>
    Public Sub TestProxyPassesThroughAnEliteProxyOnly()

        Dim server As New ProxyServer(Proxy, "us", False, Nothing)

        Assert.True(server.TestProxy())
        ' The apparent address must be the one the check server sees through the proxy, not this
        ' machine's own.
        Assert.Equal("127.0.0.2", server.ApparentIP)
        ' Port 1 has no proxy listening, so the test must return False rather than throw.
        Assert.False(New ProxyServer("127.0.0.1:1", "us", False, Nothing).TestProxy())

    End Sub

    <Fact>
    Public Sub TestLSPProxyChecksTheDefaultPath()

        Dim saved As IWebProxy = WebRequest.DefaultWebProxy
        ' The server's own address is unreachable, so only the process-wide default proxy decides
        ' the result.
        Dim server As New ProxyServer("127.0.0.1:1", "us", False, Nothing)

        Try

            WebRequest.DefaultWebProxy = New WebProxy(Proxy)
            Assert.True(server.TestLSPProxy())

            WebRequest.DefaultWebProxy = Nothing
            Assert.False(server.TestLSPProxy())

        Finally

            ' DefaultWebProxy is shared by the whole process, so it is restored even when an
            ' assertion fails.
            WebRequest.DefaultWebProxy = saved

        End Try

    End Sub

    <Fact>
    Public Sub RefreshApparentIPKeepsTheAddressTheProxyShows()

        Dim server As New ProxyServer(Proxy, "us", False, Nothing)
        server.RefreshApparentIP()

        Assert.Equal("127.0.0.2", server.ApparentIP)

    End Sub

End Class
