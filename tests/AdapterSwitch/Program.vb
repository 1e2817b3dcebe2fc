' "AdapterSwitch <caption> enable|disable" calls MACaddress.EnableDisableAdapter from a program of
' its own, which runs devcon from that program's folder (Application.StartupPath); the test
' host's folder is not the tests' own.
Module Program

    Function Main(ByVal Arguments As String()) As Integer
        Dim Adapter As ZalsaNo.WMI.Network.NetworkAdaptersRapidInfo = ZalsaNo.WMI.Network.GetNetworkAdapterInfo_ByCaption(Arguments(0), True)
        Return If(ZalsaNo.WMI.MACaddress.EnableDisableAdapter(Adapter, Arguments(1) = "disable"), 0, 1)
    End Function

End Module
