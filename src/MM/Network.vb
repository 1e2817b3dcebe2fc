' Reads the machine's network state through System.Net.NetworkInformation and wraps each platform
' interface in NetworkInterfaceEx, so callers get traffic counters, addresses and DNS servers as
' plain lists. NetworkHelper covers adapter selection, port checks and a traffic sampler. The
' sampler keeps a per-adapter snapshot in a shared dictionary keyed by adapter name, so a speed
' comes from the difference between two calls for the same adapter. The outer Network class adds
' host, gateway, subnet and DNS reachability helpers. TestDNSserver sends a hand-built UDP query
' to port 53, and isInternetConnectionAvailableViaDNS repeats it over several names until one
' answers or time runs out.
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Net
Imports System.Xml.Serialization

Namespace MM


    ''' <summary>
    ''' Every member is Shared, so callers reach all helpers through the class name without making
    ''' an instance.
    ''' </summary>
    Public Class Network

        ''' <summary>
        ''' Groups adapter selection, port checks and traffic sampling; its only state is the shared
        ''' oldNetworkTraffics dictionary.
        ''' </summary>
        Public Class NetworkHelper

            ''' <summary>
            ''' Baseline for one adapter: the cumulative IPv4 byte counters and the local time they
            ''' were read. ShowNetworkInterfaceTraffic overwrites it on each call, so the next call
            ''' measures only the interval since then.
            ''' </summary>
            Private Class NetworkInterfaceTrafficHolder
                Public oldBytesSent As Long
                Public oldBytesReceived As Long
                Public LastCheckDate As DateTime
            End Class

            ''' <summary>
            ''' Shared by every caller for the life of the process and keyed by
            ''' NetworkInterface.Name with the default case-sensitive comparer. An entry is added
            ''' the first time a name is seen and is never removed, so an adapter that appears under
            ''' a new name starts from a fresh baseline.
            ''' </summary>
            Private Shared oldNetworkTraffics As New Dictionary(Of String, NetworkInterfaceTrafficHolder)

            Public Shared Function isPortAvailable(ByVal port2Check As UInt16) As Boolean

                Try

                    Dim ipGP As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
                    Dim connections As TcpConnectionInformation() = ipGP.GetActiveTcpConnections()
                    Dim endPoint As System.Net.IPEndPoint
                    Dim listeners As IPEndPoint() = ipGP.GetActiveTcpListeners()

                    For Each endPoint In listeners
                        If endPoint.Port = port2Check Then
                            Return False
                        End If
                    Next

                    Dim tcpi As System.Net.NetworkInformation.TcpConnectionInformation
                    For Each tcpi In connections
                        ' Only the local end is compared, so an outgoing connection to some
                        ' server's port 80 does not mark local port 80 as taken.
                        If tcpi.LocalEndPoint.Port = port2Check Then
                            Return False
                        End If
                    Next

                    Return True

                Catch ex As Exception
                    Return False

                End Try

            End Function


            ''' <summary>
            ''' If Port not avaibles - it increase it , until will find avaibles, from startoing port
            ''' </summary>
            ''' <param name="StartingPort"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetNextAvailablePort(ByVal StartingPort As UInt16) As Integer

                ' Walks upward one port at a time and calls isPortAvailable at each step, so the
                ' cost grows with the run of busy ports. Example: starting at 8080 with 8080 and
                ' 8081 busy returns 8082. The loop also stops at 65535 whether or not that port is
                ' free, so a result of 65535 can mean the search ran out.
                Do While (Not isPortAvailable(StartingPort) And StartingPort < 65535)
                    ' The 1US literal keeps the sum in UInt16; the loop's "< 65535" test ends the
                    ' walk before adding 1 to 65535 could overflow.
                    StartingPort = StartingPort + 1US
                Loop

                Return StartingPort

            End Function


            ''' <summary>
            ''' Passes straight through to the platform check, which reports whether any network
            ''' connection is available; no traffic is sent.
            ''' </summary>
            Public Shared Function GetIsNetworkAvailable() As Boolean
                Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
            End Function


            ''' <summary>
            ''' Gives the same answer as GetIsNetworkAvailable, so it tests for an available
            ''' connection, not for an installed adapter.
            ''' </summary>
            Public Shared Function isPCHasNetworkAdaptor() As Boolean
                Return Network.NetworkHelper.GetIsNetworkAvailable
            End Function

            ''' <summary>
            ''' Returns the name of the first entry from GetActiveNetworkAdapters, which is the
            ''' adapter with the most IPv4 bytes received, or "" when no adapter qualifies. The list
            ''' it receives is never Nothing, so the Count test only has to handle the empty case.
            ''' </summary>
            Public Shared Function GetActiveNetworkAdapterName(ByVal AssumeActiveOnlyBytesReceivedGreaterThanZEORO As Boolean) As String

                On Error Resume Next

                Dim lst As List(Of NetworkInterfaceEx) = Network.NetworkHelper.GetActiveNetworkAdapters(AssumeActiveOnlyBytesReceivedGreaterThanZEORO)
                If lst.Count > 0 Then
                    Return lst.Item(0).Name
                Else
                    Return ""
                End If
            End Function

            ''' <summary>
            ''' Skips loopback and keeps adapters whose IPv4 counters show traffic. With the flag
            ''' set, only received bytes count; otherwise sent or received bytes qualify. Example
            ''' with the flag off: A (500 received) gets key (-500,0), B (2000 received) gets
            ''' (-2000,1), and C (0 received, 10 sent) gets (0,2). The result is B, A, C.
            ''' </summary>
            Public Shared Function GetActiveNetworkAdapters(ByVal AssumeActiveOnlyBytesReceivedGreaterThanZEORO As Boolean) As List(Of NetworkInterfaceEx)

                Dim retLIST As New List(Of NetworkInterfaceEx)
                Try

                    Dim internet As System.Collections.Generic.SortedDictionary(Of Tuple(Of Long, Integer), NetworkInterfaceEx) = New SortedDictionary(Of Tuple(Of Long, Integer), NetworkInterfaceEx)
                    Dim statInfo As System.Net.NetworkInformation.IPv4InterfaceStatistics
                    Dim nic As System.Net.NetworkInformation.NetworkInterface
                    Dim Adapter As NetworkInterfaceEx
                    For Each nic In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                        If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For

                        Adapter = New NetworkInterfaceEx(nic)

                        ' If this or any other call in the loop throws, the whole scan ends. The
                        ' result is then empty, because adapters are copied into retLIST only
                        ' after the loop has finished.
                        statInfo = nic.GetIPv4Statistics()
                        If AssumeActiveOnlyBytesReceivedGreaterThanZEORO Then
                            If statInfo.BytesReceived > 0 Then
                                ' The key is the negated received count, so the ascending
                                ' SortedDictionary lists the busiest adapter first. The number of
                                ' adapters found so far keeps apart adapters with the same count.
                                internet.Add(Tuple.Create(0 - statInfo.BytesReceived, internet.Count), Adapter)
                            End If
                        Else
                            ' A send-only adapter still gets a key built from its received count,
                            ' which is zero. Such adapters therefore sort after every adapter that
                            ' has received data, in the order they were found.
                            If statInfo.BytesReceived > 0 OrElse statInfo.BytesSent > 0 Then
                                internet.Add(Tuple.Create(0 - statInfo.BytesReceived, internet.Count), Adapter)
                            End If

                        End If
                    Next
                    Dim entry As Tuple(Of Long, Integer)
                    ' A SortedDictionary enumerates its keys in ascending order, which the negated
                    ' counts turn into most-received first.
                    For Each entry In internet.Keys
                        retLIST.Add(internet(entry))
                    Next

                Catch ex As Exception

                End Try

                Return retLIST

            End Function

            ''' <summary>
            ''' Keeps only Ethernet and Wi-Fi types, which also drops loopback, and optionally only
            ''' interfaces whose status is Up. No traffic threshold applies. An error on one adapter
            ''' skips only that adapter; an error outside the loop returns the adapters gathered so
            ''' far.
            ''' </summary>
            Public Shared Function GetAllNetworkAdapters(ByVal ListOnlyOpretionalStatusUP As Boolean) As List(Of NetworkInterfaceEx)
                Dim retLST As New List(Of NetworkInterfaceEx)
                Try
                    For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                        Try
                            If nic.NetworkInterfaceType <> NetworkInterfaceType.Ethernet AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Wireless80211 Then Continue For
                            If ListOnlyOpretionalStatusUP Then
                                If nic.OperationalStatus <> OperationalStatus.Up Then Continue For
                            End If
                            retLST.Add(New NetworkInterfaceEx(nic))
                        Catch ex As Exception

                        End Try
                    Next
                    ' List.Sort is not stable, so adapters with equal received counts may come out
                    ' in any order. The comparison reads live counters through BytesReceived,
                    ' which turns read errors into 0, so an adapter whose statistics fail sorts
                    ' last.
                    retLST.Sort(Network.NetworkInterfaceEx.SortByBytesReceived_DESC)
                Catch ex As Exception

                End Try
                Return retLST
            End Function


            ''' <summary>
            ''' Matches any interface whatever its status, despite the name. Both sides are
            ''' lowercased, so "Ethernet" matches "ETHERNET", and the first match wins. A Nothing
            ''' name throws inside the Try and yields Nothing, the same result as no match.
            ''' </summary>
            Public Shared Function GetActiveNetworkAdapterByName(ByVal Name As String) As NetworkInterfaceEx

                Try
                    Dim nic As System.Net.NetworkInformation.NetworkInterface
                    For Each nic In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

                        If nic.Name.ToLower = Name.ToLower Then Return New NetworkInterfaceEx(nic)

                    Next

                Catch ex As Exception

                End Try
                Return Nothing
            End Function

            ''' <summary>
            ''' Byte and packet fields are cumulative IPv4 counters. The two speeds are bytes per
            ''' second over the interval since the previous report for the same adapter name, and
            ''' are 0 on the first report.
            ''' </summary>
            Public Class NetworkInterfaceTrafficReport
                Public BytesSent As Long
                Public BytesReceived As Long
                Public PacketReceived As Long
                Public PacketSent As Long

                Public DownLoadSpeed As Long
                Public UpLoadSpeed As Long
            End Class

            ''' <summary>
            ''' The first call for a name stores a baseline and reports zero speeds. Later calls
            ''' compute 1000 × (bytes now − bytes before) \ elapsed ms and then replace the
            ''' baseline. Example: 1,000,000 bytes received, then 1,250,000 bytes 500 ms later,
            ''' gives 1000 × 250000 \ 500 = 500,000 bytes/s. On Error Resume Next means a failing
            ''' statement is skipped rather than thrown.
            ''' </summary>
            Public Shared Function ShowNetworkInterfaceTraffic(ByVal nic As System.Net.NetworkInformation.NetworkInterface) As NetworkInterfaceTrafficReport

                On Error Resume Next

                Dim ret As New NetworkInterfaceTrafficReport

                ' A Nothing interface returns an all-zero report and leaves the dictionary
                ' untouched.
                If nic Is Nothing Then Return ret

                ' Local clock time. If the clock is set back between calls, the difference is
                ' negative and takes the zero-speed branch.
                Dim current As DateTime = DateTime.Now

                Dim stats As System.Net.NetworkInformation.IPv4InterfaceStatistics = nic.GetIPv4Statistics()

                If oldNetworkTraffics.ContainsKey(nic.Name) Then
                    'check speed
                    Dim holder As NetworkInterfaceTrafficHolder = oldNetworkTraffics(nic.Name)
                    With ret
                        .BytesSent = stats.BytesSent
                        .BytesReceived = stats.BytesReceived
                        .PacketReceived = stats.UnicastPacketsReceived
                        .PacketSent = stats.UnicastPacketsSent
                        Dim TimeDifference As Long
                        ' CLng rounds the milliseconds, so an interval under half a millisecond
                        ' becomes 0 and is caught by the > 0 test before any division by zero.
                        TimeDifference = CLng((current - holder.LastCheckDate).TotalMilliseconds)
                        If TimeDifference > 0 Then
                            ' Multiplying by 1000 before the integer division keeps sub-second
                            ' intervals from truncating to zero. A counter that went backwards
                            ' since the baseline gives a negative speed.
                            .UpLoadSpeed = (1000 * (.BytesSent - holder.oldBytesSent)) \ TimeDifference
                            .DownLoadSpeed = (1000 * (.BytesReceived - holder.oldBytesReceived)) \ TimeDifference
                        Else
                            .DownLoadSpeed = 0
                            .UpLoadSpeed = 0
                        End If

                        'keep old - chagne to new
                        holder.oldBytesReceived = .BytesReceived
                        ' The holder is a class instance taken from the dictionary, so setting its
                        ' fields updates the stored baseline without re-inserting it.
                        holder.oldBytesSent = .BytesSent
                        holder.LastCheckDate = current
                    End With

                Else
                    'onley keep old - only first time
                    Dim tmp As New NetworkInterfaceTrafficHolder()
                    With ret
                        .BytesSent = stats.BytesSent
                        .BytesReceived = stats.BytesReceived
                        .PacketReceived = stats.UnicastPacketsReceived
                        .PacketSent = stats.UnicastPacketsSent

                        .DownLoadSpeed = 0
                        .UpLoadSpeed = 0

                        tmp.oldBytesReceived = .BytesReceived
                        tmp.oldBytesSent = .BytesSent
                        tmp.LastCheckDate = current
                    End With
                    ' Reached only when ContainsKey was false for this name, so Add does not meet
                    ' an existing key here.
                    oldNetworkTraffics.Add(nic.Name, tmp)
                End If

                Return ret

            End Function

            ''' <summary>
            ''' Runs "ipconfig /flushdns" through a hidden cmd.exe and blocks until it exits. True
            ''' means the process started and finished; its exit code is not read. False comes only
            ''' from an exception while starting or waiting.
            ''' </summary>
            Public Shared Function FlushDNSCache() As Boolean
                Try
                    Using proc As New Process()
                        Dim startInfo As New ProcessStartInfo()
                        startInfo.WindowStyle = ProcessWindowStyle.Hidden
                        startInfo.FileName = "cmd.exe"
                        startInfo.Arguments = "/C ipconfig /flushdns"
                        proc.StartInfo = startInfo
                        proc.Start()
                        proc.WaitForExit()
                    End Using
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Function

        End Class

        ''' <summary>
        ''' Same platform check as NetworkHelper.GetIsNetworkAvailable, exposed on the outer class.
        ''' </summary>
        Public Shared Function GetIsNetworkAvailable() As Boolean
            Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        End Function

        ''' <summary>
        ''' Reports only that some network connection is up. It sends nothing, so a local network
        ''' with no route outward still returns True.
        ''' </summary>
        Public Shared Function isPChasInternetConnection() As Boolean

            Return Network.GetIsNetworkAvailable()

        End Function

        ''' <summary>
        ''' Alias kept alongside GetComputerName; both return the same value.
        ''' </summary>
        Public Shared Function GetComputerHostName() As String
            Return GetComputerName()
        End Function

        ''' <summary>
        ''' IPGlobalProperties.HostName is the local host name without the domain; GetDomainName
        ''' returns the domain part separately.
        ''' </summary>
        Public Shared Function GetComputerName() As String
            Dim properties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
            Return properties.HostName
        End Function

        Public Shared Function GetDomainName() As String
            Dim properties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
            Return properties.DomainName
        End Function

        ''' <summary>
        ''' Collects gateways from every interface, whatever its type or status, in enumeration
        ''' order. Duplicates remain when two adapters share a gateway. Exceptions are not caught
        ''' here.
        ''' </summary>
        Public Shared Function GetDefaultGateWays() As List(Of System.Net.IPAddress)

            Dim retLst As New List(Of System.Net.IPAddress)
            Dim address As System.Net.NetworkInformation.GatewayIPAddressInformation

            For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                For Each address In nic.GetIPProperties().GatewayAddresses
                    retLst.Add(address.Address)
                Next
            Next

            Return retLst

        End Function

        ''' <summary>
        ''' Resolves through Dns.GetHostAddresses and copies the array into a list in the same
        ''' order. Exceptions such as an unknown host propagate to the caller. The Debug lines write
        ''' output only in debug builds.
        ''' </summary>
        Public Shared Function Dns_GetHostAddresses(ByVal hostname As String) As List(Of IPAddress)
            Dim retLST As New List(Of IPAddress)
            Dim hostAddresses As IPAddress() = Dns.GetHostAddresses(hostname)
            Debug.WriteLine(String.Format("GetHostAddresses({0}) returns:", hostname))
            For Each hostAddress As IPAddress In hostAddresses
                retLST.Add(hostAddress)
                Debug.WriteLine(String.Format("    {0}", hostAddress))
            Next

            Return retLST

        End Function

        ''' <summary>
        ''' Runs nslookup for the test name against the given server and reads all of its standard
        ''' output. Returns False only when that text contains the timeout phrase; any other output,
        ''' including other error text, returns True.
        ''' </summary>
        Public Shared Function isDNSserverUP(ByVal dns As String, Optional ByVal WebAddressToTEST As String = "www.wikipedia.org") As Boolean

            Using nslookup As Process = ProcessH.Run_Process_and_Read_Outputs("nslookup", WebAddressToTEST & " " & dns, False, "")
                Using sr As IO.StreamReader = nslookup.StandardOutput
                    Dim str As String = sr.ReadToEnd
                    str = RegExp.ReplaceMultipleSpaceWithSingleSpace(str)
                    If str.Contains("DNS request timed out.") Then Return False
                End Using
            End Using
            Return True

        End Function

        ''' <summary>
        ''' The resolved IP address is ONLY returned as a off resovledIPaddressess param
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetIPAddressListFromHostName(ByVal HostNameOrURL As String, ByRef resolvedIPAddresses() As IPAddress) As Boolean

            ' Returns True and replaces the caller's array only when at least one address
            ' resolves. On False the ByRef array keeps whatever it held before. Every resolution
            ' exception is swallowed into False.
            Try
                Dim hostEntry As IPHostEntry = Dns.GetHostEntry(HostNameOrURL)
                If hostEntry IsNot Nothing AndAlso hostEntry.AddressList IsNot Nothing AndAlso hostEntry.AddressList.Length > 0 Then

                    resolvedIPAddresses = hostEntry.AddressList
                    Return True

                End If
            Catch ex As Exception

            End Try

            Return False

        End Function

        Public Shared Function GetSubnetmaskFromIP(ByVal ip As String) As String
            Dim address As IPAddress = Nothing

            If IPAddress.TryParse(ip, address) Then
                Dim bytes As Byte() = address.GetAddressBytes()
                Dim firstByte As UInt32 = bytes(0)

                If firstByte >= 0 AndAlso firstByte <= 127 Then
                    'Class A Address
                    Return "255.0.0.0"
                ElseIf firstByte >= 128 AndAlso firstByte <= 191 Then
                    'Class B Address
                    Return "255.255.0.0"
                ElseIf firstByte >= 192 AndAlso firstByte <= 223 Then
                    'Class C Address
                    Return "255.255.255.0"
                End If
            End If

            'Invalid IP Address
            Return "0.0.0.0"
        End Function

        ''' <summary>
        ''' Returns the mask of the local IPv4 unicast address that equals the argument, on any
        ''' interface. When no interface holds that address, ArgumentException is thrown. This
        ''' includes every IPv6 argument, since only InterNetwork entries are compared.
        ''' </summary>
        Public Shared Function GetSubnetMask(ByVal address As IPAddress) As IPAddress
            Dim adapter As NetworkInterface
            For Each adapter In NetworkInterface.GetAllNetworkInterfaces()
                Dim unicastInfo As UnicastIPAddressInformation
                For Each unicastInfo In adapter.GetIPProperties().UnicastAddresses
                    If unicastInfo.Address.AddressFamily = AddressFamily.InterNetwork Then
                        If address.Equals(unicastInfo.Address) Then
                            Return unicastInfo.IPv4Mask
                        End If
                    End If
                Next
            Next

            Throw New ArgumentException(String.Format("Can't find subnetmask for IP address '{0}'", address))
        End Function

        ''' <summary>
        ''' http://stackoverflow.com/questions/904502/c-sharp-check-internet-connection
        ''' http://stackoverflow.com/questions/2031824/what-is-the-best-way-to-check-for-internet-connectivity-using-net
        ''' </summary>
        ''' <param name="dns">Ex: 8.8.8.8</param>
        ''' <param name="timeout">miliSec</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function isInternetConnectionAvailableViaDNS(ByVal dns As String, ByVal timeout As Integer) As Boolean

            ' Any runtime error moves execution on to the next statement instead of leaving the
            ' function.
            On Error Resume Next

            ' Names are tried in order, each with a fixed 2000 ms receive timeout. The timeout
            ' argument is checked only after each attempt. Example with timeout 3000: the first
            ' attempt fails at about 2000 ms, which is still under budget, so a second runs and
            ' fails at about 4000 ms, and then False is returned. If all six fail within the
            ' budget, the loop ends and the default False is returned.
            Dim sitesToTest() As String = New String() {"wikipedia.org", "amazon.com", "ehow.com", "about.com", "ebay.com", "ask.com"}

            Dim StartT As DateTime = Now

            For Each s As String In sitesToTest
                ' Tested before the If, so that an error resumes at the If with False rather than
                ' inside its block.
                Dim Answered As Boolean = False
                Answered = TestDNSserver(dns, s, 2000)
                If Answered Then
                    Return True
                End If

                If (Now - StartT).TotalMilliseconds > timeout Then Return False

            Next

        End Function

        ''' <summary>
        ''' http://stackoverflow.com/questions/7901736/test-connection-to-dns-server-programmatically
        ''' </summary>
        ''' <param name="dnsIP">Ex:  8.8.8.8</param>
        ''' <param name="UrltConnectionTest">ONly facebook.com - NO: http://facebook.com/a or /a/b/c/d/e/f/g/</param>
        ''' <param name="DNSReceiveTimeout">In milisec. Default 2000</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function TestDNSserver(ByVal dnsIP As String, ByVal UrltConnectionTest As String, Optional ByVal DNSReceiveTimeout As Integer = 2000) As Boolean

            ' Builds one query for the given name as raw text, sends it by UDP to port 53 of
            ' dnsIP, and waits for one datagram. Returns True when a datagram arrives and the
            ' parsing below raises no exception. A receive timeout, a socket error or a parsing
            ' error returns False.
            Try

                Dim query As String
                Dim actual As String
                Dim dname1 As String
                Dim dname2 As String

                '1. We have to gen datapacket to send:
                Dim port As Integer = 53
                ' These two characters become the first two bytes of the packet, the DNS
                ' transaction id. The reply check compares byte 0 of the response against byte 0
                ' of what was sent.
                Dim idQ1 As String = "Q1"
                Dim headerQuery As String = ChrW(1) & ChrW(0) & ChrW(0) & ChrW(1) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0)
                Dim queryTypeAndClass As String = ChrW(0) & ChrW(0) & ChrW(1) & ChrW(0) & ChrW(1)
                ' Replaced by the encoded query before it is sent, so the size given here has no
                ' effect on what goes out.
                Dim data(255) As Byte

                Dim family As AddressFamily = AddressFamily.InterNetwork
                ' dnsIP must be a literal address. Parse throws FormatException for a host name,
                ' and the outer handler catches only SocketException, so that error reaches the
                ' caller.
                If System.Net.IPAddress.Parse(dnsIP).AddressFamily = AddressFamily.InterNetworkV6 Then family = AddressFamily.InterNetworkV6

                Using newSock As Socket = New Socket(family, SocketType.Dgram, ProtocolType.Udp)


                    Try
                        ' The value is in milliseconds. When it expires, Receive throws a
                        ' SocketException, which the inner handler turns into False.
                        newSock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, DNSReceiveTimeout)
                        Dim ep As New IPEndPoint(System.Net.IPAddress.Parse(dnsIP), port)


                        Dim t1 As System.DateTime = DateTime.Now
                        Dim tStart As Long = t1.Ticks

                        ' A one-element array, so the body runs once for the single name.
                        For Each str As String In New String() {UrltConnectionTest}
                            ' Splits at the first dot: "a.b.c" gives "a" and "b.c", and the
                            ' remainder is written as one label with its dots inside. A name with
                            ' no dot makes IndexOf return -1, so Substring throws and the result
                            ' is False.
                            dname1 = str.Substring(0, (str.IndexOf(".")))
                            dname2 = (str.Substring((str.IndexOf(".") + 1), (str.Length - str.IndexOf(".") - 1)))

                            ' Each label is prefixed by a character whose code is its length.
                            ' Example: "a.bc" becomes "Q1", the header, Chr(1) "a", Chr(2) "bc",
                            ' then the type and class characters.
                            query = idQ1 & headerQuery & Chr(dname1.Length).ToString & dname1 & Chr(dname2.Length).ToString & dname2 & queryTypeAndClass

                            'Encode into array of Bytes and Send query
                            data = System.Text.Encoding.ASCII.GetBytes(query)
                            ' UDP SendTo needs no connection; the whole query goes out as one
                            ' datagram to ep.
                            newSock.SendTo(data, data.Length, SocketFlags.None, ep)
                        Next

                        ' Holds one reply datagram of up to 512 bytes; Receive blocks until a
                        ' datagram arrives or the timeout fires.
                        Dim dataFromServer(511) As Byte
                        newSock.Receive(dataFromServer)


                        If dataFromServer(0) = data(0) AndAlso dataFromServer(1) = Asc("1") OrElse dataFromServer(1) = Asc("2") Then


                            If dataFromServer(2) = 129 AndAlso dataFromServer(3) = 128 Then
                                Dim tFinish As DateTime
                                tFinish = DateTime.Now
                                Dim tEnd As Long
                                tEnd = tFinish.Ticks
                                ' Ticks are 100 ns, so dividing by 10,000,000 gives seconds.
                                ' Example: 1,500,000 ticks becomes "0.15".
                                Dim responseTime As String = Convert.ToString((tEnd - tStart) / 10000000)

                                Dim dnsAnswerCount As Integer = dataFromServer(1)
                                ' ASCII decoding turns each byte into exactly one character, so
                                ' character offsets in actual match byte offsets in
                                ' dataFromServer.
                                actual = System.Text.Encoding.ASCII.GetString(dataFromServer)

                                ' Parsing starts at offset 12, the end of the fixed DNS header,
                                ' and reads the echoed labels back by their length bytes. Example
                                ' for a sent "a.bc": the lengths are at 12 and 14, the labels at
                                ' 13 and 15–16, and ad is 17 after the second label.
                                Dim ad As Integer = 12
                                Dim len As Integer
                                len = dataFromServer(ad)
                                ad = ad + 1
                                ' If a length byte points past the end of the 512 characters,
                                ' Substring throws and the inner handler returns False, so a
                                ' malformed reply counts as no answer.
                                dname1 = actual.Substring(ad, len)
                                ad = ad + len
                                len = dataFromServer(ad)
                                ad = ad + 1
                                dname2 = actual.Substring(ad, len)
                                ad = ad + len

                                ad = ad + 8

                                len = dataFromServer(ad)
                                ad += 9

                                Dim Answer As String = ""
                                ' Only a length byte of 1 builds an address text; 5, 6 and every
                                ' other value leave Answer empty.
                                Select Case len
                                    Case 1
                                        Answer = dataFromServer(ad).ToString & "." & dataFromServer(ad + 1).ToString & "." & dataFromServer(ad + 2).ToString & "." & dataFromServer(ad + 3).ToString
                                    Case 5
                                    Case 6
                                End Select

                            End If

                        End If

                        If newSock.Connected Then
                            newSock.Shutdown(SocketShutdown.Both)
                            newSock.Disconnect(False)
                        End If

                    Catch ex As Exception

                        ' Covers the send, the receive, the receive timeout and the reply parsing
                        ' alike.
                        Return False

                    Finally

                        ' The Using block disposes the socket again after this Close; disposing a
                        ' Socket a second time does nothing.
                        If newSock IsNot Nothing Then newSock.Close()

                    End Try

                End Using

                ' Reached only when the inner Try finished without an exception.
                Return True

            Catch expSocket As Net.Sockets.SocketException
                ' Catches a SocketException raised outside the inner Try, such as one from the
                ' Socket constructor itself.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Wraps a platform NetworkInterface. Each override below forwards to the wrapped ni
        ''' unchanged, and the extra properties flatten IP properties into lists and turn counter
        ''' read errors into 0. Nothing is cached, so every access reads live data. The constructor
        ''' accepts Nothing, in which case members that use ni throw NullReferenceException when
        ''' read.
        ''' </summary>
        Public Class NetworkInterfaceEx
            Inherits System.Net.NetworkInformation.NetworkInterface

            Private ni As System.Net.NetworkInformation.NetworkInterface

            Public Sub New(ByVal NetworkInterface_ As System.Net.NetworkInformation.NetworkInterface)
                ni = NetworkInterface_
            End Sub

            ''' <summary>
            ''' Like the other overrides down to SupportsMulticast, this returns the wrapped
            ''' interface's value without change.
            ''' </summary>
            Public Overrides ReadOnly Property Description() As String
                Get
                    Return ni.Description
                End Get
            End Property

            Public Overrides Function GetIPProperties() As IPInterfaceProperties
                Return ni.GetIPProperties
            End Function

            Public Overrides Function GetIPv4Statistics() As IPv4InterfaceStatistics
                Return ni.GetIPv4Statistics
            End Function

            Public Overrides Function GetPhysicalAddress() As PhysicalAddress
                Return ni.GetPhysicalAddress
            End Function

            Public Overrides ReadOnly Property Id() As String
                Get
                    Return ni.Id
                End Get
            End Property

            Public Overrides ReadOnly Property IsReceiveOnly() As Boolean
                Get
                    Return ni.IsReceiveOnly
                End Get
            End Property

            Public Overrides ReadOnly Property Name() As String
                Get
                    Return ni.Name
                End Get
            End Property

            Public Overrides ReadOnly Property NetworkInterfaceType() As NetworkInterfaceType
                Get
                    Return ni.NetworkInterfaceType
                End Get
            End Property

            Public Overrides ReadOnly Property OperationalStatus() As OperationalStatus
                Get
                    Return ni.OperationalStatus
                End Get
            End Property

            Public Overrides ReadOnly Property Speed() As Long
                Get
                    Return ni.Speed
                End Get
            End Property

            Public Overrides Function Supports(ByVal networkInterfaceComponent As NetworkInterfaceComponent) As Boolean
                Return ni.Supports(networkInterfaceComponent)
            End Function

            Public Overrides ReadOnly Property SupportsMulticast() As Boolean
                Get
                    Return ni.SupportsMulticast
                End Get
            End Property

            ''' <summary>
            ''' Comparison delegates for List.Sort that order adapters by IPv4 bytes received. Each
            ''' comparison reads live counters from both adapters.
            ''' </summary>
            <XmlIgnore()>
            Public Shared SortByBytesReceived_ASC As Comparison(Of NetworkInterfaceEx) = Function(object1 As NetworkInterfaceEx, object2 As NetworkInterfaceEx) As Integer
                                                                                             Return object1.BytesReceived.CompareTo(object2.BytesReceived)
                                                                                         End Function

            <XmlIgnore()>
            Public Shared SortByBytesReceived_DESC As Comparison(Of NetworkInterfaceEx) = Function(object1 As NetworkInterfaceEx, object2 As NetworkInterfaceEx) As Integer
                                                                                              ' Negating the CompareTo result reverses the order,
                                                                                              ' putting the adapter with the most received bytes
                                                                                              ' first.
                                                                                              Return 0 - object1.BytesReceived.CompareTo(object2.BytesReceived)
                                                                                          End Function

            ''' <summary>
            ''' This and the three counter properties below fetch fresh IPv4 statistics on every
            ''' read and return 0 on any error, so an adapter whose statistics fail looks idle.
            ''' </summary>
            Public ReadOnly Property BytesSent() As Long
                Get
                    Try
                        Return GetIPv4Statistics.BytesSent
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            Public ReadOnly Property PacketSent() As Long
                Get
                    Try
                        Return GetIPv4Statistics.UnicastPacketsSent
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            Public ReadOnly Property PacketReceived() As Long
                Get
                    Try
                        Return GetIPv4Statistics.UnicastPacketsReceived
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            Public ReadOnly Property BytesReceived() As Long
                Get
                    Try
                        Return GetIPv4Statistics.BytesReceived
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            ''' <summary>
            ''' Swapping the wrapped interface here changes what every other member reports from
            ''' then on.
            ''' </summary>
            Public Property NetworkInterface() As System.Net.NetworkInformation.NetworkInterface
                Get
                    Return ni
                End Get
                Set(ByVal value As System.Net.NetworkInformation.NetworkInterface)
                    ni = value
                End Set
            End Property

            ''' <summary>
            ''' Loopback gives "" instead of a physical address. PhysicalAddress.ToString writes hex
            ''' digits without separators, for example "001122334455".
            ''' </summary>
            Public ReadOnly Property MACaddress() As String
                Get
                    If ni.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Loopback Then Return ""
                    Return ni.GetPhysicalAddress.ToString

                End Get
            End Property

            ''' <summary>
            ''' Only Ethernet and Wi-Fi types count, the same type filter GetAllNetworkAdapters
            ''' applies.
            ''' </summary>
            Public ReadOnly Property isRealAdapter() As Boolean
                Get
                    With ni
                        Return .NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Wireless80211 OrElse .NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Ethernet
                    End With

                End Get
            End Property

            Public ReadOnly Property GetIPAddress() As System.Net.IPAddress
                Get
                    For Each ip As UnicastIPAddressInformation In ni.GetIPProperties.UnicastAddresses

                        If ip.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            Return ip.Address
                        End If

                    Next
                    Return System.Net.IPAddress.None
                End Get
            End Property

            ''' <summary>
            ''' A fresh list on each read, so changing it does not affect the interface.
            ''' </summary>
            Public ReadOnly Property MulticastAddresses() As List(Of IPAddress)
                Get
                    Dim retLST As New List(Of IPAddress)
                    For Each ip As MulticastIPAddressInformation In ni.GetIPProperties.MulticastAddresses
                        retLST.Add(ip.Address)
                    Next
                    Return retLST
                End Get
            End Property

            ''' <summary>
            ''' A fresh list copied in platform order; errors from reading the IP properties are not
            ''' caught.
            ''' </summary>
            Public ReadOnly Property WinsServersAddresses() As List(Of IPAddress)
                Get
                    Dim retLST As New List(Of IPAddress)
                    For Each ip As IPAddress In ni.GetIPProperties.WinsServersAddresses
                        retLST.Add(ip)
                    Next
                    Return retLST
                End Get
            End Property

            ''' <summary>
            ''' Return IPv4 and IPv6(If exists) DNS addresses
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property GetDNSAddressesAll() As List(Of IPAddress)
                Get

                    Dim retLST As New List(Of IPAddress)
                    Dim ip As System.Net.IPAddress

                    ' Keeps the platform's order and mixes IPv4 and IPv6 entries; the two
                    ' properties below split them by address family.
                    For Each ip In ni.GetIPProperties.DnsAddresses
                        retLST.Add(ip)
                    Next

                    Return retLST

                End Get
            End Property

            Public ReadOnly Property GetDNSAddressesIPv4() As List(Of IPAddress)
                Get

                    Dim retLST As New List(Of IPAddress)
                    Dim ip As System.Net.IPAddress

                    For Each ip In ni.GetIPProperties.DnsAddresses
                        If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            retLST.Add(ip)
                        End If
                    Next

                    Return retLST

                End Get
            End Property

            Public ReadOnly Property GetDNSAddressesIPv6() As List(Of IPAddress)
                Get

                    Dim retLST As New List(Of IPAddress)
                    Dim ip As System.Net.IPAddress

                    For Each ip In ni.GetIPProperties.DnsAddresses
                        If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then
                            retLST.Add(ip)
                        End If
                    Next

                    Return retLST

                End Get
            End Property

            Public ReadOnly Property IsDnsEnabled() As Boolean
                Get
                    Return ni.GetIPProperties.IsDnsEnabled
                End Get

            End Property

            Public ReadOnly Property IsDynamicDnsEnabled() As Boolean
                Get
                    Return ni.GetIPProperties.IsDynamicDnsEnabled
                End Get
            End Property

            ''' <summary>
            ''' Unlike the counter properties, errors from reading the IPv4 properties are not
            ''' caught here.
            ''' </summary>
            Public ReadOnly Property IsDhcpEnabledIPv4() As Boolean
                Get
                    Return GetIPProperties.GetIPv4Properties.IsDhcpEnabled
                End Get
            End Property

            Public ReadOnly Property SubnetMask() As IPAddress
                Get
                    For Each ip As UnicastIPAddressInformation In GetIPProperties.UnicastAddresses

                        If ip IsNot Nothing AndAlso ip.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            Return ip.IPv4Mask
                        End If
                    Next
                    Return IPAddress.Parse("0.0.0.0")
                End Get
            End Property

            ''' <summary>
            ''' Per-adapter counterpart of GetDefaultGateWays, in the same enumeration order, with
            ''' duplicates kept.
            ''' </summary>
            Public ReadOnly Property GetGatewayAddresses() As List(Of System.Net.IPAddress)
                Get
                    Dim retLst As New List(Of System.Net.IPAddress)
                    For Each address As System.Net.NetworkInformation.GatewayIPAddressInformation In ni.GetIPProperties().GatewayAddresses
                        retLst.Add(address.Address)
                    Next
                    Return retLst

                End Get
            End Property

        End Class

    End Class

End Namespace
