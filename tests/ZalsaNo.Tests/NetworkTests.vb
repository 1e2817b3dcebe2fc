Imports System.Net
Imports System.Net.NetworkInformation
Imports ZalsaNo.MM

''' <summary>The network queries, on this machine's own interfaces; names resolved are localhost and IP literals only.</summary>
Public Class NetworkTests

    ''' <summary>
    ''' Takes the first interface the OS reports as loopback and looks it up by name, so these tests
    ''' need a machine with a loopback interface.
    ''' </summary>
    Private Shared Function Loopback() As Network.NetworkInterfaceEx
        Return Network.NetworkHelper.GetActiveNetworkAdapterByName(NetworkInterface.GetAllNetworkInterfaces().First(Function(Nic) Nic.NetworkInterfaceType = NetworkInterfaceType.Loopback).Name)
    End Function

    Private Shared Sub AssertBusiestFirst(ByVal Adapters As List(Of Network.NetworkInterfaceEx))
        ' The BytesReceived sequence is compared item by item with its own descending sort, so an
        ' adapter out of order fails the test, while tied adapters pass in either order.
        Assert.Equal(Adapters.Select(Function(Adapter) Adapter.BytesReceived).OrderByDescending(Function(Bytes) Bytes), Adapters.Select(Function(Adapter) Adapter.BytesReceived))
    End Sub

    <Fact>
    Public Sub APortTakenByAListenerIsNotAvailable()
        ' Port 0 lets the OS pick a free port, and LocalEndpoint then gives the port that was
        ' actually bound.
        Dim Listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Try
            Dim Port As UShort = CUShort(DirectCast(Listener.LocalEndpoint, IPEndPoint).Port)
            Assert.False(Network.NetworkHelper.isPortAvailable(Port))
            ' GetNextAvailablePort must skip the listener's port and land above it, and the port
            ' it returns must then test as free.
            Dim NextPort As Integer = Network.NetworkHelper.GetNextAvailablePort(Port)
            Assert.True(NextPort > Port)
            Assert.True(Network.NetworkHelper.isPortAvailable(CUShort(NextPort)))
        Finally
            ' Finally frees the port even when an assertion fails, so the socket is not left bound
            ' for later tests.
            Listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TellsThatANetworkIsUp()
        Assert.True(Network.GetIsNetworkAvailable())
        Assert.True(Network.NetworkHelper.GetIsNetworkAvailable())
        Assert.True(Network.NetworkHelper.isPCHasNetworkAdaptor())
        Assert.True(Network.isPChasInternetConnection())
    End Sub

    <Fact>
    Public Sub ListsAdaptersWithTrafficBusiestFirst()
        ' With True, the list must hold only adapters that have received traffic and are not
        ' loopback, as the Assert.All below checks. Its first entry is then the busiest adapter,
        ' which GetActiveNetworkAdapterName(True) must name.
        Dim Adapters As List(Of Network.NetworkInterfaceEx) = Network.NetworkHelper.GetActiveNetworkAdapters(True)
        Assert.NotEmpty(Adapters)
        Assert.All(Adapters, Sub(Adapter) Assert.True(Adapter.BytesReceived > 0 AndAlso Adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback))
        AssertBusiestFirst(Adapters)
        Assert.Equal(Adapters(0).Name, Network.NetworkHelper.GetActiveNetworkAdapterName(True))

        ' Two veth ends whose peers, in a namespace of their own without IPv6, send nothing back:
        ' once both have sent, they tie at 0 bytes received, and both are listed.
        Ip("netns add zalsano")
        Try
            ' net.ipv6.conf.default applies only to interfaces created afterwards, so this must
            ' run before the veth peers are made inside the namespace.
            Ip("netns exec zalsano sysctl -qw net.ipv6.conf.default.disable_ipv6=1")
            For Each Name As String In {"zalsano0", "zalsano1"}
                ' The peer is created directly inside the namespace under the name with a trailing
                ' p, so only zalsano0 and zalsano1 stay in the test's own namespace.
                Ip("link add " & Name & " type veth peer name " & Name & "p netns zalsano")
                Ip("-n zalsano link set " & Name & "p up")
                Ip("link set " & Name & " up")
            Next
            ' Polls up to 50 times at 100 ms, about five seconds, until both host ends have sent
            ' something. If that never happens, the loop simply ends and the assertion below runs
            ' anyway.
            For Wait As Integer = 1 To 50
                If NetworkInterface.GetAllNetworkInterfaces().Count(Function(Nic) Nic.Name.StartsWith("zalsano") AndAlso Nic.GetIPv4Statistics().BytesSent > 0) = 2 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' With False, adapters that have received nothing are expected in the list as well,
            ' and a count of exactly 2 catches a listing that drops either of the tied ends.
            Assert.Equal(2, Network.NetworkHelper.GetActiveNetworkAdapters(False).Where(Function(Adapter) Adapter.Name.StartsWith("zalsano")).Count())
        Finally
            ' Deleting one end of a veth pair also removes its peer, and deleting the namespace
            ' removes whatever is left inside it.
            Ip("link del zalsano0")
            Ip("link del zalsano1")
            Ip("netns del zalsano")
        End Try
    End Sub

    ''' <summary>Runs ip(8), as root like the tests.</summary>
    Private Shared Sub Ip(ByVal Arguments As String)
        ' Waits for the command to exit but ignores its exit code, so a failed ip command shows up
        ' only through the assertions after it.
        Using Command As Process = Process.Start(New ProcessStartInfo("ip", Arguments) With {.UseShellExecute = False})
            Command.WaitForExit()
        End Using
    End Sub

    <Fact>
    Public Sub ListsEthernetAndWiFiAdaptersBusiestFirst()
        ' With False, every adapter the library counts as real must be listed whatever its state.
        ' With True, checked below, only adapters that are up may appear.
        Dim Adapters As List(Of Network.NetworkInterfaceEx) = Network.NetworkHelper.GetAllNetworkAdapters(False)
        Assert.NotEmpty(Adapters)
        Assert.All(Adapters, Sub(Adapter) Assert.True(Adapter.isRealAdapter))
        AssertBusiestFirst(Adapters)
        Assert.All(Network.NetworkHelper.GetAllNetworkAdapters(True), Sub(Adapter) Assert.Equal(OperationalStatus.Up, Adapter.OperationalStatus))
    End Sub

    <Fact>
    Public Sub FindsAnAdapterByNameWithoutCase()
        Dim Name As String = Loopback().Name
        ' Upper-casing the name checks that the lookup ignores case, and an unknown name must give
        ' Nothing rather than throw.
        Assert.Equal(Name, Network.NetworkHelper.GetActiveNetworkAdapterByName(Name.ToUpperInvariant()).Name)
        Assert.Null(Network.NetworkHelper.GetActiveNetworkAdapterByName("no-such-adapter"))
    End Sub

    <Fact>
    Public Sub MeasuresTrafficSinceTheLastCall()
        Dim Nic As NetworkInterface = Loopback().NetworkInterface
        ' The first call for an interface has no earlier reading to measure against, so both
        ' speeds must be 0. The second call below is measured against this one.
        Dim First As Network.NetworkHelper.NetworkInterfaceTrafficReport = Network.NetworkHelper.ShowNetworkInterfaceTraffic(Nic)
        Assert.Equal(0L, First.DownLoadSpeed)
        Assert.Equal(0L, First.UpLoadSpeed)

        ' Sending 100000 bytes over a loopback TCP connection adds at least that many bytes to the
        ' loopback interface's received counter.
        Dim Listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Using Client As New Sockets.TcpClient()
            Client.Connect(IPAddress.Loopback, DirectCast(Listener.LocalEndpoint, IPEndPoint).Port)
            Using Server As Sockets.TcpClient = Listener.AcceptTcpClient()
                Client.GetStream().Write(New Byte(99999) {}, 0, 100000)
                Dim Received As Integer = 0
                ' Read may return fewer bytes than asked for, so the loop keeps reading until all
                ' 100000 bytes have arrived. Asking only for 100000 - Received keeps the total
                ' from going past that.
                While Received < 100000
                    Received += Server.GetStream().Read(New Byte(99999) {}, 0, 100000 - Received)
                End While
            End Using
        End Using
        Listener.Stop()
        Threading.Thread.Sleep(50)

        Dim Second As Network.NetworkHelper.NetworkInterfaceTrafficReport = Network.NetworkHelper.ShowNetworkInterfaceTraffic(Nic)
        ' The counters are cumulative, so the difference between the two readings is the traffic
        ' in between, and that includes the 100000 bytes sent above.
        Assert.True(Second.BytesReceived - First.BytesReceived >= 100000)
        Assert.True(Second.DownLoadSpeed > 0)
        Assert.True(Second.UpLoadSpeed > 0)
    End Sub

    <Fact>
    Public Sub FlushesTheDnsCacheThroughCmdAndIpconfig()
        Assert.True(Network.NetworkHelper.FlushDNSCache())
        Dim Path As String = Environment.GetEnvironmentVariable("PATH")
        ' With PATH pointing nowhere, the commands FlushDNSCache runs cannot be found, so it must
        ' return False rather than throw. Finally then restores PATH for the tests that follow.
        Environment.SetEnvironmentVariable("PATH", "/nonexistent")
        Try
            Assert.False(Network.NetworkHelper.FlushDNSCache())
        Finally
            Environment.SetEnvironmentVariable("PATH", Path)
        End Try
    End Sub

    <Fact>
    Public Sub GivesHostComputerAndDomainNames()
        Assert.Equal(Environment.MachineName, Network.GetComputerName())
        Assert.Equal(Network.GetComputerName(), Network.GetComputerHostName())
        ' The domain name is compared with the kernel's domain name read from /proc, trimmed of
        ' its trailing newline.
        Assert.Equal(IO.File.ReadAllText("/proc/sys/kernel/domainname").Trim(), Network.GetDomainName())
    End Sub

    <Fact>
    Public Sub GivesTheDefaultGateways()
        Dim Gateways As List(Of IPAddress) = Network.GetDefaultGateWays()
        ' The kernel's default routes, their gateways written as little-endian hex.
        For Each Route As String() In IO.File.ReadAllLines("/proc/net/route").Skip(1).Select(Function(Line) Line.Split(ControlChars.Tab))
            ' Skip(1) drops the header line. Column 1 holds the destination and column 2 the
            ' gateway, and a destination of 00000000 marks a default route. IPAddress(Long) reads
            ' the little-endian hex in network order, so 0100A8C0 gives 192.168.0.1.
            If Route(1) = "00000000" Then Assert.Contains(New IPAddress(Convert.ToInt64(Route(2), 16)), Gateways)
        Next
    End Sub

    <Fact>
    Public Sub ResolvesHostNames()
        Assert.Contains(IPAddress.Loopback, Network.Dns_GetHostAddresses("localhost"))
        ' An IP literal must come back as itself alone, with no lookup turning it into other
        ' addresses.
        Assert.Equal({IPAddress.Parse("127.0.0.4")}, Network.Dns_GetHostAddresses("127.0.0.4"))
        Dim Addresses As IPAddress() = Nothing
        Assert.True(Network.GetIPAddressListFromHostName("localhost", Addresses))
        Assert.Contains(IPAddress.Loopback, Addresses)
    End Sub

    <Fact>
    Public Sub LeavesTheCallersAddressesAloneWhenResolvingFails()
        Dim Addresses As IPAddress() = {IPAddress.Parse("127.0.0.4")}
        ' Nothing as the host name makes resolving fail, and the ByRef array must then come back
        ' unchanged rather than cleared.
        Assert.False(Network.GetIPAddressListFromHostName(Nothing, Addresses))
        Assert.Equal({IPAddress.Parse("127.0.0.4")}, Addresses)
    End Sub

    <Fact>
    Public Sub GivesTheClassfulMaskOfAnAddress()
        ' The mask follows the first octet: below 128 gives class A, below 192 class B and below
        ' 224 class C. Any address from 224 up, and any text that does not parse, gives 0.0.0.0.
        Assert.Equal("255.0.0.0", Network.GetSubnetmaskFromIP("127.0.0.1"))
        Assert.Equal("255.255.0.0", Network.GetSubnetmaskFromIP("128.0.0.1"))
        Assert.Equal("255.255.255.0", Network.GetSubnetmaskFromIP("223.255.255.1"))
        Assert.Equal("0.0.0.0", Network.GetSubnetmaskFromIP("224.0.0.1"))
        Assert.Equal("0.0.0.0", Network.GetSubnetmaskFromIP("not an address"))
    End Sub

    <Fact>
    Public Sub GivesTheMaskOfALocalAddressOnly()
        Assert.Equal(IPAddress.Parse("255.0.0.0"), Network.GetSubnetMask(IPAddress.Loopback))
        Assert.Throws(Of ArgumentException)(Function() Network.GetSubnetMask(IPAddress.Parse("198.51.100.7")))
    End Sub

    <Fact>
    Public Sub DescribesTheLoopbackAdapter()
        Dim Adapter As Network.NetworkInterfaceEx = Loopback()
        ' A loopback interface has no hardware address, so MACaddress must be empty.
        Assert.Equal("", Adapter.MACaddress)
        Assert.Equal(IPAddress.Loopback, Adapter.GetIPAddress)
        Assert.Equal(IPAddress.Parse("255.0.0.0"), Adapter.SubnetMask)
        Assert.Empty(Adapter.GetGatewayAddresses)
        Assert.All(Adapter.GetDNSAddressesIPv4, Sub(Address) Assert.Equal(Sockets.AddressFamily.InterNetwork, Address.AddressFamily))
        Assert.All(Adapter.GetDNSAddressesIPv6, Sub(Address) Assert.Equal(Sockets.AddressFamily.InterNetworkV6, Address.AddressFamily))
        ' The IPv4 and IPv6 DNS lists must add up in count to the full list.
        Assert.Equal(Adapter.GetDNSAddressesAll.Count, Adapter.GetDNSAddressesIPv4.Count + Adapter.GetDNSAddressesIPv6.Count)
        Assert.Empty(Adapter.WinsServersAddresses)
        Assert.False(Adapter.IsDhcpEnabledIPv4)
        Assert.True(Adapter.BytesReceived > 0 AndAlso Adapter.PacketReceived > 0)
        ' From {Adapter} calls Add after the copy is made, so the list holds the real adapters
        ' plus the loopback.
        Dim Adapters As New List(Of Network.NetworkInterfaceEx)(Network.NetworkHelper.GetAllNetworkAdapters(False)) From {Adapter}
        Adapters.Sort(Network.NetworkInterfaceEx.SortByBytesReceived_ASC)
        ' If the list equals its own ascending order, SortByBytesReceived_ASC has put the adapter
        ' with the least traffic first.
        Assert.Equal(Adapters.Select(Function(Each_) Each_.BytesReceived).OrderBy(Function(Bytes) Bytes), Adapters.Select(Function(Each_) Each_.BytesReceived))
    End Sub

End Class
