' Stands in for devcon, Windows' device console, on the WMI stand-in's machine:
' "devcon enable|disable @<device instance ID>" switches the network adapter with that
' PNPDeviceID in the machine file (NetEnabled and NetConnectionStatus of its
' Win32_NetworkAdapter, IPEnabled of its Win32_NetworkAdapterConfiguration).

Module Program

    Function Main(ByVal Arguments As String()) As Integer
        If Arguments.Length <> 2 OrElse Not {"enable", "disable"}.Contains(Arguments(0).ToLowerInvariant()) OrElse Not Arguments(1).StartsWith("@") Then
            Console.Error.WriteLine("usage: devcon enable|disable @<device instance ID>")
            Return 3
        End If
        Dim Enable As Boolean = Arguments(0).ToLowerInvariant() = "enable"
        Dim DeviceID As String = Arguments(1).Substring(1)

        Dim Instances As List(Of MachineInstance) = Machine.Load()
        Dim Adapter As MachineInstance = Instances.Find(Function(Instance) Instance.IsOf("Win32_NetworkAdapter") AndAlso String.Equals(CStr(Instance("PNPDeviceID")), DeviceID, StringComparison.OrdinalIgnoreCase))
        If Adapter Is Nothing Then
            Console.WriteLine("No matching devices found.")
            Return 2
        End If
        Adapter.Values("NetEnabled") = Enable
        ' 2 is Connected, 0 Disconnected.
        Adapter.Values("NetConnectionStatus") = If(Enable, CUShort(2), CUShort(0))
        For Each Configuration As MachineInstance In Instances.FindAll(Function(Instance) Instance.IsOf("Win32_NetworkAdapterConfiguration") AndAlso Equals(Instance("Index"), Adapter("Index")))
            Configuration.Values("IPEnabled") = Enable
        Next
        Machine.Save(Instances)

        Console.WriteLine("{0}: {1}", DeviceID, If(Enable, "Enabled", "Disabled"))
        Console.WriteLine("1 device(s) {0}.", If(Enable, "enabled", "disabled"))
        Return 0
    End Function

End Module
