Imports ZalsaNo.WMI

Public Class WmiTests

    ''' <summary>
    ''' Captions carry a bracketed index before the adapter's description text, and caption lookups
    ''' compare them exactly.
    ''' </summary>
    Private Const Dhcp As String = "[00000001] Intel(R) PRO/1000 MT Desktop Adapter"
    Private Const DhcpDescription As String = "Intel(R) PRO/1000 MT Desktop Adapter"
    ''' <summary>
    ''' The trailing underscore is needed because Static is a Visual Basic keyword.
    ''' </summary>
    Private Const Static_ As String = "[00000002] Realtek PCIe GbE Family Controller"
    Private Const Virtual As String = "[00000003] VirtualBox Host-Only Ethernet Adapter"
    Private Const WiFi As String = "[00000005] Intel(R) Wireless-AC 9560 160MHz"

    Public Sub New()
        ' Each test gets its own copy of the machine file, so DNS and IP changes made by one test
        ' never reach another.
        TestMachine.UseFreshMachine()
    End Sub

    ''' <summary>
    ''' Looks the adapter up by its full caption. A known adapter with no servers gives Nothing (see
    ''' WiFi in SetsTheDnsServersOfOneDhcpAdapter), while an unmatched caption gives an empty list
    ''' (see ReadsDnsServersOfAllAdaptersOrOne).
    ''' </summary>
    Private Shared Function Dns(ByVal Caption As String) As List(Of String)
        Return DNShelper.GetDnsServersIPV4(Caption, True)
    End Function

    <Fact>
    Public Sub ListsCaptionsOfIPEnabledAdapters()
        ' Four IP-enabled adapters, listed in the order they appear in the machine file.
        Assert.Equal({Dhcp, Static_, Virtual, WiFi}, Network.GetAllAdaptersCaptions().Cast(Of String)())
    End Sub

    <Fact>
    Public Sub ListsAndFindsAdaptersWithConnectionNames()
        Dim Adapters As List(Of Network.NetworkAdaptersRapidInfo) = Network.GetNetworkAdaptersNetConnectionIDs(True)
        Assert.Equal({"Ethernet", "Ethernet 2", "VirtualBox Host-Only Network", "Wi-Fi"}, Adapters.Select(Function(Adapter) Adapter.NetConnectionID))
        Assert.Equal("Ethernet 2", Network.GetNetworkAdapterInfo_ByCaption(Static_, True).NetConnectionID)
        Assert.Equal(Dhcp, Network.GetNetworkAdapterInfo_ByDescription(DhcpDescription, True).Caption)
        Assert.Equal("ROOT\NET\0000", Network.GetNetworkAdapterInfo_ByNetConnectionID("VirtualBox Host-Only Network", True).PNPDeviceID)
        ' An unknown connection name gives Nothing rather than throwing.
        Assert.Null(Network.GetNetworkAdapterInfo_ByNetConnectionID("Ethernet 9", True))
    End Sub

    <Fact>
    Public Sub WritesConnectionNamesToDebugOutput()
        Dim Output As New IO.StringWriter()
        Dim Listener As New TextWriterTraceListener(Output)
        Trace.Listeners.Add(Listener)
        Try
            Network.GetNetworkAdaptersNetConnectionIDs_DebugTest(True)
        Finally
            ' The listener is removed even when the call throws, so later tests never write into
            ' this StringWriter.
            Trace.Listeners.Remove(Listener)
        End Try
        Assert.Contains("NetConnectionID:Wi-Fi", Output.ToString())
        Assert.Contains("PNPDeviceID:ROOT\NET\0000", Output.ToString())
    End Sub

    <Fact>
    Public Sub ReadsFullAdapterRecords()
        ' Single also proves that exactly one record carries this caption.
        Dim Adapter As Network.Win32_NetworkAdapterInfo = Network.GetNetworkAdapterInfo(True).Single(Function(Record) Record.Caption = Static_)
        Assert.Equal("00:1A:2B:3C:4D:5E", Adapter.MACAddress)
        Assert.True(Adapter.PhysicalAdapter)
        Assert.Equal(CUShort(2), Adapter.NetConnectionStatus)
        Assert.Equal(1000000000UL, Adapter.Speed)
    End Sub

    <Fact>
    Public Sub ReadsFullConfigurationRecords()
        Dim Configurations As List(Of Network.Win32_NetworkAdapterConfigurationInfo) = Network.GetNetworkAdapterConfigurationInfo(True)
        ' The virtual adapter counts here too, so there are four configuration records.
        Assert.Equal(4, Configurations.Count)
        Dim Configuration As Network.Win32_NetworkAdapterConfigurationInfo = Configurations.Single(Function(Record) Record.Caption = Dhcp)
        Assert.True(Configuration.DHCPEnabled)
        Assert.Equal({"192.0.2.10"}, Configuration.IPAddress)
        Assert.Equal({"192.0.2.53", "192.0.2.54"}, Configuration.DNSServerSearchOrder)
        Assert.Equal({CUShort(0)}, Configuration.GatewayCostMetric)
    End Sub

    <Fact>
    Public Sub TellsPhysicalAdaptersOnEveryRenewedCall()
        Assert.True(DNShelper.isPhysicalAdapter(Dhcp, True))
        ' A second renewed call gives the same answer.
        Assert.True(DNShelper.isPhysicalAdapter(Dhcp, True))
        Assert.False(DNShelper.isPhysicalAdapter(Virtual, True))
        ' Caption matching is case-sensitive, so the lower-cased caption finds no adapter and
        ' gives False.
        Assert.False(DNShelper.isPhysicalAdapter(Dhcp.ToLowerInvariant(), True))
    End Sub

    <Fact>
    Public Sub SetsTheDnsServersOfOneDhcpAdapter()
        ' SetDnsServer takes the adapter's description, not its caption, and changes only that
        ' adapter; WiFi keeps no servers.
        Assert.Equal(DNShelper.SetDNSServerSearchOrderReturnValues.Successful_completion_no_reboot_required, DNShelper.SetDnsServer(DhcpDescription, {"127.0.0.5", "127.0.0.6"}, True))
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, Dns(Dhcp))
        Assert.Null(Dns(WiFi))
    End Sub

    <Fact>
    Public Sub SetDnsServerLeavesStaticAdaptersAlone()
        ' A static adapter is refused with Unknown_failure, and its servers stay as they were.
        Assert.Equal(DNShelper.SetDNSServerSearchOrderReturnValues.Unknown_failure, DNShelper.SetDnsServer("Realtek PCIe GbE Family Controller", {"127.0.0.5", "127.0.0.6"}, True))
        Assert.Equal({"198.51.100.53", "198.51.100.54"}, Dns(Static_))
    End Sub

    <Fact>
    Public Sub ABlankOrMissingEntryClearsTheList()
        ' One blank entry clears the whole list instead of setting the other entry.
        Assert.Equal(DNShelper.SetDNSServerSearchOrderReturnValues.Successful_completion_no_reboot_required, DNShelper.SetDnsServer(DhcpDescription, {"127.0.0.5", ""}, True))
        Assert.Null(Dns(Dhcp))
        ' A single entry is accepted here (as with WiFi below), so the next call has a list to
        ' clear.
        DNShelper.SetDnsServer(DhcpDescription, {"127.0.0.5"}, True)
        DNShelper.SetDnsServer(DhcpDescription, Nothing, True)
        Assert.Null(Dns(Dhcp))
    End Sub

    <Fact>
    Public Sub DescriptionFallsBackToTheCaptionWithoutItsPrefix()
        ' The description matches even in lower case, unlike caption lookups.
        Assert.Equal(DNShelper.SetDNSServerSearchOrderReturnValues.Successful_completion_no_reboot_required, DNShelper.SetDnsServer("intel(r) wireless-ac 9560 160mhz", {"127.0.0.7"}, True))
        Assert.Equal({"127.0.0.7"}, Dns(WiFi))
        Assert.Equal("Wi-Fi", Network.GetNetworkAdapterInfo_ByDescription("Intel(R) Wireless-AC 9560 160MHz", True).NetConnectionID)
    End Sub

    <Fact>
    Public Sub SetsTheDnsServersOfEveryDhcpAdapter()
        ' The array overload changes only DHCP adapters, so the static adapter keeps its own pair.
        DNShelper.SetDnsServers({"127.0.0.5", "127.0.0.6"}, True)
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, Dns(Dhcp))
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, Dns(WiFi))
        Assert.Equal({"198.51.100.53", "198.51.100.54"}, Dns(Static_))
        DNShelper.SetDnsServers(New Collection(Of String) From {"127.0.0.7", "127.0.0.8"}, True)
        Assert.Equal({"127.0.0.7", "127.0.0.8"}, Dns(WiFi))
        ' The virtual adapter is left without servers by both overloads.
        Assert.Null(Dns(Virtual))
    End Sub

    <Fact>
    Public Sub SetsTheDnsServersOfEveryAdapterAndReports()
        Dim Red As Boolean = True
        ' The overload with a ByRef flag changes every adapter, static ones included, and returns
        ' an HTML report. Red came in True and comes back False, so the flag is set from the
        ' outcome rather than only raised.
        Dim Report As String = DNShelper.SetDnsServers(New Collection(Of String) From {"127.0.0.5", "127.0.0.6"}, Red, True)
        Assert.False(Red)
        ' One green mark per adapter: all four succeeded.
        Assert.Equal(4, Report.Split({"#008000"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("<b>Ethernet 2</b>", Report)
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, Dns(Static_))
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, Dns(WiFi))
        ' Without a renew, each adapter is still read back after its change.
        Report = DNShelper.SetDnsServers(New Collection(Of String) From {"127.0.0.7", "127.0.0.8"}, Red, False)
        Assert.False(Red)
        ' Each of the four adapters reports the new pair as read back.
        Assert.Equal(4, Report.Split({"DNS: '127.0.0.7', '127.0.0.8'"}, StringSplitOptions.None).Length - 1)
        ' A repeated address is applied like any other.
        DNShelper.SetDnsServers(New Collection(Of String) From {"127.0.0.7", "127.0.0.7"}, Red, True)
        Assert.False(Red)
    End Sub

    <Fact>
    Public Sub StaticAdaptersAskedForBlankEntriesAreReportedRed()
        ' Red starts False so that the call must raise it.
        Dim Red As Boolean = False
        Dim Report As String = DNShelper.SetDnsServers(New Collection(Of String) From {"", ""}, Red, True)
        Assert.True(Red)
        Assert.Equal(2, Report.Split({"#FF0000"}, StringSplitOptions.None).Length - 1)
        ' The static adapter's report line shows the servers it kept.
        Assert.Contains("Realtek PCIe GbE Family Controller<br/>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;DNS: '198.51.100.53', '198.51.100.54'", Report)
        Assert.Equal({"198.51.100.53", "198.51.100.54"}, Dns(Static_))
        ' The DHCP adapter took the blanks, which cleared its list.
        Assert.Null(Dns(Dhcp))
    End Sub

    <Fact>
    Public Sub ReadsDnsServersOfAllAdaptersOrOne()
        ' Servers of all adapters are joined in adapter order; adapters without servers add
        ' nothing.
        Assert.Equal({"192.0.2.53", "192.0.2.54", "198.51.100.53", "198.51.100.54"}, DNShelper.GetDnsServersIPV4(True))
        Assert.Equal({"198.51.100.53", "198.51.100.54"}, DNShelper.GetDnsServersIPV4(Network.GetNetworkAdapterInfo_ByCaption(Static_, True), True))
        Assert.Equal({"192.0.2.53", "192.0.2.54"}, Dns(Dhcp))
        ' An unmatched caption gives an empty list, not Nothing.
        Assert.Empty(Dns(Dhcp.ToUpperInvariant()))
    End Sub

    <Fact>
    Public Sub SwitchesAnAdapterToDhcp()
        DNShelper.SetDHCP(Static_, True)
        Assert.True(Network.GetNetworkAdapterConfigurationInfo(True).Single(Function(Record) Record.Caption = Static_).DHCPEnabled)
        ' Switching to DHCP also drops the static adapter's servers.
        Assert.Null(Dns(Static_))
    End Sub

    <Fact>
    Public Sub GivesAnAdapterAStaticAddress()
        ' Arguments run caption, address, subnet, gateway, first and second DNS server, then
        ' renew.
        DNShelper.SetIP(Dhcp, "192.0.2.20", "255.255.255.0", "192.0.2.1", "127.0.0.5", "127.0.0.6", True)
        Dim Configuration As Network.Win32_NetworkAdapterConfigurationInfo = Network.GetNetworkAdapterConfigurationInfo(True).Single(Function(Record) Record.Caption = Dhcp)
        Assert.False(Configuration.DHCPEnabled)
        Assert.Equal({"192.0.2.20"}, Configuration.IPAddress)
        Assert.Equal({"255.255.255.0"}, Configuration.IPSubnet)
        Assert.Equal({"192.0.2.1"}, Configuration.DefaultIPGateway)
        ' The gateway metric becomes 1 here, where the DHCP record held 0.
        Assert.Equal({CUShort(1)}, Configuration.GatewayCostMetric)
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, Configuration.DNSServerSearchOrder)
    End Sub

    <Fact>
    Public Sub ReadsAnAdaptersAddresses()
        ' Servers starts with a stale value to show that the call overwrites it.
        Dim Addresses As String() = Nothing, Subnets As String() = Nothing, Gateways As String() = Nothing, Servers As String() = {"stale"}
        DNShelper.GetIP(Static_, Addresses, Subnets, Gateways, Servers, True)
        Assert.Equal({"198.51.100.20"}, Addresses)
        Assert.Equal({"255.255.255.0"}, Subnets)
        Assert.Equal({"198.51.100.1"}, Gateways)
        Assert.Equal({"198.51.100.53", "198.51.100.54"}, Servers)
        DNShelper.GetIP(Static_.ToLowerInvariant(), Addresses, Subnets, Gateways, Servers, True)
        ' The unmatched lower-case caption leaves Addresses as Nothing.
        Assert.Null(Addresses)
    End Sub

    <Fact>
    Public Sub GivesTheCurrentMacAddressWithTheCallersSeparator()
        Dim Adapter As Network.NetworkAdaptersRapidInfo = Network.GetNetworkAdapterInfo_ByCaption(Static_, True)
        ' The stored MAC uses colons; the caller's separator replaces them.
        Assert.Equal("00-1A-2B-3C-4D-5E", MACaddress.GetCurrentMACAddress(Adapter, "-"c))
    End Sub

    ' The program, in Folder, starts in another folder than its own, so that devcon is looked for in
    ' its folder. Returns the program's exit code.
    Private Shared Function Switch(ByVal Caption As String, ByVal Action As String, Optional ByVal Folder As String = Nothing) As Integer
        ' The caption is quoted because it contains spaces. The temporary working directory keeps
        ' devcon from being found in the current folder, so only the program's own folder can
        ' supply it.
        Dim Start As New ProcessStartInfo(IO.Path.Combine(If(Folder, AppDomain.CurrentDomain.BaseDirectory), "AdapterSwitch.exe"), """" & Caption & """ " & Action) With {.WorkingDirectory = IO.Path.GetTempPath()}
        Using Program As Process = Process.Start(Start)
            ' ExitCode can only be read after the process has exited.
            Program.WaitForExit()
            Return Program.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub DisablesAndEnablesAnAdapterThroughDevcon()
        Dim Adapter As Network.NetworkAdaptersRapidInfo = Network.GetNetworkAdapterInfo_ByCaption(Static_, True)
        Assert.Equal(0, Switch(Static_, "disable"))
        ' A disabled adapter reports an empty MAC address.
        Assert.Equal("", MACaddress.GetCurrentMACAddress(Adapter, ":"c))
        Assert.Equal(0, Switch(Static_, "enable"))
        Assert.Equal("00:1A:2B:3C:4D:5E", MACaddress.GetCurrentMACAddress(Adapter, ":"c))

        ' A copy of the program without devcon beside it switches nothing, and says so.
        Dim Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "zalsano-nodevcon-" & Guid.NewGuid().ToString("N"))).FullName
        ' Only these three files are copied, so devcon is absent from the new folder.
        For Each File As String In {"AdapterSwitch.exe", "ZalsaNo.dll", "WmiStandIn.dll"}
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, File), IO.Path.Combine(Folder, File))
        Next
        ' Exit code 1 signals that nothing was switched, and the MAC address below confirms the
        ' adapter stayed enabled.
        Assert.Equal(1, Switch(Static_, "disable", Folder))
        Assert.Equal("00:1A:2B:3C:4D:5E", MACaddress.GetCurrentMACAddress(Adapter, ":"c))
    End Sub

End Class
