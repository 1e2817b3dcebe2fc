Imports System.Management
Imports System.Text

Namespace WMI

    ''' <summary>
    ''' All members are Shared. The two cached collections below are used by every caller in the
    ''' process, and a renew by one caller replaces them for all.
    ''' </summary>
    Public Class Network

        'Public needed Classes
        Public Class NetworkAdaptersRapidInfo
            ''' <summary>
            ''' Light record holding the fields used to identify an adapter by caption, description
            ''' or connection name.
            ''' </summary>
            Public Caption As String    'String value of the adapter - necessary to get the description
            ''' <summary>
            ''' Like the other public fields of this record, it is filled only by
            ''' GetNetworkAdaptersNetConnectionIDs, and only when WMI reports a value. A null
            ''' property leaves it Nothing, which VB's = operator treats as equal to "" when the
            ''' lookup functions compare against it.
            ''' </summary>
            Public DeviceID As String
            ''' <summary>
            ''' This is the key that GetNetworkAdapterInfo_ByNetConnectionID compares against. It
            ''' comes from the same cached query as the other fields, so a connection renamed after
            ''' that query still shows its old name until some caller renews the cache.
            ''' </summary>
            Public NetConnectionID As String
            ''' <summary>
            ''' It is copied as WMI reports it. In this class only the debug dump reads it back, and
            ''' no lookup compares against it.
            ''' </summary>
            Public PNPDeviceID As String
            ''' <summary>
            ''' Backing store for Description. It stays Nothing until the setter runs, and the
            ''' getter treats Nothing and "" alike.
            ''' </summary>
            Private Description_ As String
            ''' <summary>
            ''' GetNetworkAdapterInfo_ByDescription reads this property, so whatever the getter
            ''' derives here is exactly what a description search matches against.
            ''' </summary>
            Public Property Description() As String
                Get
                    ' An empty Description_ counts as unset, so assigning "" brings back the value
                    ' derived from Caption.
                    If String.IsNullOrEmpty(Description_) Then
                        ' Reached when no non-empty Description was stored. Caption is checked
                        ' first because calling Substring on Nothing would raise an error.
                        ' Substring(11) also needs Caption to hold at least 11 characters, and a
                        ' Caption of exactly 11 characters yields "".
                        If Not String.IsNullOrEmpty(Caption) Then
                            ' Falls back to Caption with its first 11 characters cut off, so a
                            ' record without a Description still yields a name. A 30-character
                            ' Caption gives its last 19 characters. This runs on every read, so
                            ' the getter never returns Nothing.
                            Return Caption.Substring(11)
                        Else
                            ' Both sources are empty here. The result is "" rather than Nothing,
                            ' so callers can use string methods on it without a null check.
                            Return ""
                        End If
                    Else
                        ' A stored non-empty Description takes precedence over the value derived
                        ' from Caption, so a record filled from WMI returns WMI's Description word
                        ' for word.
                        Return Description_
                    End If
                End Get
                Set(ByVal value As String)
                    ' The value is stored with no trimming or validation. A value made only of
                    ' spaces counts as set and is returned as is, because IsNullOrEmpty does not
                    ' treat whitespace as empty.
                    Description_ = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Mirrors Win32_NetworkAdapter property for property. Value-type fields read 0 or False
        ''' when WMI reported null, and this cannot be told apart from a real zero.
        ''' </summary>
        Public Class Win32_NetworkAdapterInfo
            ''' <summary>
            ''' Text fields in this record stay Nothing when their property is null.
            ''' FillNetworkAdapterInfo is the only code here that writes to this class.
            ''' </summary>
            Public AdapterType As String
            ''' <summary>
            ''' Field types follow the WMI property types, uint16 in this case. The CUShort, CUInt
            ''' and CULng conversions in FillNetworkAdapterInfo therefore unbox values without
            ''' narrowing them.
            ''' </summary>
            Public AdapterTypeID As UInt16
            Public AutoSense As Boolean
            Public Availability As UInt16
            Public ConfigManagerErrorCode As UInt32
            Public ConfigManagerUserConfig As Boolean
            Public CreationClassName As String
            Public Caption As String
            Public Description As String
            Public DeviceID As String
            Public ErrorCleared As Boolean
            Public ErrorDescription As String
            Public GUID As String
            Public Index As UInt32
            ''' <summary>
            ''' Date-valued properties such as InstallDate and TimeOfLastReset are kept as the raw
            ''' WMI date-time string and are not parsed into DateTime.
            ''' </summary>
            Public InstallDate As String
            Public Installed As Boolean
            Public InterfaceIndex As UInt32
            Public LastErrorCode As UInt32
            Public MACAddress As String
            Public Manufacturer As String
            Public MaxNumberControlled As UInt32
            ''' <summary>
            ''' MaxSpeed and Speed are UInt64 to match WMI's uint64, so link speeds given in bits
            ''' per second fit without overflow. For example, a gigabit link holds 1000000000.
            ''' </summary>
            Public MaxSpeed As UInt64
            Public Name As String
            Public NetConnectionID As String
            ''' <summary>
            ''' Holds the numeric status code exactly as WMI reports it. No mapping to text happens
            ''' here, so a 0 can mean either a reported code or a null property.
            ''' </summary>
            Public NetConnectionStatus As UInt16
            Public NetEnabled As Boolean
            ''' <summary>
            ''' Array fields stay Nothing when WMI reports null, so callers must check them for
            ''' Nothing before iterating.
            ''' </summary>
            Public NetworkAddresses() As String
            Public PermanentAddress As String
            Public PhysicalAdapter As Boolean
            Public PNPDeviceID As String
            Public PowerManagementCapabilities() As UInt16
            Public PowerManagementSupported As Boolean
            Public ProductName As String
            Public ServiceName As String
            Public Speed As UInt64
            Public Status As String
            Public StatusInfo As UInt16
            Public SystemCreationClassName As String
            Public SystemName As String
            Public TimeOfLastReset As String
        End Class

        ''' <summary>
        ''' Mirrors Win32_NetworkAdapterConfiguration. Value-type fields read 0 or False when WMI
        ''' reported null, and array fields stay Nothing.
        ''' </summary>
        Public Class Win32_NetworkAdapterConfigurationInfo
            ''' <summary>
            ''' Flags are plain Boolean, so False covers both a reported False and a property WMI
            ''' left null. The two cases cannot be told apart after filling.
            ''' </summary>
            Public ArpAlwaysSourceRoute As Boolean
            Public ArpUseEtherSNAP As Boolean
            Public DeadGWDetectEnabled As Boolean
            Public DHCPEnabled As Boolean
            Public DNSEnabledForWINSResolution As Boolean
            Public DomainDNSRegistrationEnabled As Boolean
            Public FullDNSRegistrationEnabled As Boolean
            Public IPEnabled As Boolean
            Public IPFilterSecurityEnabled As Boolean
            Public IPPortSecurityEnabled As Boolean
            Public IPUseZeroBroadcast As Boolean
            Public IPXEnabled As Boolean
            Public PMTUBHDetectEnabled As Boolean
            Public PMTUDiscoveryEnabled As Boolean
            Public TcpUseRFC1122UrgentPointer As Boolean
            Public WINSEnableLMHostsLookup As Boolean
            ''' <summary>
            ''' Byte fields match WMI's uint8 properties and are filled with CByte. Their range is
            ''' therefore 0 to 255, the same as the source.
            ''' </summary>
            Public DefaultTOS As Byte
            Public DefaultTTL As Byte
            Public IGMPLevel As Byte
            ''' <summary>
            ''' GatewayCostMetric is a UInt16 array, unlike the String arrays that hold addresses.
            ''' In WMI its entries line up by position with DefaultIPGateway.
            ''' </summary>
            Public GatewayCostMetric() As UInt16
            Public TcpWindowSize As UInt16
            Public ForwardBufferMemory As UInt32
            Public Index As UInt32
            Public InterfaceIndex As UInt32
            Public IPConnectionMetric As UInt32
            ''' <summary>
            ''' IPXFrameType is a UInt32 array, so the dump loop in
            ''' FillNetworkAdapterConfigurationInfo walks it with a UInt32 loop variable.
            ''' </summary>
            Public IPXFrameType() As UInt32
            Public IPXMediaType As UInt32
            Public MTU As UInt32
            Public NumForwardPackets As UInt32
            Public KeepAliveInterval As UInt32
            Public KeepAliveTime As UInt32
            Public TcpipNetbiosOptions As UInt32
            Public TcpMaxConnectRetransmissions As UInt32
            Public TcpMaxDataRetransmissions As UInt32
            Public TcpNumConnections As UInt32
            ''' <summary>
            ''' The String arrays keep WMI's element order and stay Nothing when the property is
            ''' null. An empty array and a null property are therefore distinct states.
            ''' </summary>
            Public DefaultIPGateway() As String
            ''' <summary>
            ''' IPAddress can hold both IPv4 and IPv6 entries for one adapter. IPSubnet entries
            ''' correspond to them by position.
            ''' </summary>
            Public IPAddress() As String
            Public IPSecPermitIPProtocols() As String
            Public IPSecPermitTCPPorts() As String
            Public IPSecPermitUDPPorts() As String
            Public DNSDomainSuffixSearchOrder() As String
            Public DNSServerSearchOrder() As String
            Public IPSubnet() As String
            Public IPXNetworkNumber() As String
            Public Caption As String
            Public Description As String
            Public DatabasePath As String
            Public DHCPServer As String
            Public DNSDomain As String
            Public DNSHostName As String
            Public IPXAddress As String
            Public IPXVirtualNetNumber As String
            Public MACAddress As String
            Public ServiceName As String
            Public SettingID As String
            Public WINSHostLookupFile As String
            Public WINSPrimaryServer As String
            Public WINSScopeID As String
            Public WINSSecondaryServer As String
            Public DHCPLeaseExpires As String
            Public DHCPLeaseObtained As String
        End Class

        ''' <summary>
        ''' Nothing until the first query. After that it holds the last query result until a renew
        ''' replaces it, or Nothing where the renew's query failed.
        ''' </summary>
        Private Shared Win32_NetworkAdapter As System.Management.ManagementObjectCollection = Nothing
        ''' <summary>
        ''' Second shared cache, filled by GetWin32_NetworkAdapterConfiguration. It has the same
        ''' lifecycle as the adapter cache above but is renewed independently of it.
        ''' </summary>
        Private Shared Win32_NetworkAdapterConfiguration As System.Management.ManagementObjectCollection = Nothing

        ''' <summary>
        ''' Returns the Caption of each IP-enabled configuration entry, in the order WMI enumerates
        ''' them.
        ''' </summary>
        Public Shared Function GetAllAdaptersCaptions() As System.Collections.ArrayList

            ' Any error skips to the next statement instead of propagating, so a failing query
            ' gives an empty or partial list rather than an exception.
            On Error Resume Next

            ' An ArrayList of Object. Its entries are the Caption values taken straight from each
            ' WMI object, not the local string copy used for the emptiness check.
            Dim AdaptersCaptions As New ArrayList
            ' Queried fresh on each call through ManagementClass rather than the cached
            ' collections, so this list is never stale and no renew is needed.
            Dim objManagementClass As New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
            ' GetInstances returns every instance of the class with no WHERE clause. The
            ' IP-enabled filter is therefore applied in the loop below rather than by WMI.
            Dim objManagementObjectCollection As System.Management.ManagementObjectCollection = objManagementClass.GetInstances()

            ' The list follows WMI's enumeration order, and no sorting takes place.
            For Each objManagementObject As System.Management.ManagementObject In objManagementObjectCollection
                ' Do not show adapter with IP disabled
                If CBool(objManagementObject("ipEnabled")) Then
                    ' Starts empty so that a null Caption is treated the same as an empty one.
                    Dim str_Caption As String = ""
                    If objManagementObject("Caption") IsNot Nothing Then str_Caption = CStr(objManagementObject("Caption"))
                    ' Empty or missing captions are dropped so that the list holds only names a
                    ' user can pick.
                    If Not (String.IsNullOrEmpty(str_Caption)) Then AdaptersCaptions.Add(objManagementObject("Caption"))
                End If
            Next
            ' Both WMI objects are disposed after the loop. Each caption has already been copied
            ' into the list by then, so the returned list does not depend on them.
            objManagementObjectCollection.Dispose()
            objManagementClass.Dispose()
            ' When no adapter qualifies, the caller receives an empty ArrayList rather than
            ' Nothing.
            Return AdaptersCaptions

        End Function

        ''' <summary>
        ''' Debug.WriteLine calls are compiled only when DEBUG is defined, so in a release build
        ''' this still runs the query but writes nothing.
        ''' </summary>
        Public Shared Sub GetNetworkAdaptersNetConnectionIDs_DebugTest(ByVal RenewAdapters As Boolean)

            ' Errors are skipped, so a failing query or a bad record does not stop the rest of the
            ' dump.
            On Error Resume Next

            ' The method name serves as the banner text that opens and closes the dump, so its
            ' output can be found among other Debug output.
            Dim MessageID As String = "GetNetworkAdaptersNetConnectionIDs_DebugTest"
            ' Passing True here renews the shared cache for every other caller as a side effect.
            Dim AllAdapters_NetConnection As List(Of NetworkAdaptersRapidInfo) = GetNetworkAdaptersNetConnectionIDs(RenewAdapters)

            ' A blank line and a dashed header come first. Each adapter then prints five labelled
            ' lines followed by a blank line.
            Debug.WriteLine("")
            Debug.WriteLine(String.Format("------{0}------", MessageID))
            Debug.WriteLine("")

            For Each adapter As NetworkAdaptersRapidInfo In AllAdapters_NetConnection
                With adapter
                    Debug.WriteLine("NetConnectionID:" & .NetConnectionID)
                    ' This goes through the Description getter. A record without a WMI Description
                    ' therefore prints its Caption minus the first 11 characters, for example the
                    ' last 19 characters of a 30-character Caption.
                    Debug.WriteLine("Description:" & .Description)
                    Debug.WriteLine("Caption:" & .Caption)
                    Debug.WriteLine("PNPDeviceID:" & .PNPDeviceID)
                    Debug.WriteLine("DeviceID:" & .DeviceID)
                    Debug.WriteLine("")
                End With
            Next

            Debug.WriteLine(String.Format("<<<<<<<<------{0}-------", MessageID))
            Debug.WriteLine("")

        End Sub


        ''' <summary>
        ''' Returns the shared adapter collection and runs the WMI query only when the cache is
        ''' empty or RenewAdapters is True. There is no error trap here, so a failing query raises
        ''' to the caller. Every caller shown sets On Error Resume Next.
        ''' </summary>
        Public Shared Function GetWin32_NetworkAdapter(ByVal RenewAdapters As Boolean) As System.Management.ManagementObjectCollection
            If RenewAdapters Then
                ' Renewing disposes the shared collection before querying again, so a collection
                ' returned by an earlier call must not be used once any caller passes True.
                If Win32_NetworkAdapter IsNot Nothing Then Win32_NetworkAdapter.Dispose()
                ' The field is cleared before the query. If the query throws, the field is left
                ' Nothing, and the next call queries again instead of returning a collection that
                ' was already disposed.
                Win32_NetworkAdapter = Nothing
            Else
                ' Without a renew the collection from the first query is reused, and adapters
                ' added or removed since then are not seen until some call passes True.
                If Not (Win32_NetworkAdapter Is Nothing) Then Return Win32_NetworkAdapter
            End If
            ' Reached only with an empty cache, because a call without renew that finds a cached
            ' collection has already returned above.
            If Win32_NetworkAdapter Is Nothing OrElse RenewAdapters Then
                ' Only adapters that have a NetConnectionID are listed, so every entry in this
                ' cache has a connection name to look up by.
                Dim objManagementObjectSearcher_Win32_NetworkAdapter As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter WHERE NetConnectionId != NULL")
                ' Get runs the query, and the collection it produces becomes the shared cache that
                ' every later call without renew receives.
                Win32_NetworkAdapter = objManagementObjectSearcher_Win32_NetworkAdapter.Get()
                ' Only the searcher is disposed here. The collection it produced stays alive in
                ' the shared field until a renew disposes it.
                objManagementObjectSearcher_Win32_NetworkAdapter.Dispose()
            End If
            ' Every caller receives the same object, so disposing it in one caller would break the
            ' others.
            Return Win32_NetworkAdapter
        End Function
        ''' <summary>
        ''' Builds one light record per cached adapter. Properties that WMI reports as null are left
        ''' Nothing.
        ''' </summary>
        Public Shared Function GetNetworkAdaptersNetConnectionIDs(ByVal RenewAdapters As Boolean) As List(Of NetworkAdaptersRapidInfo)

            ' Errors are skipped, so a record whose property read fails keeps that field Nothing
            ' and is still added to the list.
            On Error Resume Next

            ' Stays empty when no adapter matches the query or the query fails, because errors are
            ' swallowed.
            Dim TempReturn As New List(Of NetworkAdaptersRapidInfo)
            ' This call alone decides whether WMI is queried. The rest of the method works only on
            ' the collection it returns.
            Dim ManagementObjColl_Win32_NetworkAdapter As System.Management.ManagementObjectCollection = GetWin32_NetworkAdapter(RenewAdapters)
            ' Declared once but assigned a New instance for each adapter. Every list entry is
            ' therefore a separate object, and editing one does not touch another.
            Dim SingleAdapter As NetworkAdaptersRapidInfo
            ' Enumerates the cached collection again on each call. The data reflects the query
            ' that filled the cache, not the adapter's current state.
            For Each objManagementObject As System.Management.ManagementObject In ManagementObjColl_Win32_NetworkAdapter
                SingleAdapter = New NetworkAdaptersRapidInfo
                With SingleAdapter
                    ' Each property is checked against Nothing before CStr, so a null WMI value
                    ' leaves the field Nothing.
                    If objManagementObject("Caption") IsNot Nothing Then .Caption = CStr(objManagementObject("Caption"))
                    If objManagementObject("DeviceID") IsNot Nothing Then .DeviceID = CStr(objManagementObject("DeviceID"))
                    If objManagementObject("NetConnectionID") IsNot Nothing Then .NetConnectionID = CStr(objManagementObject("NetConnectionID"))
                    If objManagementObject("PNPDeviceID") IsNot Nothing Then .PNPDeviceID = CStr(objManagementObject("PNPDeviceID"))
                    ' Set last and only when WMI has a value. Otherwise the Description getter
                    ' falls back to Caption.
                    If objManagementObject("Description") IsNot Nothing Then .Description = CStr(objManagementObject("Description"))
                End With
                ' The record is added even when all its fields are Nothing, so the list holds one
                ' entry per enumerated adapter.
                TempReturn.Add(SingleAdapter)
            Next
            ' A new list is built on every call, so callers may change it without touching the
            ' cache. The records still reflect only the query that filled the cache.
            Return TempReturn

        End Function

        ''' <summary>
        ''' Linear search over all cached adapters. With RenewAdapters True, each lookup runs a
        ''' fresh query and disposes the previous collection.
        ''' </summary>
        Public Shared Function GetNetworkAdapterInfo_ByCaption(ByVal Caption As String, ByVal RenewAdapters As Boolean) As NetworkAdaptersRapidInfo

            On Error Resume Next

            ' The full record list is rebuilt from the cache on every lookup. One search therefore
            ' costs one pass to build the list and one pass to scan it.
            Dim AllAdapters_NetConnection As List(Of NetworkAdaptersRapidInfo) = GetNetworkAdaptersNetConnectionIDs(RenewAdapters)
            ' Whether the string comparison below is case-sensitive follows the project's Option
            ' Compare setting, as = on strings always does in VB.
            For Each item As NetworkAdaptersRapidInfo In AllAdapters_NetConnection
                With item
                    ' VB's = treats Nothing and "" as equal, so passing "" matches an adapter
                    ' whose Caption was never set. The first match in collection order is
                    ' returned, so when two adapters share a caption only the earlier one can be
                    ' reached.
                    If .Caption = Caption Then Return item
                End With
            Next
            ' Nothing means no adapter matched. Callers must check for it before use.
            Return Nothing

        End Function

        ''' <summary>
        ''' Searches the same rebuilt list as the caption lookup and returns the first record whose
        ''' Description matches, or Nothing when none does.
        ''' </summary>
        Public Shared Function GetNetworkAdapterInfo_ByDescription(ByVal Description As String, ByVal RenewAdapters As Boolean) As NetworkAdaptersRapidInfo

            On Error Resume Next

            Dim AllAdapters_NetConnection As List(Of NetworkAdaptersRapidInfo) = GetNetworkAdaptersNetConnectionIDs(RenewAdapters)
            For Each item As NetworkAdaptersRapidInfo In AllAdapters_NetConnection
                With item
                    ' .Description goes through the derived getter, so the search matches the
                    ' stored Description or, when that is empty, the Caption minus its first 11
                    ' characters.
                    If .Description = Description Then Return item
                End With
            Next
            ' Nothing is returned when no record matches, including when the list is empty because
            ' the query failed.
            Return Nothing

        End Function
        ''' <summary>
        ''' Finds an adapter by its connection name and returns the first match in collection order,
        ''' or Nothing when there is none. This key is set for every cached entry.
        ''' </summary>
        Public Shared Function GetNetworkAdapterInfo_ByNetConnectionID(ByVal NetConnectionID As String, ByVal RenewAdapters As Boolean) As NetworkAdaptersRapidInfo

            On Error Resume Next

            Dim AllAdapters_NetConnection As List(Of NetworkAdaptersRapidInfo) = GetNetworkAdaptersNetConnectionIDs(RenewAdapters)
            For Each item As NetworkAdaptersRapidInfo In AllAdapters_NetConnection
                With item
                    ' NetConnectionID is set for every entry because of the query filter, so this
                    ' lookup can match any adapter in the cache.
                    If .NetConnectionID = NetConnectionID Then Return item
                End With
            Next
            ' Nothing is returned when no cached connection has that name.
            Return Nothing

        End Function
        ''' <summary>
        ''' Returns one fully filled record per adapter in the shared cache.
        ''' </summary>
        Public Shared Function GetNetworkAdapterInfo(ByVal RenewAdapters As Boolean) As List(Of Win32_NetworkAdapterInfo)

            ' Errors from the cache query or from enumeration are skipped, so the caller gets an
            ' empty or shorter list instead of an exception.
            On Error Resume Next

            ' One builder is shared by all adapters, so the text for each adapter follows the
            ' previous one with no separator. The builder lives only for this call.
            Dim OutputResults As New StringBuilder
            Dim TempReturn As New List(Of Win32_NetworkAdapterInfo)
            ' Shares its cache with the lookup functions, so passing True here also refreshes what
            ' they see.
            Dim ManagementObjColl_Win32_NetworkAdapter As System.Management.ManagementObjectCollection = GetWin32_NetworkAdapter(RenewAdapters)
            For Each objManagementObject As System.Management.ManagementObject In ManagementObjColl_Win32_NetworkAdapter
                ' A new record is created for each adapter. FillNetworkAdapterInfo writes into it
                ' in place, and the filled object is then added to the list.
                Dim SingleAdapter As New Win32_NetworkAdapterInfo
                FillNetworkAdapterInfo(objManagementObject, SingleAdapter, OutputResults)
                TempReturn.Add(SingleAdapter)
            Next
            ' Records come out in the order the cached collection enumerates them.
            Return TempReturn

        End Function
        ''' <summary>
        ''' Copies each WMI property into the matching field and appends a "Name: value" line to sb.
        ''' A null property leaves the field at its default.
        ''' </summary>
        Private Shared Sub FillNetworkAdapterInfo(ByRef item As System.Management.ManagementObject, ByRef NetworkAdapterInfo As Win32_NetworkAdapterInfo, ByRef sb As StringBuilder)

            ' Each failing statement is skipped on its own, so one bad property leaves its field
            ' at the default while the rest are still filled.
            On Error Resume Next

            ' These are the label prefixes for the text lines. Each line is a label followed by a
            ' value; for example, a 100 Mbit/s adapter gives "Speed: 100000000".
            Const str_AdapterType As String = "AdapterType: "
            Const str_ErrorDescription As String = "ErrorDescription: "
            Const str_Caption As String = "Caption: "
            Const str_CreationClassName As String = "CreationClassName: "
            Const str_Description As String = "Description: "
            Const str_DeviceID As String = "DeviceID: "
            Const str_GUID As String = "GUID: "
            Const str_MACAddress As String = "MACAddress: "
            Const str_Manufacturer As String = "Manufacturer: "
            Const str_Name As String = "Name: "
            Const str_NetConnectionID As String = "NetConnectionID: "
            Const str_PNPDeviceID As String = "PNPDeviceID: "
            Const str_PermanentAddress As String = "PermanentAddress: "
            Const str_ProductName As String = "ProductName: "
            Const str_ServiceName As String = "ServiceName: "
            Const str_Status As String = "Status: "
            Const str_SystemCreationClassName As String = "SystemCreationClassName: "
            Const str_SystemName As String = "SystemName: "
            Const str_TimeOfLastReset As String = "TimeOfLastReset: "
            Const str_InstallDate As String = "InstallDate: "
            Const str_AutoSense As String = "AutoSense: "
            Const str_ConfigManagerUserConfig As String = "ConfigManagerUserConfig: "
            Const str_ErrorCleared As String = "ErrorCleared: "
            Const str_Installed As String = "Installed: "
            Const str_NetEnabled As String = "NetEnabled: "
            Const str_PhysicalAdapter As String = "PhysicalAdapter: "
            Const str_PowerManagementSupported As String = "PowerManagementSupported: "
            Const str_AdapterTypeID As String = "AdapterTypeID: "
            Const str_Availability As String = "Availability: "
            Const str_NetConnectionStatus As String = "NetConnectionStatus: "
            Const str_ConfigManagerErrorCode As String = "ConfigManagerErrorCode: "
            Const str_Index As String = "Index: "
            Const str_InterfaceIndex As String = "InterfaceIndex: "
            Const str_MaxNumberControlled As String = "MaxNumberControlled: "
            Const str_StatusInfo As String = "StatusInfo: "
            Const str_LastErrorCode As String = "LastErrorCode: "
            Const str_MaxSpeed As String = "MaxSpeed: "
            Const str_Speed As String = "Speed: "
            Const str_NetworkAddresses As String = "NetworkAddresses: "
            Const str_PowerManagementCapabilities As String = "PowerManagementCapabilities: "

            ' The ByRef record is never replaced, only its fields are set, so the caller's object
            ' holds the results after the call.
            With NetworkAdapterInfo

                'short (for readbility)
                Dim shtTemp1 As Short
                Dim shtTemp2 As Short

                ' Text properties are read first, each followed by its line. The text therefore
                ' lists them in this order, before the flags and the numbers.
                If item("AdapterType") IsNot Nothing Then .AdapterType = CStr(item("AdapterType"))
                ' String lines are appended only for values that are present, so a missing
                ' property leaves no line at all.
                If .AdapterType IsNot Nothing Then sb.AppendLine(str_AdapterType & .AdapterType)
                If item("ErrorDescription") IsNot Nothing Then .ErrorDescription = CStr(item("ErrorDescription"))
                If .ErrorDescription IsNot Nothing Then sb.AppendLine(str_ErrorDescription & .ErrorDescription)
                If item("Caption") IsNot Nothing Then .Caption = CStr(item("Caption"))
                If .Caption IsNot Nothing Then sb.AppendLine(str_Caption & .Caption)
                If item("CreationClassName") IsNot Nothing Then .CreationClassName = CStr(item("CreationClassName"))
                If .CreationClassName IsNot Nothing Then sb.AppendLine(str_CreationClassName & .CreationClassName)
                If item("Description") IsNot Nothing Then .Description = CStr(item("Description"))
                If .Description IsNot Nothing Then sb.AppendLine(str_Description & .Description)
                If item("DeviceID") IsNot Nothing Then .DeviceID = CStr(item("DeviceID"))
                If .DeviceID IsNot Nothing Then sb.AppendLine(str_DeviceID & .DeviceID)
                If item("GUID") IsNot Nothing Then .GUID = CStr(item("GUID"))
                If .GUID IsNot Nothing Then sb.AppendLine(str_GUID & .GUID)
                If item("MACAddress") IsNot Nothing Then .MACAddress = CStr(item("MACAddress"))
                If .MACAddress IsNot Nothing Then sb.AppendLine(str_MACAddress & .MACAddress)
                If item("Manufacturer") IsNot Nothing Then .Manufacturer = CStr(item("Manufacturer"))
                If .Manufacturer IsNot Nothing Then sb.AppendLine(str_Manufacturer & .Manufacturer)
                If item("Name") IsNot Nothing Then .Name = CStr(item("Name"))
                If .Name IsNot Nothing Then sb.AppendLine(str_Name & .Name)
                If item("NetConnectionID") IsNot Nothing Then .NetConnectionID = CStr(item("NetConnectionID"))
                If .NetConnectionID IsNot Nothing Then sb.AppendLine(str_NetConnectionID & .NetConnectionID)
                If item("PNPDeviceID") IsNot Nothing Then .PNPDeviceID = CStr(item("PNPDeviceID"))
                If .PNPDeviceID IsNot Nothing Then sb.AppendLine(str_PNPDeviceID & .PNPDeviceID)
                If item("PermanentAddress") IsNot Nothing Then .PermanentAddress = CStr(item("PermanentAddress"))
                If .PermanentAddress IsNot Nothing Then sb.AppendLine(str_PermanentAddress & .PermanentAddress)
                If item("ProductName") IsNot Nothing Then .ProductName = CStr(item("ProductName"))
                If .ProductName IsNot Nothing Then sb.AppendLine(str_ProductName & .ProductName)
                If item("ServiceName") IsNot Nothing Then .ServiceName = CStr(item("ServiceName"))
                If .ServiceName IsNot Nothing Then sb.AppendLine(str_ServiceName & .ServiceName)
                If item("Status") IsNot Nothing Then .Status = CStr(item("Status"))
                If .Status IsNot Nothing Then sb.AppendLine(str_Status & .Status)
                If item("SystemCreationClassName") IsNot Nothing Then .SystemCreationClassName = CStr(item("SystemCreationClassName"))
                If .SystemCreationClassName IsNot Nothing Then sb.AppendLine(str_SystemCreationClassName & .SystemCreationClassName)
                If item("SystemName") IsNot Nothing Then .SystemName = CStr(item("SystemName"))
                If .SystemName IsNot Nothing Then sb.AppendLine(str_SystemName & .SystemName)
                If item("TimeOfLastReset") IsNot Nothing Then .TimeOfLastReset = CStr(item("TimeOfLastReset"))
                If .TimeOfLastReset IsNot Nothing Then sb.AppendLine(str_TimeOfLastReset & .TimeOfLastReset)
                If item("InstallDate") IsNot Nothing Then .InstallDate = CStr(item("InstallDate"))
                If .InstallDate IsNot Nothing Then sb.AppendLine(str_InstallDate & .InstallDate)
                If item("GUID") IsNot Nothing Then .GUID = CStr(item("GUID"))
                If item("GUID") IsNot Nothing Then .GUID = CStr(item("GUID"))
                ' AutoSense starts the Boolean block. CBool converts the boxed WMI boolean
                ' directly.
                If item("AutoSense") IsNot Nothing Then .AutoSense = CBool(item("AutoSense"))
                ' Boolean and numeric lines are always appended. A missing property prints its
                ' default, so "False" or "0" in the text can mean either a reported value or an
                ' absent one.
                sb.AppendLine(str_AutoSense & .AutoSense.ToString)
                If item("ConfigManagerUserConfig") IsNot Nothing Then .ConfigManagerUserConfig = CBool(item("ConfigManagerUserConfig"))
                sb.AppendLine(str_ConfigManagerUserConfig & .ConfigManagerUserConfig.ToString)
                If item("ErrorCleared") IsNot Nothing Then .ErrorCleared = CBool(item("ErrorCleared"))
                sb.AppendLine(str_ErrorCleared & .ErrorCleared.ToString)
                If item("Installed") IsNot Nothing Then .Installed = CBool(item("Installed"))
                sb.AppendLine(str_Installed & .Installed.ToString)
                If item("NetEnabled") IsNot Nothing Then .NetEnabled = CBool(item("NetEnabled"))
                sb.AppendLine(str_NetEnabled & .NetEnabled.ToString)
                If item("PhysicalAdapter") IsNot Nothing Then .PhysicalAdapter = CBool(item("PhysicalAdapter"))
                sb.AppendLine(str_PhysicalAdapter & .PhysicalAdapter.ToString)
                If item("PowerManagementSupported") IsNot Nothing Then .PowerManagementSupported = CBool(item("PowerManagementSupported"))
                sb.AppendLine(str_PowerManagementSupported & .PowerManagementSupported.ToString)
                ' Numeric properties arrive boxed as their WMI types, for example uint16 as
                ' UInt16. CUShort and CUInt therefore convert them without loss.
                If item("AdapterTypeID") IsNot Nothing Then .AdapterTypeID = CUShort(item("AdapterTypeID"))
                sb.AppendLine(str_AdapterTypeID & .AdapterTypeID.ToString)
                If item("Availability") IsNot Nothing Then .Availability = CUShort(item("Availability"))
                sb.AppendLine(str_Availability & .Availability.ToString)
                If item("NetConnectionStatus") IsNot Nothing Then .NetConnectionStatus = CUShort(item("NetConnectionStatus"))
                sb.AppendLine(str_NetConnectionStatus & .NetConnectionStatus.ToString)
                If item("ConfigManagerErrorCode") IsNot Nothing Then .ConfigManagerErrorCode = CUInt(item("ConfigManagerErrorCode"))
                sb.AppendLine(str_ConfigManagerErrorCode & .ConfigManagerErrorCode.ToString)
                If item("Index") IsNot Nothing Then .Index = CUInt(item("Index"))
                sb.AppendLine(str_Index & .Index.ToString)
                If item("InterfaceIndex") IsNot Nothing Then .InterfaceIndex = CUInt(item("InterfaceIndex"))
                sb.AppendLine(str_InterfaceIndex & .InterfaceIndex.ToString)
                If item("MaxNumberControlled") IsNot Nothing Then .MaxNumberControlled = CUInt(item("MaxNumberControlled"))
                sb.AppendLine(str_MaxNumberControlled & .MaxNumberControlled.ToString)
                If item("StatusInfo") IsNot Nothing Then .StatusInfo = CUShort(item("StatusInfo"))
                sb.AppendLine(str_StatusInfo & .StatusInfo.ToString)
                If item("LastErrorCode") IsNot Nothing Then .LastErrorCode = CUInt(item("LastErrorCode"))
                sb.AppendLine(str_LastErrorCode & .LastErrorCode.ToString)
                ' MaxSpeed and Speed use CULng so that the full uint64 range is kept.
                If item("MaxSpeed") IsNot Nothing Then .MaxSpeed = CULng(item("MaxSpeed"))
                sb.AppendLine(str_MaxSpeed & .MaxSpeed.ToString)
                If item("Speed") IsNot Nothing Then .Speed = CULng(item("Speed"))
                sb.AppendLine(str_Speed & .Speed.ToString)
                ' WMI returns array properties as typed .NET arrays, so CType takes the array as
                ' is. A null property leaves the field Nothing.
                If item("NetworkAddresses") IsNot Nothing Then .NetworkAddresses = CType(item("NetworkAddresses"), String())
                If .NetworkAddresses IsNot Nothing Then
                    For Each shtTemp1 In .NetworkAddresses
                        sb.AppendLine(str_NetworkAddresses & shtTemp1.ToString)
                    Next
                Else
                    If .NetworkAddresses IsNot Nothing Then sb.AppendLine(str_NetworkAddresses & "Nothing")
                End If
                ' Each capability value is written on its own line with the same label, so three
                ' values give three lines that start with "PowerManagementCapabilities: ".
                If item("PowerManagementCapabilities") IsNot Nothing Then .PowerManagementCapabilities = CType(item("PowerManagementCapabilities"), UInt16())
                If .PowerManagementCapabilities IsNot Nothing Then
                    For Each shtTemp2 In .PowerManagementCapabilities
                        sb.AppendLine(str_PowerManagementCapabilities & shtTemp2.ToString)
                    Next
                Else
                    If .PowerManagementCapabilities IsNot Nothing Then sb.AppendLine(str_PowerManagementCapabilities & "Nothing")
                End If


            End With

        End Sub

        'Win32_NetworkAdapterConfiguration
        Public Shared Function GetWin32_NetworkAdapterConfiguration(ByVal RenewAdapters As Boolean) As System.Management.ManagementObjectCollection
            ' Same caching rules as GetWin32_NetworkAdapter. This cache is renewed on its own, so
            ' the two collections can reflect different moments.
            If RenewAdapters Then
                If Win32_NetworkAdapterConfiguration IsNot Nothing Then Win32_NetworkAdapterConfiguration.Dispose()
                Win32_NetworkAdapterConfiguration = Nothing
            Else
                If Not (Win32_NetworkAdapterConfiguration Is Nothing) Then Return Win32_NetworkAdapterConfiguration
            End If
            If Win32_NetworkAdapterConfiguration Is Nothing OrElse RenewAdapters Then
                ' Only configurations with IP enabled are returned, so IPEnabled is True in every
                ' record filled from this cache.
                Dim objManagementObjectSearcher_Win32_NetworkAdapterConfiguration As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = TRUE")
                ' Get stores the filtered result as the shared configuration cache, and every
                ' later call without renew returns that same collection.
                Win32_NetworkAdapterConfiguration = objManagementObjectSearcher_Win32_NetworkAdapterConfiguration.Get()
                objManagementObjectSearcher_Win32_NetworkAdapterConfiguration.Dispose()
            End If
            Return Win32_NetworkAdapterConfiguration
        End Function

        ''' <summary>
        ''' Returns one record per IP-enabled configuration in the cache, each filled by
        ''' FillNetworkAdapterConfigurationInfo. Errors are skipped, so a failed query yields an
        ''' empty list.
        ''' </summary>
        Public Shared Function GetNetworkAdapterConfigurationInfo(ByVal RenewAdapters As Boolean) As List(Of Win32_NetworkAdapterConfigurationInfo)

            On Error Resume Next

            Dim OutputResults As New StringBuilder
            Dim TempReturn As New List(Of Win32_NetworkAdapterConfigurationInfo)
            ' Shares its cache with other callers of GetWin32_NetworkAdapterConfiguration, so
            ' passing True refreshes it for them as well.
            Dim ManagementObjColl_Win32_NetworkAdapterConfiguration As System.Management.ManagementObjectCollection = GetWin32_NetworkAdapterConfiguration(RenewAdapters)
            For Each objManagementObject As System.Management.ManagementObject In ManagementObjColl_Win32_NetworkAdapterConfiguration
                ' A new record is created for each configuration and filled in place before it is
                ' added, so no two entries share an object.
                Dim SingleAdapter As New Win32_NetworkAdapterConfigurationInfo
                FillNetworkAdapterConfigurationInfo(objManagementObject, SingleAdapter, OutputResults)
                TempReturn.Add(SingleAdapter)
            Next
            Return TempReturn

        End Function
        ''' <summary>
        ''' Follows the same rules as FillNetworkAdapterInfo, for Win32_NetworkAdapterConfiguration.
        ''' Text properties add a line only when present, while flags and numbers always add one.
        ''' </summary>
        Private Shared Sub FillNetworkAdapterConfigurationInfo(ByRef item As System.Management.ManagementObject, ByRef NetworkAdapterConfigurationInfo_ As Win32_NetworkAdapterConfigurationInfo, ByRef sb As StringBuilder)

            On Error Resume Next

            ' Label prefixes in the same "Name: " form used by FillNetworkAdapterInfo, so the text
            ' from both fillers reads alike.
            Const str_Caption As String = "Caption: "
            Const str_DatabasePath As String = "DatabasePath: "
            Const str_Description As String = "Description: "
            Const str_DHCPServer As String = "DHCPServer: "
            Const str_DNSDomain As String = "DNSDomain: "
            Const str_DNSHostName As String = "DNSHostName: "
            Const str_IPXAddress As String = "IPXAddress: "
            Const str_IPXVirtualNetNumber As String = "IPXVirtualNetNumber: "
            Const str_MACAddress As String = "MACAddress: "
            Const str_ServiceName As String = "ServiceName: "
            Const str_SettingID As String = "SettingID: "
            Const str_WINSHostLookupFile As String = "WINSHostLookupFile: "
            Const str_WINSPrimaryServer As String = "WINSPrimaryServer: "
            Const str_WINSScopeID As String = "WINSScopeID: "
            Const str_WINSSecondaryServer As String = "WINSSecondaryServer: "
            Const str_DHCPLeaseExpires As String = "DHCPLeaseExpires: "
            Const str_DHCPLeaseObtained As String = "DHCPLeaseObtained: "
            Const str_ArpAlwaysSourceRoute As String = "ArpAlwaysSourceRoute: "
            Const str_ArpUseEtherSNAP As String = "ArpUseEtherSNAP: "
            Const str_DeadGWDetectEnabled As String = "DeadGWDetectEnabled: "
            Const str_DHCPEnabled As String = "DHCPEnabled: "
            Const str_DNSEnabledForWINSResolution As String = "DNSEnabledForWINSResolution: "
            Const str_DomainDNSRegistrationEnabled As String = "DomainDNSRegistrationEnabled: "
            Const str_FullDNSRegistrationEnabled As String = "FullDNSRegistrationEnabled: "
            Const str_IPEnabled As String = "IPEnabled: "
            Const str_IPFilterSecurityEnabled As String = "IPFilterSecurityEnabled: "
            Const str_IPPortSecurityEnabled As String = "IPPortSecurityEnabled: "
            Const str_IPUseZeroBroadcast As String = "IPUseZeroBroadcast: "
            Const str_IPXEnabled As String = "IPXEnabled: "
            Const str_PMTUBHDetectEnabled As String = "PMTUBHDetectEnabled: "
            Const str_PMTUDiscoveryEnabled As String = "PMTUDiscoveryEnabled: "
            Const str_TcpUseRFC1122UrgentPointer As String = "TcpUseRFC1122UrgentPointer: "
            Const str_WINSEnableLMHostsLookup As String = "WINSEnableLMHostsLookup: "
            Const str_DefaultTOS As String = "DefaultTOS: "
            Const str_IGMPLevel As String = "IGMPLevel: "
            Const str_DefaultTTL As String = "DefaultTTL: "
            Const str_GatewayCostMetric As String = "GatewayCostMetric: "
            Const str_TcpWindowSize As String = "TcpWindowSize: "
            Const str_ForwardBufferMemory As String = "ForwardBufferMemory: "
            Const str_Index As String = "Index: "
            Const str_InterfaceIndex As String = "InterfaceIndex: "
            Const str_IPConnectionMetric As String = "IPConnectionMetric: "
            Const str_IPXFrameType As String = "IPXFrameType: "
            Const str_IPXMediaType As String = "IPXMediaType: "
            Const str_MTU As String = "MTU: "
            Const str_NumForwardPackets As String = "NumForwardPackets: "
            Const str_KeepAliveInterval As String = "KeepAliveInterval: "
            Const str_KeepAliveTime As String = "KeepAliveTime: "
            Const str_TcpipNetbiosOptions As String = "TcpipNetbiosOptions: "
            Const str_TcpMaxConnectRetransmissions As String = "TcpMaxConnectRetransmissions: "
            Const str_TcpMaxDataRetransmissions As String = "TcpMaxDataRetransmissions: "
            Const str_TcpNumConnections As String = "TcpNumConnections: "
            Const str_DefaultIPGateway As String = "DefaultIPGateway: "
            Const str_IPAddress As String = "IPAddress: "
            Const str_IPSecPermitIPProtocols As String = "IPSecPermitIPProtocols: "
            Const str_IPSecPermitTCPPorts As String = "IPSecPermitTCPPorts: "
            Const str_IPSecPermitUDPPorts As String = "IPSecPermitUDPPorts: "
            Const str_DNSDomainSuffixSearchOrder As String = "DNSDomainSuffixSearchOrder: "
            Const str_DNSServerSearchOrder As String = "DNSServerSearchOrder: "
            Const str_IPSubnet As String = "IPSubnet: "
            Const str_IPXNetworkNumber As String = "IPXNetworkNumber: "

            'short (for readbility)
            Dim shtTemp1 As Short
            ' Loop variables are typed to match the arrays they walk: UInt32 for IPXFrameType, and
            ' the String arrays use their own String loop variable.
            Dim shtTemp2 As UInt32
            Dim shtTemp3 As String

            With NetworkAdapterConfigurationInfo_

                ' Text properties come first, then flags, bytes and numbers, then the arrays, with
                ' the DHCP lease times last. This fixes the order of lines in the text.
                If item("Caption") IsNot Nothing Then .Caption = CStr(item("Caption"))
                If .Caption IsNot Nothing Then sb.AppendLine(str_Caption & .Caption)
                If item("DatabasePath") IsNot Nothing Then .DatabasePath = CStr(item("DatabasePath"))
                If .DatabasePath IsNot Nothing Then sb.AppendLine(str_DatabasePath & .DatabasePath)
                If item("Description") IsNot Nothing Then .Description = CStr(item("Description"))
                If .Description IsNot Nothing Then sb.AppendLine(str_Description & .Description)
                If item("DHCPServer") IsNot Nothing Then .DHCPServer = CStr(item("DHCPServer"))
                If .DHCPServer IsNot Nothing Then sb.AppendLine(str_DHCPServer & .DHCPServer)
                If item("DNSDomain") IsNot Nothing Then .DNSDomain = CStr(item("DNSDomain"))
                If .DNSDomain IsNot Nothing Then sb.AppendLine(str_DNSDomain & .DNSDomain)
                If item("DNSHostName") IsNot Nothing Then .DNSHostName = CStr(item("DNSHostName"))
                If .DNSHostName IsNot Nothing Then sb.AppendLine(str_DNSHostName & .DNSHostName)
                If item("IPXAddress") IsNot Nothing Then .IPXAddress = CStr(item("IPXAddress"))
                If .IPXAddress IsNot Nothing Then sb.AppendLine(str_IPXAddress & .IPXAddress)
                If item("IPXVirtualNetNumber") IsNot Nothing Then .IPXVirtualNetNumber = CStr(item("IPXVirtualNetNumber"))
                If .IPXVirtualNetNumber IsNot Nothing Then sb.AppendLine(str_IPXVirtualNetNumber & .IPXVirtualNetNumber)
                If item("MACAddress") IsNot Nothing Then .MACAddress = CStr(item("MACAddress"))
                If .MACAddress IsNot Nothing Then sb.AppendLine(str_MACAddress & .MACAddress)
                If item("ServiceName") IsNot Nothing Then .ServiceName = CStr(item("ServiceName"))
                If .ServiceName IsNot Nothing Then sb.AppendLine(str_ServiceName & .ServiceName)
                If item("SettingID") IsNot Nothing Then .SettingID = CStr(item("SettingID"))
                If .SettingID IsNot Nothing Then sb.AppendLine(str_SettingID & .SettingID)
                If item("WINSHostLookupFile") IsNot Nothing Then .WINSHostLookupFile = CStr(item("WINSHostLookupFile"))
                If .WINSHostLookupFile IsNot Nothing Then sb.AppendLine(str_WINSHostLookupFile & .WINSHostLookupFile)
                If item("WINSPrimaryServer") IsNot Nothing Then .WINSPrimaryServer = CStr(item("WINSPrimaryServer"))
                If .WINSPrimaryServer IsNot Nothing Then sb.AppendLine(str_WINSPrimaryServer & .WINSPrimaryServer)
                If item("WINSScopeID") IsNot Nothing Then .WINSScopeID = CStr(item("WINSScopeID"))
                If .WINSScopeID IsNot Nothing Then sb.AppendLine(str_WINSScopeID & .WINSScopeID)
                If item("WINSSecondaryServer") IsNot Nothing Then .WINSSecondaryServer = CStr(item("WINSSecondaryServer"))
                If .WINSSecondaryServer IsNot Nothing Then sb.AppendLine(str_WINSSecondaryServer & .WINSSecondaryServer)
                If item("ArpAlwaysSourceRoute") IsNot Nothing Then .ArpAlwaysSourceRoute = CBool(item("ArpAlwaysSourceRoute"))
                sb.AppendLine(str_ArpAlwaysSourceRoute & .ArpAlwaysSourceRoute.ToString)
                If item("ArpUseEtherSNAP") IsNot Nothing Then .ArpUseEtherSNAP = CBool(item("ArpUseEtherSNAP"))
                sb.AppendLine(str_ArpUseEtherSNAP & .ArpUseEtherSNAP.ToString)
                If item("DeadGWDetectEnabled") IsNot Nothing Then .DeadGWDetectEnabled = CBool(item("DeadGWDetectEnabled"))
                sb.AppendLine(str_DeadGWDetectEnabled & .DeadGWDetectEnabled.ToString)
                If item("DHCPEnabled") IsNot Nothing Then .DHCPEnabled = CBool(item("DHCPEnabled"))
                sb.AppendLine(str_DHCPEnabled & .DHCPEnabled.ToString)
                If item("DNSEnabledForWINSResolution") IsNot Nothing Then .DNSEnabledForWINSResolution = CBool(item("DNSEnabledForWINSResolution"))
                sb.AppendLine(str_DNSEnabledForWINSResolution & .DNSEnabledForWINSResolution.ToString)
                If item("DomainDNSRegistrationEnabled") IsNot Nothing Then .DomainDNSRegistrationEnabled = CBool(item("DomainDNSRegistrationEnabled"))
                sb.AppendLine(str_DomainDNSRegistrationEnabled & .DomainDNSRegistrationEnabled.ToString)
                If item("FullDNSRegistrationEnabled") IsNot Nothing Then .FullDNSRegistrationEnabled = CBool(item("FullDNSRegistrationEnabled"))
                sb.AppendLine(str_FullDNSRegistrationEnabled & .FullDNSRegistrationEnabled.ToString)
                If item("IPEnabled") IsNot Nothing Then .IPEnabled = CBool(item("IPEnabled"))
                sb.AppendLine(str_IPEnabled & .IPEnabled.ToString)
                If item("IPFilterSecurityEnabled") IsNot Nothing Then .IPFilterSecurityEnabled = CBool(item("IPFilterSecurityEnabled"))
                sb.AppendLine(str_IPFilterSecurityEnabled & .IPFilterSecurityEnabled.ToString)
                If item("IPPortSecurityEnabled") IsNot Nothing Then .IPPortSecurityEnabled = CBool(item("IPPortSecurityEnabled"))
                sb.AppendLine(str_IPPortSecurityEnabled & .IPPortSecurityEnabled.ToString)
                If item("IPUseZeroBroadcast") IsNot Nothing Then .IPUseZeroBroadcast = CBool(item("IPUseZeroBroadcast"))
                sb.AppendLine(str_IPUseZeroBroadcast & .IPUseZeroBroadcast.ToString)
                If item("IPXEnabled") IsNot Nothing Then .IPXEnabled = CBool(item("IPXEnabled"))
                sb.AppendLine(str_IPXEnabled & .IPXEnabled.ToString)
                If item("PMTUBHDetectEnabled") IsNot Nothing Then .PMTUBHDetectEnabled = CBool(item("PMTUBHDetectEnabled"))
                sb.AppendLine(str_PMTUBHDetectEnabled & .PMTUBHDetectEnabled.ToString)
                If item("PMTUDiscoveryEnabled") IsNot Nothing Then .PMTUDiscoveryEnabled = CBool(item("PMTUDiscoveryEnabled"))
                sb.AppendLine(str_PMTUDiscoveryEnabled & .PMTUDiscoveryEnabled.ToString)
                If item("TcpUseRFC1122UrgentPointer") IsNot Nothing Then .TcpUseRFC1122UrgentPointer = CBool(item("TcpUseRFC1122UrgentPointer"))
                sb.AppendLine(str_TcpUseRFC1122UrgentPointer & .TcpUseRFC1122UrgentPointer.ToString)
                If item("WINSEnableLMHostsLookup") IsNot Nothing Then .WINSEnableLMHostsLookup = CBool(item("WINSEnableLMHostsLookup"))
                sb.AppendLine(str_WINSEnableLMHostsLookup & .WINSEnableLMHostsLookup.ToString)
                ' DefaultTOS, IGMPLevel and DefaultTTL are uint8 in WMI and fit Byte exactly. For
                ' example, a DefaultTTL of 128 prints "DefaultTTL: 128".
                If item("DefaultTOS") IsNot Nothing Then .DefaultTOS = CByte(item("DefaultTOS"))
                sb.AppendLine(str_DefaultTOS & .DefaultTOS.ToString)
                If item("IGMPLevel") IsNot Nothing Then .IGMPLevel = CByte(item("IGMPLevel"))
                sb.AppendLine(str_IGMPLevel & .IGMPLevel.ToString)
                If item("DefaultTTL") IsNot Nothing Then .DefaultTTL = CByte(item("DefaultTTL"))
                sb.AppendLine(str_DefaultTTL & .DefaultTTL.ToString)
                ' In WMI, GatewayCostMetric entries pair by position with DefaultIPGateway, so a
                ' first metric of 25 belongs to the first gateway listed.
                If item("GatewayCostMetric") IsNot Nothing Then .GatewayCostMetric = CType(item("GatewayCostMetric"), UInt16())
                If .GatewayCostMetric IsNot Nothing Then
                    For Each shtTemp1 In .GatewayCostMetric
                        sb.AppendLine(str_GatewayCostMetric & shtTemp1.ToString)
                    Next
                Else
                    If .GatewayCostMetric IsNot Nothing Then sb.AppendLine(str_GatewayCostMetric & "Nothing")
                End If
                If item("TcpWindowSize") IsNot Nothing Then .TcpWindowSize = CUShort(item("TcpWindowSize"))
                sb.AppendLine(str_TcpWindowSize & .TcpWindowSize.ToString)
                If item("ForwardBufferMemory") IsNot Nothing Then .ForwardBufferMemory = CUInt(item("ForwardBufferMemory"))
                sb.AppendLine(str_ForwardBufferMemory & .ForwardBufferMemory.ToString)
                If item("Index") IsNot Nothing Then .Index = CUInt(item("Index"))
                sb.AppendLine(str_Index & .Index.ToString)
                If item("InterfaceIndex") IsNot Nothing Then .InterfaceIndex = CUInt(item("InterfaceIndex"))
                sb.AppendLine(str_InterfaceIndex & .InterfaceIndex.ToString)
                If item("IPConnectionMetric") IsNot Nothing Then .IPConnectionMetric = CUInt(item("IPConnectionMetric"))
                sb.AppendLine(str_IPConnectionMetric & .IPConnectionMetric.ToString)
                ' IPXFrameType is a UInt32 array, and each of its values is written on its own
                ' line.
                If item("IPXFrameType") IsNot Nothing Then .IPXFrameType = CType(item("IPXFrameType"), UInt32())
                If .IPXFrameType IsNot Nothing Then
                    For Each shtTemp2 In .IPXFrameType
                        sb.AppendLine(str_IPXFrameType & shtTemp2.ToString)
                    Next
                Else
                    If .IPXFrameType IsNot Nothing Then sb.AppendLine(str_IPXFrameType & "Nothing")
                End If
                If item("IPXMediaType") IsNot Nothing Then .IPXMediaType = CUInt(item("IPXMediaType"))
                sb.AppendLine(str_IPXMediaType & .IPXMediaType.ToString)
                ' MTU is written even when WMI reported it as null, so "MTU: 0" can mean the
                ' property was absent.
                If item("MTU") IsNot Nothing Then .MTU = CUInt(item("MTU"))
                sb.AppendLine(str_MTU & .MTU.ToString)
                If item("NumForwardPackets") IsNot Nothing Then .NumForwardPackets = CUInt(item("NumForwardPackets"))
                sb.AppendLine(str_NumForwardPackets & .NumForwardPackets.ToString)
                If item("KeepAliveInterval") IsNot Nothing Then .KeepAliveInterval = CUInt(item("KeepAliveInterval"))
                sb.AppendLine(str_KeepAliveInterval & .KeepAliveInterval.ToString)
                If item("KeepAliveTime") IsNot Nothing Then .KeepAliveTime = CUInt(item("KeepAliveTime"))
                sb.AppendLine(str_KeepAliveTime & .KeepAliveTime.ToString)
                If item("TcpipNetbiosOptions") IsNot Nothing Then .TcpipNetbiosOptions = CUInt(item("TcpipNetbiosOptions"))
                sb.AppendLine(str_TcpipNetbiosOptions & .TcpipNetbiosOptions.ToString)
                If item("TcpMaxConnectRetransmissions") IsNot Nothing Then .TcpMaxConnectRetransmissions = CUInt(item("TcpMaxConnectRetransmissions"))
                sb.AppendLine(str_TcpMaxConnectRetransmissions & .TcpMaxConnectRetransmissions.ToString)
                If item("TcpMaxDataRetransmissions") IsNot Nothing Then .TcpMaxDataRetransmissions = CUInt(item("TcpMaxDataRetransmissions"))
                sb.AppendLine(str_TcpMaxDataRetransmissions & .TcpMaxDataRetransmissions.ToString)
                If item("TcpNumConnections") IsNot Nothing Then .TcpNumConnections = CUInt(item("TcpNumConnections"))
                sb.AppendLine(str_TcpNumConnections & .TcpNumConnections.ToString)
                ' An adapter without a default gateway reports null here, which leaves the field
                ' Nothing and writes no line.
                If item("DefaultIPGateway") IsNot Nothing Then .DefaultIPGateway = CType(item("DefaultIPGateway"), String())
                If .DefaultIPGateway IsNot Nothing Then
                    For Each item1 As String In .DefaultIPGateway
                        sb.AppendLine(str_DefaultIPGateway & item1)
                    Next
                Else
                    If .DefaultIPGateway IsNot Nothing Then sb.AppendLine(str_DefaultIPGateway & "Nothing")
                End If
                ' IPAddress may mix IPv4 and IPv6 entries, and each is written as given. An
                ' adapter with one of each therefore writes two lines that start with "IPAddress:
                ' ".
                If item("IPAddress") IsNot Nothing Then .IPAddress = CType(item("IPAddress"), String())
                If .IPAddress IsNot Nothing Then
                    For Each item1 As String In .IPAddress
                        sb.AppendLine(str_IPAddress & item1)
                    Next
                Else
                    If .IPAddress IsNot Nothing Then sb.AppendLine(str_IPAddress & "Nothing")
                End If
                If item("IPSecPermitIPProtocols") IsNot Nothing Then .IPSecPermitIPProtocols = CType(item("IPSecPermitIPProtocols"), String())
                If .IPSecPermitIPProtocols IsNot Nothing Then
                    For Each item1 As String In .IPSecPermitIPProtocols
                        sb.AppendLine(str_IPSecPermitIPProtocols & item1)
                    Next
                Else
                    If .IPSecPermitIPProtocols IsNot Nothing Then sb.AppendLine(str_IPSecPermitIPProtocols & "Nothing")
                End If
                If item("IPSecPermitTCPPorts") IsNot Nothing Then .IPSecPermitTCPPorts = CType(item("IPSecPermitTCPPorts"), String())
                If .IPSecPermitTCPPorts IsNot Nothing Then
                    For Each item1 As String In .IPSecPermitTCPPorts
                        sb.AppendLine(str_IPSecPermitTCPPorts & item1)
                    Next
                Else
                    If .IPSecPermitTCPPorts IsNot Nothing Then sb.AppendLine(str_IPSecPermitTCPPorts & "Nothing")
                End If
                If item("IPSecPermitUDPPorts") IsNot Nothing Then .IPSecPermitUDPPorts = CType(item("IPSecPermitUDPPorts"), String())
                If .IPSecPermitUDPPorts IsNot Nothing Then
                    For Each item1 As String In .IPSecPermitUDPPorts
                        sb.AppendLine(str_IPSecPermitUDPPorts & item1)
                    Next
                Else
                    If .IPSecPermitUDPPorts IsNot Nothing Then sb.AppendLine(str_IPSecPermitUDPPorts & "Nothing")
                End If
                If item("DNSDomainSuffixSearchOrder") IsNot Nothing Then .DNSDomainSuffixSearchOrder = CType(item("DNSDomainSuffixSearchOrder"), String())
                If .DNSDomainSuffixSearchOrder IsNot Nothing Then
                    For Each item1 As String In .DNSDomainSuffixSearchOrder
                        sb.AppendLine(str_DNSDomainSuffixSearchOrder & item1)
                    Next
                Else
                    If .DNSDomainSuffixSearchOrder IsNot Nothing Then sb.AppendLine(str_DNSDomainSuffixSearchOrder & "Nothing")
                End If
                ' Kept in the order WMI returns it. That order is the order in which the servers
                ' are tried, so callers that show or compare this list must not sort it.
                If item("DNSServerSearchOrder") IsNot Nothing Then .DNSServerSearchOrder = CType(item("DNSServerSearchOrder"), String())
                If .DNSServerSearchOrder IsNot Nothing Then
                    For Each item1 As String In .DNSServerSearchOrder
                        sb.AppendLine(str_DNSServerSearchOrder & item1)
                    Next
                Else
                    If .DNSServerSearchOrder IsNot Nothing Then sb.AppendLine(str_DNSServerSearchOrder & "Nothing")
                End If
                ' In WMI, IPSubnet follows IPAddress position by position, so keeping both in WMI
                ' order preserves the pairing. For an IPv6 address the entry is a prefix length
                ' such as "64" rather than a mask.
                If item("IPSubnet") IsNot Nothing Then .IPSubnet = CType(item("IPSubnet"), String())
                If .IPSubnet IsNot Nothing Then
                    For Each item1 As String In .IPSubnet
                        sb.AppendLine(str_IPSubnet & item1)
                    Next
                Else
                    If .IPSubnet IsNot Nothing Then sb.AppendLine(str_IPSubnet & "Nothing")
                End If
                If item("IPXNetworkNumber") IsNot Nothing Then .IPXNetworkNumber = CType(item("IPXNetworkNumber"), String())
                If .IPXNetworkNumber IsNot Nothing Then
                    For Each item1 As String In .IPXNetworkNumber
                        sb.AppendLine(str_IPXNetworkNumber & item1)
                    Next
                Else
                    If .IPXNetworkNumber IsNot Nothing Then sb.AppendLine(str_IPXNetworkNumber & "Nothing")
                End If
                ' The lease times stay as the raw WMI date-time text and are not parsed into
                ' DateTime.
                If item("DHCPLeaseExpires") IsNot Nothing Then .DHCPLeaseExpires = CStr(item("DHCPLeaseExpires"))
                ' The lease lines are written after all the arrays, so they end the text for each
                ' configuration whenever the lease properties are present.
                If .DHCPLeaseExpires IsNot Nothing Then sb.AppendLine(str_DHCPLeaseExpires & .DHCPLeaseExpires)
                If item("DHCPLeaseObtained") IsNot Nothing Then .DHCPLeaseObtained = CStr(item("DHCPLeaseObtained"))
                If .DHCPLeaseObtained IsNot Nothing Then sb.AppendLine(str_DHCPLeaseObtained & .DHCPLeaseObtained)

            End With

        End Sub

    End Class
End Namespace
