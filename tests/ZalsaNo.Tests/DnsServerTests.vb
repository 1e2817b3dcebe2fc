Imports ZalsaNo.MM

''' <summary>
''' xUnit creates the class fixture once for this class and disposes it after the last test, so all
''' three tests query the same dnsmasq process.
''' </summary>
Public Class DnsServerTests
    Implements IClassFixture(Of LoopbackDnsServer)

    <Fact>
    Public Sub TellsWhetherADnsServerIsUpThroughNslookup()
        Assert.True(Network.isDNSserverUP(LoopbackDnsServer.Live))
        Assert.False(Network.isDNSserverUP(LoopbackDnsServer.Dead))
    End Sub

    <Fact>
    Public Sub QueriesADnsServerOverUdp()
        Assert.True(Network.TestDNSserver(LoopbackDnsServer.Live, "wikipedia.org"))
        Assert.False(Network.TestDNSserver(LoopbackDnsServer.Dead, "wikipedia.org", 500))
    End Sub

    <Fact>
    Public Sub FindsTheInternetThroughADnsServer()
        Assert.True(Network.isInternetConnectionAvailableViaDNS(LoopbackDnsServer.Live, 3000))
        Assert.False(Network.isInternetConnectionAvailableViaDNS(LoopbackDnsServer.Dead, 1000))
        ' A host name is no server address: TestDNSserver throws on it, and no site counts as found.
        Assert.False(Network.isInternetConnectionAvailableViaDNS("localhost", 1000))
    End Sub

End Class
