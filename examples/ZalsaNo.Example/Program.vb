' ZalsaNo's example: "ZalsaNo.Example <DNS server> [<DNS server> ...]" lists the adapters, sets the
' given DNS servers on the first DHCP adapter, stores the automatic DNS defaults in the registry
' and prints one adapter's MAC address.
Imports ZalsaNo.WMI

Module Program

    Function Main(ByVal Arguments As String()) As Integer
        ' With no servers given it stops before touching any adapter and returns 1 as the exit
        ' code.
        If Arguments.Length = 0 Then
            Console.Error.WriteLine("usage: ZalsaNo.Example <DNS server> [<DNS server> ...]")
            Return 1
        End If

        Console.WriteLine("Adapters:")
        For Each Adapter As Network.NetworkAdaptersRapidInfo In Network.GetNetworkAdaptersNetConnectionIDs(True)
            Console.WriteLine("  {0} ({1})", Adapter.Caption, Adapter.NetConnectionID)
        Next

        ' First throws InvalidOperationException when no configuration has DHCPEnabled set, so the
        ' run ends here on a machine without a DHCP adapter.
        Dim Dhcp As Network.Win32_NetworkAdapterConfigurationInfo = Network.GetNetworkAdapterConfigurationInfo(True).First(Function(Configuration) Configuration.DHCPEnabled)
        Console.WriteLine("SetDnsServer on {0}: {1}", Dhcp.Description, DNShelper.SetDnsServer(Dhcp.Description, Arguments, True))
        ' If gives an empty list when GetDnsServersIPV4 returns Nothing, because String.Join
        ' throws on a null sequence.
        Console.WriteLine("  its DNS servers now: {0}", String.Join(", ", If(DNShelper.GetDnsServersIPV4(Dhcp.Caption, True), New List(Of String))))

        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True)
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False)
        Dim AutoDNSes As New Collections.ObjectModel.Collection(Of String)
        ' Arguments are evaluated left to right, so isAutomaticDNSsettingsInRegistryOK fills
        ' AutoDNSes before String.Join reads it.
        Console.WriteLine("Automatic DNS defaults in the registry: {0} ({1})", DNSregistreySettingsAndTasks.isAutomaticDNSsettingsInRegistryOK(AutoDNSes), String.Join(", ", AutoDNSes))

        Dim FirstAdapter As Network.NetworkAdaptersRapidInfo = Network.GetNetworkAdaptersNetConnectionIDs(False)(0)
        Console.WriteLine("MAC address of {0}: {1}", FirstAdapter.NetConnectionID, MACaddress.GetCurrentMACAddress(FirstAdapter, "-"c))
        Return 0
    End Function

End Module
