' Reads and changes Windows network adapter settings through WMI: DNS server search order, DHCP,
' static IP address, subnet mask and gateway. Two shared fields cache the collections returned by
' the Win32_NetworkAdapter query and by the IPEnabled = TRUE Win32_NetworkAdapterConfiguration
' query. Each public method takes a RenewAdapters flag that either reuses the cached collection or
' disposes it and queries again. Setters walk the configuration collection, match an adapter by
' caption or description, fill the parameter object from GetMethodParameters and call
' InvokeMethod. One private path also resolves server names to addresses, applies them, reads each
' adapter back and builds an HTML report of which adapters now carry the expected servers.
Imports System.Management
Imports System.Text
Imports System.Net

Namespace WMI
Public Class DNShelper


    ''' <summary>
    ''' Carries the two results of the private report overload of SetDnsServers back to its public
    ''' wrapper: a flag raised when any adapter got the red mark, and the HTML text.
    ''' </summary>
    Private Class DNSreport
        Public DHCPEnabledFALSEolanvarmi As Boolean
        ''' <summary>
        ''' The report overload puts its own builder here at its end instead of appending to this
        ''' one.
        ''' </summary>
        Public TempReport As New StringBuilder()
    End Class


    ''' <summary>
    ''' SetDnsServer casts the unsigned ReturnValue of the WMI call straight onto this enum, so a
    ''' code not listed here still comes back as a plain numeric enum value.
    ''' </summary>
    Public Enum SetDNSServerSearchOrderReturnValues
        ''' <DESCRIPTION>Successful completion, no reboot required.</DESCRIPTION> 
        Successful_completion_no_reboot_required = 0
        ''' <DESCRIPTION>Successful completion, reboot required.</DESCRIPTION> 
        Successful_completion_reboot_required = 1
        ''' <DESCRIPTION>Method not supported on this platform.</DESCRIPTION> 
        Method_not_supported_on_this_platform = 64
        ''' <DESCRIPTION>Unknown failure.</DESCRIPTION> 
        Unknown_failure = 65
        ''' <DESCRIPTION>Invalid subnet mask.</DESCRIPTION> 
        Invalid_subnet_mask = 66
        ''' <DESCRIPTION>An error occurred while processing an Instance that was returned.</DESCRIPTION> 
        An_error_occurred_while_processing_an_Instance_that_was_returned = 67
        ''' <DESCRIPTION>Invalid input parameter.</DESCRIPTION> 
        Invalid_input_parameter = 68
        ''' <DESCRIPTION>More than 5 gateways specified.</DESCRIPTION> 
        More_than_5_gateways_specified = 69
        ''' <DESCRIPTION>Invalid IP address.</DESCRIPTION> 
        Invalid_IP_address = 70
        ''' <DESCRIPTION>Invalid gateway IP address.</DESCRIPTION> 
        Invalid_gateway_IP_address = 71
        ''' <DESCRIPTION>An error occurred while accessing the Registry for the requested information.</DESCRIPTION> 
        An_error_occurred_while_accessing_the_Registry_for_the_requested_information = 72
        ''' <DESCRIPTION>Invalid domain name.</DESCRIPTION> 
        Invalid_domain_name = 73
        ''' <DESCRIPTION>Invalid host name.</DESCRIPTION> 
        Invalid_host_name = 74
        ''' <DESCRIPTION>No primary/secondary WINS server defined.</DESCRIPTION> 
        No_primary_secondary_WINS_server_defined = 75
        ''' <DESCRIPTION>Invalid file.</DESCRIPTION> 
        Invalid_file = 76
        ''' <DESCRIPTION>Invalid system path.</DESCRIPTION> 
        Invalid_system_path = 77
        ''' <DESCRIPTION>File copy failed.</DESCRIPTION> 
        File_copy_failed = 78
        ''' <DESCRIPTION>Invalid security parameter.</DESCRIPTION> 
        Invalid_security_parameter = 79
        ''' <DESCRIPTION>Unable to configure TCP/IP service.</DESCRIPTION> 
        Unable_to_configure_TCP_IP_service = 80
        ''' <DESCRIPTION>Unable to configure DHCP service.</DESCRIPTION> 
        Unable_to_configure_DHCP_service = 81
        ''' <DESCRIPTION>Unable to renew DHCP lease.</DESCRIPTION> 
        Unable_to_renew_DHCP_lease = 82
        ''' <DESCRIPTION>Unable to release DHCP lease.</DESCRIPTION> 
        Unable_to_release_DHCP_lease = 83
        ''' <DESCRIPTION>IP not enabled on adapter.</DESCRIPTION> 
        IP_not_enabled_on_adapter = 84
        ''' <DESCRIPTION>IPX not enabled on adapter.</DESCRIPTION> 
        IPX_not_enabled_on_adapter = 85
        ''' <DESCRIPTION>Frame/network number bounds error.</DESCRIPTION> 
        Frame_network_number_bounds_error = 86
        ''' <DESCRIPTION>Invalid frame type.</DESCRIPTION> 
        Invalid_frame_type = 87
        ''' <DESCRIPTION>Invalid network number.</DESCRIPTION> 
        Invalid_network_number = 88
        ''' <DESCRIPTION>Duplicate network number.</DESCRIPTION> 
        Duplicate_network_number = 89
        ''' <DESCRIPTION>Parameter out of bounds.</DESCRIPTION> 
        Parameter_out_of_bounds = 90
        ''' <DESCRIPTION>Access denied.</DESCRIPTION> 
        Access_denied = 91
        ''' <DESCRIPTION>Out of memory.</DESCRIPTION> 
        Out_of_memory = 92
        ''' <DESCRIPTION>Already exists.</DESCRIPTION> 
        Already_exists = 93
        ''' <DESCRIPTION>Path, file, or object not found.</DESCRIPTION> 
        Path_file_or_object_not_found = 94
        ''' <DESCRIPTION>Unable to notify service.</DESCRIPTION> 
        Unable_to_notify_service = 95
        ''' <DESCRIPTION>Unable to notify DNS service.</DESCRIPTION> 
        Unable_to_notify_DNS_service = 96
        ''' <DESCRIPTION>Interface not configurable.</DESCRIPTION> 
        Interface_not_configurable = 97
        ''' <DESCRIPTION>Not all DHCP leases could be released/renewed.</DESCRIPTION> 
        Not_all_DHCP_leases_could_be_released_renewed = 98
        ''' <DESCRIPTION>DHCP not enabled on adapter.</DESCRIPTION> 
        DHCP_not_enabled_on_adapter = 99
    End Enum

    ''' <summary>
    ''' Cached Win32_NetworkAdapter result, read in this class only through GetWin32_NetworkAdapter;
    ''' it stays alive between calls until a renewal disposes it.
    ''' </summary>
    Private Shared Win32_NetworkAdapter As ManagementObjectCollection = Nothing
    ''' <summary>
    ''' Cached IP-enabled configuration collection used by every setter and getter here; a renewal
    ''' requested by any caller replaces it for all later callers.
    ''' </summary>
    Private Shared Win32_NetworkAdapterConfiguration As ManagementObjectCollection = Nothing


    ''' <summary>
    ''' Runs the query while no collection is cached, or to renew it. Otherwise it returns the
    ''' cached collection.
    ''' </summary>
    Public Shared Function GetWin32_NetworkAdapter(ByVal RenewAdapters As Boolean) As ManagementObjectCollection
        ' A renewal disposes the old collection before querying, so its WMI objects are released
        ' rather than left for finalization.
        If RenewAdapters Then
            If Win32_NetworkAdapter IsNot Nothing Then
                Win32_NetworkAdapter.Dispose()
                Win32_NetworkAdapter = Nothing
            End If
        End If

        ' After a renewal the field is already Nothing, so either condition leads to a fresh
        ' query; without a renewal the query runs only once per process.
        If (Win32_NetworkAdapter Is Nothing) OrElse (RenewAdapters) Then
            ' get all network adapters with the help of WMI
            Dim mosNA As New ManagementObjectSearcher _
                            ("SELECT * FROM Win32_NetworkAdapter")

            ' get wmi information from all network adapters
            Win32_NetworkAdapter = mosNA.Get()
            ' Only the searcher is disposed here; the collection it returned stays in the cache
            ' field.
            mosNA.Dispose()
        End If

        ' Callers all receive this one shared instance rather than a new collection.
        Return Win32_NetworkAdapter
    End Function


    ''' <summary>
    ''' Same caching scheme as GetWin32_NetworkAdapter, but its query keeps only configurations with
    ''' IPEnabled = TRUE, so adapters without IP bound never appear to any caller of this function.
    ''' </summary>
    Public Shared Function GetWin32_NetworkAdapterConfiguration(ByVal RenewAdapters As Boolean) As ManagementObjectCollection
       
        If RenewAdapters Then
            If Win32_NetworkAdapterConfiguration IsNot Nothing Then
                Win32_NetworkAdapterConfiguration.Dispose()
                Win32_NetworkAdapterConfiguration = Nothing
            End If
        End If
        If (Win32_NetworkAdapterConfiguration Is Nothing) OrElse (RenewAdapters) Then
            ' get all active network adapters with the help of WMI
            Dim mosNA As New ManagementObjectSearcher _
                ("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = TRUE")

            ' get wmi information from all network adapters
            Win32_NetworkAdapterConfiguration = mosNA.Get()
            mosNA.Dispose()
        End If

        Return Win32_NetworkAdapterConfiguration
    End Function

    ''' <summary>
    ''' returns false if the Adapter is not a physical adapter, e.g. "VirtualBox Host-Only Ethernet Adapter"
    ''' </summary>
    Public Shared Function isPhysicalAdapter(ByVal AdapterCaption As String, ByVal RenewAdapters As Boolean) As Boolean
        ' A failing statement is skipped and execution goes on, so a property read that throws
        ' leaves the defaults below in place and the function still returns a Boolean.
        On Error Resume Next

        ' Uses the Win32_NetworkAdapter collection, not the configuration one, because
        ' PhysicalAdapter is read from it.
        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapter(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC
            Dim AdapterName As String = ""

            ' A missing caption stays "", which can only match an empty AdapterCaption.
            If mo("Caption") IsNot Nothing Then
                AdapterName = DirectCast(mo("Caption"), String)
            End If
            ' A missing PhysicalAdapter value counts as not physical.
            Dim PhysicalAdapter As Boolean = False
            If mo("PhysicalAdapter") IsNot Nothing Then
                PhysicalAdapter = DirectCast(mo("PhysicalAdapter"), Boolean)
            End If
            ' Ordinal comparison is case-sensitive; the first adapter with this caption decides
            ' the result and any later one with the same caption is never read.
            If (String.CompareOrdinal(AdapterName, AdapterCaption) = 0) Then
                Return PhysicalAdapter
            End If
        Next mo
        ' Also the result for a caption that no adapter has.
        Return False 'JUST IN CASE...
    End Function

    ''' <summary>
    ''' Changes at most one adapter: the first IP- and DHCP-enabled configuration whose description
    ''' matches AdapterDescription, ignoring case. It returns that WMI code, or Unknown_failure when
    ''' nothing matched, every candidate threw or the query failed.
    ''' </summary>
    Public Shared Function SetDnsServer(ByVal AdapterDescription As String, ByVal DNS_Servers As String(), ByVal RenewAdapters As Boolean) As SetDNSServerSearchOrderReturnValues
        Try
            Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

            ' get wmi information from all network adapters
            For Each mo As ManagementObject In moNAC
                ' Per-adapter Try: an exception from one adapter, such as a failing cast,
                ' Substring or InvokeMethod, moves on to the next adapter instead of ending the
                ' search.
                Try
                    Dim AdapterName As String = ""
                    Dim AdapterDesc As String = ""

                    If mo("Caption") IsNot Nothing Then
                        AdapterName = DirectCast(mo("Caption"), String)
                    End If

                    If mo("Description") IsNot Nothing Then
                        AdapterDesc = DirectCast(mo("Description"), String)
                    End If
                    Dim IPEnabled As Boolean = CBool(mo("IPEnabled"))

                    If String.IsNullOrEmpty(AdapterDesc) Then
                        If String.IsNullOrEmpty(AdapterName) Then
                            Continue For
                        Else
                            ' Without a Description the caption minus its first 11 characters is
                            ' matched, e.g. "[00000004] VMware Accelerated AMD PCNet Adapter"
                            ' becomes "VMware Accelerated AMD PCNet Adapter"; a caption shorter
                            ' than 11 characters throws here and the inner Catch skips the
                            ' adapter.
                            AdapterDesc = AdapterName.Substring(11) 'Örnek: "[00000004] VMware Accelerated AMD PCNet Adapter", ilk 11 hane
                        End If
                    End If

                    ' A caption of exactly 11 characters leaves an empty description, which cannot
                    ' be matched.
                    If String.IsNullOrEmpty(AdapterDesc) Then
                        Continue For
                    End If

                    ' The third argument True makes the comparison ignore case, so "vmware
                    ' accelerated amd pcnet adapter" also matches.
                    If String.Compare(AdapterDesc, AdapterDescription, True) <> 0 Then
                        Continue For
                    End If

                    ' Rows come from the IPEnabled = TRUE query, so this test repeats that filter.
                    If IPEnabled Then


                        Dim DHCPEnabled As Boolean = CBool(mo("DHCPEnabled"))
                        ' A statically configured adapter is passed over even when its description
                        ' matches, so such a call ends in Unknown_failure.
                        If Not DHCPEnabled Then
                            Continue For
                        End If

                        Dim DefaultGateway As Boolean = False

                        If DNS_Servers IsNot Nothing Then
                            For Each dns As String In DNS_Servers
                                If String.IsNullOrEmpty(dns) Then
                                    DefaultGateway = True
                                    Exit For
                                End If
                            Next dns
                        Else
                            DefaultGateway = True
                        End If


                        Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")
                        If objNewDNS IsNot Nothing Then
                            If DefaultGateway Then
                                objNewDNS("DNSServerSearchOrder") = Nothing
                            Else
                                objNewDNS("DNSServerSearchOrder") = DNS_Servers
                            End If

                            ' The object returned holds the method's out parameters, of which only
                            ' ReturnValue is read.
                            Dim objSetDNSServerSearchOrder As ManagementBaseObject = mo.InvokeMethod("SetDNSServerSearchOrder", objNewDNS, Nothing)

                            ' ReturnValue is converted with CUInt first, then cast to the enum; a
                            ' missing value makes the cast throw and the adapter is skipped.
                            Dim returnValue As SetDNSServerSearchOrderReturnValues = CType(CUInt(objSetDNSServerSearchOrder("ReturnValue")), SetDNSServerSearchOrderReturnValues)

                            Debug.WriteLine("returnValue: " & returnValue.ToString())
                            ' Returning here ends the search, so when several adapters share the
                            ' description only the first in collection order is changed.
                            Return returnValue
                        End If

                    End If

                Catch ex As Exception
                    'Ignore the error, and skip to next
                End Try
            Next mo
        Catch ex As Exception

        End Try
        ' Reached when no adapter matched, every candidate threw, or the query itself failed.
        Return SetDNSServerSearchOrderReturnValues.Unknown_failure
    End Function

    Public Shared Sub SetDnsServers(ByVal DNS_Servers As Collections.ObjectModel.Collection(Of String), ByVal RenewAdapters As Boolean)
        ' The collection is copied to an array and the array overload does the work.
        SetDnsServers(DNS_Servers.ToArray(), RenewAdapters)
    End Sub

    ''' <summary>
    ''' Applies the same rules as SetDnsServer to every IP- and DHCP-enabled adapter instead of one
    ''' matched adapter. It returns nothing, and a failure on one adapter is swallowed without
    ''' stopping the others.
    ''' </summary>
    Public Shared Sub SetDnsServers(ByVal DNS_Servers As String(), ByVal RenewAdapters As Boolean)
        Try
            Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

            ' get wmi information from all network adapters
            For Each mo As ManagementObject In moNAC
                Try
                    Dim AdapterName As String = ""
                    If mo("Caption") IsNot Nothing Then
                        AdapterName = DirectCast(mo("Caption"), String)
                    End If

                    Dim IPEnabled As Boolean = CBool(mo("IPEnabled"))
                    If IPEnabled Then


                        Dim DHCPEnabled As Boolean = CBool(mo("DHCPEnabled"))
                        If Not DHCPEnabled Then
                            Continue For
                        End If

                        ' Same rule as in SetDnsServer: a Nothing array or any empty entry sends
                        ' Nothing instead of the list.
                        Dim DefaultGateway As Boolean = False

                        If DNS_Servers IsNot Nothing Then
                            For Each dns As String In DNS_Servers
                                If String.IsNullOrEmpty(dns) Then
                                    DefaultGateway = True
                                    Exit For
                                End If
                            Next dns
                        Else
                            DefaultGateway = True
                        End If


                        Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")
                        If objNewDNS IsNot Nothing Then
                            If DefaultGateway Then
                                objNewDNS("DNSServerSearchOrder") = Nothing
                            Else
                                objNewDNS("DNSServerSearchOrder") = DNS_Servers
                            End If

                            Dim objSetDNSServerSearchOrder As ManagementBaseObject = mo.InvokeMethod("SetDNSServerSearchOrder", objNewDNS, Nothing)

                            Dim returnValue As SetDNSServerSearchOrderReturnValues = CType(CUInt(objSetDNSServerSearchOrder("ReturnValue")), SetDNSServerSearchOrderReturnValues)


                            ' The code only reaches debug output; the loop goes on whatever it is.
                            Debug.WriteLine(returnValue)
                        End If

                    End If

                Catch ex As Exception
                    'Ignore the error, and skip to next
                End Try
            Next mo
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the report overload below and returns its HTML text. DHCPEnabledFALSEolanvarmi comes
    ''' back True when an adapter was reported in red.
    ''' </summary>
    Public Shared Function SetDnsServers(ByVal servers As Collections.ObjectModel.Collection(Of String), ByRef DHCPEnabledFALSEolanvarmi As Boolean, ByVal RenewAdapters As Boolean) As String
        ' A new DNSreport per call keeps separate calls from sharing report text or the flag.
        Dim Report As New DNSreport
        SetDnsServers(servers, Report, RenewAdapters)
        ' The ByRef argument gets the flag raised inside the report overload.
        DHCPEnabledFALSEolanvarmi = Report.DHCPEnabledFALSEolanvarmi
        Return Report.TempReport.ToString()
    End Function

    ''' <summary>
    ''' Sets the DNS servers on each IP enabled adapter and builds an HTML report
    ''' of the resulting DNS settings.
    ''' </summary>
    ''' <param name="servers">dns server addresses or host names.</param>
    Private Shared Sub SetDnsServers(ByVal servers As Collections.ObjectModel.Collection(Of String), ByRef Report As DNSreport, ByVal RenewAdapters As Boolean)
        ' A failing statement is skipped rather than raised, so the loop keeps going and an
        ' adapter still gets a report entry from whatever values were read.
        On Error Resume Next

        ' Names are resolved once before the loop; entries that cannot be resolved are dropped, so
        ' the expected list can be shorter than servers or empty.
        Dim expecteddns As List(Of String) = GetIPAddressList(servers)

        Dim Report2kullanici As New StringBuilder
        Dim DHCPEnabledFALSEolanvarmi As Boolean = False
        ' Four non-breaking spaces serve as an indent in the HTML report.
        Dim RaporIcindekiTab As String = "&nbsp;&nbsp;&nbsp;&nbsp;"

        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC

            ' Adapters that yield no parameter object for SetDNSServerSearchOrder are left out of
            ' the report entirely.
            Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")

            If objNewDNS Is Nothing Then
                Continue For
            End If

            Dim IPEnabled As Boolean = CBool(mo("ipEnabled"))
            If Not IPEnabled Then
                Continue For
            End If

            Dim strCaption As String = ""
            Dim strDescription As String = ""

            'strCaption = AdapterName sample:  [00000004] 
            'strDescription = AdapterDescription sample:  Virtual Machine Adapter


            If mo("Caption") IsNot Nothing Then
                strCaption = DirectCast(mo("Caption"), String)
            End If
            If mo("Description") IsNot Nothing Then
                strDescription = DirectCast(mo("Description"), String)
            End If

            ' DHCPEnabled stays False when the property is missing.
            Dim DHCPEnabled As Boolean
            If mo("DHCPEnabled") IsNot Nothing Then
                DHCPEnabled = DirectCast(mo("DHCPEnabled"), Boolean)
            End If
            If String.IsNullOrEmpty(strDescription) Then
                ' The length test comes first here, so a short caption leaves the description
                ' empty instead of raising an error.
                If (Not String.IsNullOrEmpty(strCaption)) AndAlso strCaption.Length > 11 Then
                    strDescription = strCaption.Substring(11) 'Örnek: "[00000004] VMware Accelerated AMD PCNet Adapter", ilk 11 hane
                End If
            End If
            Dim ConnectionID = ""
            ' The connection ID shown in bold comes from Network.GetNetworkAdapterInfo_ByCaption;
            ' when it returns Nothing the bold line is left out.
            Dim NetworkAdapter As Network.NetworkAdaptersRapidInfo = Network.GetNetworkAdapterInfo_ByCaption(strCaption, RenewAdapters)
            If NetworkAdapter IsNot Nothing Then
                ConnectionID = NetworkAdapter.NetConnectionID
            End If
            Dim ChangeAdapter As Boolean = True

            ' The adapter is left alone only when DHCP is off and both servers(0) and servers(1)
            ' are empty; a Nothing entry equals "" in VB. With servers {"", ""} a static adapter
            ' is only reported, while a DHCP adapter still gets the empty list.
            If DHCPEnabled = False And servers(0) = "" And servers(1) = "" Then
                ChangeAdapter = False
            End If
            ' An adapter kept unchanged is listed with the red mark and its current servers, and
            ' raises the flag.
            If Not ChangeAdapter Then


                Dim adapterDnsServers As String() = DirectCast(mo.Properties("DnsServerSearchOrder").Value, String())

                DHCPEnabledFALSEolanvarmi = True
                Report2kullanici.Append("<b><font color=""#FF0000"">*</font></b> ")
                If Not String.IsNullOrEmpty(ConnectionID) Then
                    Report2kullanici.Append(String.Format("<b>{0}</b>", ConnectionID)).Append("<br/>" & RaporIcindekiTab & RaporIcindekiTab)
                End If
                ' Each entry: bold connection ID when known, then the description and, on an
                ' indented line, the servers from GetDNSStrings and the DHCP state, then a blank
                ' line.
                Report2kullanici.Append(strDescription).Append("<br/>").Append(RaporIcindekiTab & RaporIcindekiTab).Append(GetDNSStrings(adapterDnsServers)).Append("  , DHCPEnabled: " & DHCPEnabled.ToString()).Append("<br/>").Append("<br/>")
                Continue For

            End If

            ' The resolved addresses are written, not the raw names given in servers.
            objNewDNS("DNSServerSearchOrder") = expecteddns.ToArray
            ' The return code is not read; success is judged below by reading the adapter back.
            mo.InvokeMethod("SetDNSServerSearchOrder", objNewDNS, Nothing)


            ' Pending window messages are processed, then the thread waits 200 ms before the
            ' adapter is read again.
            System.Windows.Forms.Application.DoEvents()
            
            System.Threading.Thread.Sleep(200)


            ' This adapter is read again, so the list below and the report show its DNS servers as
            ' they are after the change.
            mo.Get()
            ' A Nothing search order is treated as an empty array, so Intersect below finds no
            ' match.
            Dim actual_dnslist As String() = If(DirectCast(mo("DNSServerSearchOrder"), String()), New String() {})


            ' Intersect yields each address found in both lists once, ignoring order and any extra
            ' servers on the adapter.
            Dim common As IEnumerable(Of String) = expecteddns.Intersect(actual_dnslist)
            Dim commonset As Integer = common.Count

            ' Intersect gives each address once, so a repeated address is counted once here too.
            If commonset <> expecteddns.Distinct().Count Then
                ' After the re-read this shows the servers as they now are, not the ones before
                ' the change.
                Dim adapterDnsServers As String() = DirectCast(mo.Properties("DnsServerSearchOrder").Value, String())

                ' Red mark and flag when at least one expected address is missing after the
                ' change.
                DHCPEnabledFALSEolanvarmi = True
                Report2kullanici.Append("<b><font color=""#FF0000"">*</font></b> ")
                If Not String.IsNullOrEmpty(ConnectionID) Then
                    Report2kullanici.Append(String.Format("<b>{0}</b>", ConnectionID)).Append("<br/>" & RaporIcindekiTab & RaporIcindekiTab)
                End If
                Report2kullanici.Append(strDescription).Append("<br/>").Append(RaporIcindekiTab & RaporIcindekiTab).Append(GetDNSStrings(adapterDnsServers)).Append("  , DHCPEnabled: " & DHCPEnabled.ToString()).Append("<br/>").Append("<br/>")
            Else

                Dim adapterDnsServers As String() = DirectCast(mo.Properties("DnsServerSearchOrder").Value, String())

                ' Three green asterisks mark an adapter whose read-back list holds every expected
                ' address.
                Report2kullanici.Append("<b><font color=""#008000"">***</font></b> ")
                If Not String.IsNullOrEmpty(ConnectionID) Then
                    Report2kullanici.Append(String.Format("<b>{0}</b>", ConnectionID)).Append("<br/>" & RaporIcindekiTab & RaporIcindekiTab)
                End If
                Report2kullanici.Append(strDescription).Append("<br/>").Append(RaporIcindekiTab & RaporIcindekiTab).Append(GetDNSStrings(adapterDnsServers)).Append("  , DHCPEnabled: " & DHCPEnabled.ToString()).Append("<br/>").Append("<br/>")

            End If
        Next mo

        ' The flag and report are handed back only here, after every adapter has been visited.
        Report.DHCPEnabledFALSEolanvarmi = DHCPEnabledFALSEolanvarmi
        Report.TempReport = Report2kullanici
    End Sub


    Private Shared Function GetDNSStrings(ByVal dnsler As String()) As String
        If dnsler Is Nothing Then
            Return "DNS: '-.-.-.-','-.-.-.-'"
        End If
        Dim f = "DNS: "
        For i = 0 To dnsler.Length - 1
            ' The separator depends only on position, so skipping a Nothing last entry leaves the
            ' ", " added after the entry before it.
            If dnsler(i) Is Nothing Then Continue For

            If dnsler(i) = "0.0.0.0" Then
                f &= "'-.-.-.-'"
            Else
                f &= String.Format("'{0}'", dnsler(i))
            End If


            If i < dnsler.Length - 1 Then
                f &= ", "
            End If
        Next

        Return f
    End Function


    ''' <summary>
    ''' Joins the DNS lists of every cached IP-enabled adapter in collection order, keeping
    ''' duplicates; adapters with no list add nothing, and a read that fails is skipped.
    ''' </summary>
    Public Shared Function GetDnsServersIPV4(ByVal RenewAdapters As Boolean) As List(Of String)
        On Error Resume Next

        Dim dnslist As New List(Of String)

        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC

            ' Same filter as the report path: adapters that yield no SetDNSServerSearchOrder
            ' parameters are skipped.
            Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")
            If objNewDNS Is Nothing Then
                Continue For
            End If

            Dim dns_list As String() = DirectCast(mo.Properties("DnsServerSearchOrder").Value, String())
            If dns_list Is Nothing Then

                Continue For

            End If

            For i = 0 To dns_list.Length - 1
                System.Diagnostics.Debug.WriteLine(dns_list(i))
            Next i
            dnslist.AddRange(dns_list)


        Next mo

        Return dnslist
    End Function


    ''' <summary>
    ''' Returns the list of the first adapter whose caption equals Adapter.Caption, Nothing when
    ''' that adapter has no list, and an empty list when no caption matched, so callers can tell the
    ''' last two apart.
    ''' </summary>
    Public Shared Function GetDnsServersIPV4(ByVal Adapter As Network.NetworkAdaptersRapidInfo, ByVal RenewAdapters As Boolean) As List(Of String)
        On Error Resume Next

        Dim dnslist As New List(Of String)

        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC

            Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")
            If objNewDNS Is Nothing Then
                Continue For
            End If

            Dim strCaption As String = ""
            If mo("Caption") IsNot Nothing Then
                strCaption = DirectCast(mo("Caption"), String)
            End If

            If strCaption = Adapter.Caption Then


                Dim dns_list As String() = DirectCast(mo.Properties("DnsServerSearchOrder").Value, String())
                If dns_list Is Nothing Then

                    Return Nothing

                End If

                dnslist.AddRange(dns_list)
                Return dnslist
            End If
        Next mo

        Return dnslist
    End Function

    ''' <summary>
    ''' Same lookup as the overload above, matched against a caption string instead of
    ''' Adapter.Caption.
    ''' </summary>
    Public Shared Function GetDnsServersIPV4(ByVal AdapterCaption As String, ByVal RenewAdapters As Boolean) As List(Of String)
        On Error Resume Next

        Dim dnslist As New List(Of String)

        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC

            Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")
            If objNewDNS Is Nothing Then
                Continue For
            End If

            Dim strCaption As String = ""
            If mo("Caption") IsNot Nothing Then
                strCaption = DirectCast(mo("Caption"), String)
            End If

            If strCaption = AdapterCaption Then


                Dim dns_list As String() = DirectCast(mo.Properties("DnsServerSearchOrder").Value, String())
                If dns_list Is Nothing Then

                    Return Nothing

                End If

                dnslist.AddRange(dns_list)
                Return dnslist
            End If
        Next mo

        Return dnslist
    End Function

    Private Shared Function GetIPAddressList(ByVal servers As Collections.ObjectModel.Collection(Of String)) As List(Of String)
        Dim ipAddressList = New List(Of String)
        For Each item As String In servers
            If String.IsNullOrEmpty(item) Then
                Continue For
            End If

            Try
                Dim addresses() As IPAddress = Dns.GetHostAddresses(item)
                Array.ForEach(addresses, New Action(Of IPAddress)(Sub(ip) ipAddressList.Add(ip.ToString())))
            Catch ex As Exception
            End Try
        Next
        Return ipAddressList
    End Function


    ''' <summary>
    ''' Turns DHCP on for every IP-enabled adapter whose caption equals AdapterCaption
    ''' (case-sensitive) and sends Nothing as its DNS search order; it does not stop at the first
    ''' match, and return codes are not read.
    ''' </summary>
    Public Shared Sub SetDHCP(ByVal AdapterCaption As String, ByVal RenewAdapters As Boolean)
        On Error Resume Next
        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC
            Dim IPEnabled As Boolean = CBool(mo("IPEnabled"))
            If Not IPEnabled Then
                Continue For
            End If

            Dim AdapterName As String = ""
            If mo("Caption") IsNot Nothing Then
                AdapterName = DirectCast(mo("Caption"), String)
            End If
            If String.IsNullOrEmpty(AdapterName) Then
                Continue For
            End If

            If AdapterName.Equals(AdapterCaption) Then
                Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")
                objNewDNS("DNSServerSearchOrder") = Nothing
                ' EnableDHCP takes no input parameters, so Nothing is passed; the DNS call follows
                ' it.
                mo.InvokeMethod("EnableDHCP", Nothing, Nothing)

                mo.InvokeMethod("SetDNSServerSearchOrder", objNewDNS, Nothing)
            End If
        Next mo
    End Sub


    ''' <summary>
    ''' Gives the first IP-enabled adapter with this caption a static address, gateway and DNS
    ''' servers, in the order EnableStatic, SetGateways, SetDNSServerSearchOrder. Return codes are
    ''' not read, and a failing step does not stop the later ones.
    ''' </summary>
    Public Shared Sub SetIP(ByVal AdapterCaption As String, ByVal IpAddresses As String, ByVal SubnetMask As String, ByVal Gateway As String, ByVal DNS1 As String, ByVal DNS2 As String, ByVal RenewAdapters As Boolean)
        On Error Resume Next
        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC
            Dim IPEnabled As Boolean = CBool(mo("IPEnabled"))
            If Not IPEnabled Then
                Continue For
            End If

            Dim AdapterName As String = ""
            If mo("Caption") IsNot Nothing Then
                AdapterName = DirectCast(mo("Caption"), String)
            End If
            If String.IsNullOrEmpty(AdapterName) Then
                Continue For
            End If


            If AdapterName.Equals(AdapterCaption) Then

                Dim objNewIP As ManagementBaseObject = mo.GetMethodParameters("EnableStatic")
                Dim objGatewayParam As ManagementBaseObject = mo.GetMethodParameters("SetGateways")
                Dim objNewDNS As ManagementBaseObject = mo.GetMethodParameters("SetDNSServerSearchOrder")

                ' One gateway is paired with one cost metric of 1.
                objGatewayParam("DefaultIPGateway") = New String() {Gateway}
                objGatewayParam("GatewayCostMetric") = New Integer() {1}
                objNewIP("IPAddress") = IpAddresses.Split(","c)
                objNewIP("SubnetMask") = New String() {SubnetMask}
                ' Both DNS1 and DNS2 are always sent, in that order, even when empty.
                objNewDNS("DNSServerSearchOrder") = New String() {DNS1, DNS2}
                mo.InvokeMethod("EnableStatic", objNewIP, Nothing)
                mo.InvokeMethod("SetGateways", objGatewayParam, Nothing)
                mo.InvokeMethod("SetDNSServerSearchOrder", objNewDNS, Nothing)
                Exit For
            End If
        Next mo
    End Sub


    ''' <summary>
    ''' Fills the four ByRef arrays from the first IP-enabled adapter whose caption equals
    ''' AdapterCaption (case-sensitive). They are reset to Nothing first, so with no match all four
    ''' come back Nothing.
    ''' </summary>
    Public Shared Sub GetIP(ByVal AdapterCaption As String, ByRef ipAdresses As String(), ByRef subnets As String(), ByRef gateways As String(), ByRef dnses As String(), ByVal RenewAdapters As Boolean)
        On Error Resume Next
        ipAdresses = Nothing
        subnets = Nothing
        gateways = Nothing
        dnses = Nothing
        Dim moNAC As ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)

        ' get wmi information from all network adapters
        For Each mo As ManagementObject In moNAC
            Dim IPEnabled As Boolean = CBool(mo("ipEnabled"))
            If Not IPEnabled Then
                Continue For
            End If

            Dim AdapterName As String = ""
            If mo("Caption") IsNot Nothing Then
                AdapterName = DirectCast(mo("Caption"), String)
            End If
            If String.IsNullOrEmpty(AdapterName) Then
                Continue For
            End If

            If AdapterName.Equals(AdapterCaption) Then
                ' Each array is taken as WMI returns it, and a property with no value leaves
                ' Nothing in its argument.
                ipAdresses = DirectCast(mo("IPAddress"), String())
                subnets = DirectCast(mo("IPSubnet"), String())
                gateways = DirectCast(mo("DefaultIPGateway"), String())
                dnses = DirectCast(mo("DNSServerSearchOrder"), String())

                Exit For
            End If
        Next mo
    End Sub

End Class
End Namespace
