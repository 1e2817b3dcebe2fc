' Stands in for WMI: an instance as fetched (a snapshot that only Get reads again), and the
' methods of Win32_NetworkAdapterConfiguration that the library calls, which change the machine
' file and answer with WMI's return codes.

Namespace System.Management

    Public Class ManagementBaseObject
        Friend ReadOnly Instance As MachineInstance

        Friend Sub New(ByVal Instance As MachineInstance)
            Me.Instance = Instance
        End Sub

        ''' <summary>
        ''' A property the instance lacks reads as Nothing here, and setting any name adds it.
        ''' System.Management instead throws a ManagementException for a property name the class
        ''' does not define.
        ''' </summary>
        Default Public Property Item(ByVal propertyName As String) As Object
            Get
                Return Instance(propertyName)
            End Get
            Set(ByVal value As Object)
                Instance.Values(propertyName) = value
            End Set
        End Property

        Public ReadOnly Property Properties As PropertyDataCollection
            Get
                Return New PropertyDataCollection(Me)
            End Get
        End Property
    End Class

    Public Class PropertyDataCollection
        Private ReadOnly Owner As ManagementBaseObject

        Friend Sub New(ByVal Owner As ManagementBaseObject)
            Me.Owner = Owner
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyData
            Get
                ' A name the instance lacks gives a PropertyData whose Value is Nothing, whereas
                ' System.Management throws a ManagementException.
                Return New PropertyData(Owner(propertyName))
            End Get
        End Property
    End Class

    Public Class PropertyData
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal Value As Object)
            Me.Value = Value
        End Sub
    End Class

    Public Class InvokeMethodOptions
    End Class

    Public Class ManagementObject
        Inherits ManagementBaseObject

        ' WMI's return codes, as DNShelper.SetDNSServerSearchOrderReturnValues names them.
        Private Const Successful As UInteger = 0, InvalidSubnetMask As UInteger = 66, InvalidInputParameter As UInteger = 68,
            MoreThanFiveGateways As UInteger = 69, InvalidIPAddress As UInteger = 70, InvalidGateway As UInteger = 71,
            IPNotEnabled As UInteger = 84, ObjectNotFound As UInteger = 94

        Friend Sub New(ByVal Instance As MachineInstance)
            MyBase.New(Instance)
        End Sub

        Public Function GetMethodParameters(ByVal methodName As String) As ManagementBaseObject
            Dim Parameters As New ManagementBaseObject(New MachineInstance("__PARAMETERS"))
            For Each Name As String In ParameterNames(methodName)
                Parameters(Name) = Nothing
            Next
            Return Parameters
        End Function

        ''' <summary>
        ''' Runs the method on the instance as the machine file holds it now, saves the change when
        ''' it succeeds, and returns the out-parameters with their ReturnValue.
        ''' </summary>
        Public Function InvokeMethod(ByVal methodName As String, ByVal inParameters As ManagementBaseObject, ByVal options As InvokeMethodOptions) As ManagementBaseObject
            ParameterNames(methodName)
            Dim Instances As List(Of MachineInstance) = Machine.Load()
            Dim Target As MachineInstance = FindIn(Instances)
            ' The options argument is ignored in this stub, whereas System.Management applies its
            ' settings, such as the timeout, to the call.
            Dim ReturnValue As UInteger = Apply(Target, methodName, If(inParameters, GetMethodParameters(methodName)))
            If ReturnValue = Successful Then Machine.Save(Instances)
            Dim Result As New ManagementBaseObject(New MachineInstance("__PARAMETERS"))
            Result("ReturnValue") = ReturnValue
            Return Result
        End Function

        ''' <summary>Reads the instance again as the machine file holds it now.</summary>
        Public Sub [Get]()
            Dim Current As MachineInstance = FindIn(Machine.Load())
            Instance.Values.Clear()
            For Each Value As KeyValuePair(Of String, Object) In Current.Values
                Instance.Values(Value.Key) = Value.Value
            Next
        End Sub

        ''' <summary>This instance among the machine's, by class and Index.</summary>
        Private Function FindIn(ByVal Instances As List(Of MachineInstance)) As MachineInstance
            Return Instances.Find(Function(Other) Other.IsOf(Instance.ClassName) AndAlso Equals(Other("Index"), Instance("Index")))
        End Function

        Private Function ParameterNames(ByVal MethodName As String) As String()
            If Instance.IsOf("Win32_NetworkAdapterConfiguration") Then
                Select Case MethodName.ToLowerInvariant()
                    Case "setdnsserversearchorder" : Return {"DNSServerSearchOrder"}
                    Case "enabledhcp" : Return {}
                    Case "enablestatic" : Return {"IPAddress", "SubnetMask"}
                    Case "setgateways" : Return {"DefaultIPGateway", "GatewayCostMetric"}
                End Select
            End If
            Throw New ArgumentException("Method not found: " & Instance.ClassName & "." & MethodName)
        End Function

        Private Shared Function Apply(ByVal Target As MachineInstance, ByVal MethodName As String, ByVal Parameters As ManagementBaseObject) As UInteger
            If Target Is Nothing Then Return ObjectNotFound
            If Not CBool(If(Target("IPEnabled"), False)) Then Return IPNotEnabled
            Select Case MethodName.ToLowerInvariant()
                Case "setdnsserversearchorder"
                    Dim Servers As String() = CType(Parameters("DNSServerSearchOrder"), String())
                    If Not AreIPv4(Servers) Then Return InvalidIPAddress
                    ' Nothing or no entries clears the list, so DNS comes from DHCP again.
                    Target.Values("DNSServerSearchOrder") = If(Servers Is Nothing OrElse Servers.Length = 0, Nothing, Servers)
                Case "enabledhcp"
                    Target.Values("DHCPEnabled") = True
                Case "enablestatic"
                    Dim Addresses As String() = CType(Parameters("IPAddress"), String())
                    Dim Masks As String() = CType(Parameters("SubnetMask"), String())
                    If Addresses Is Nothing OrElse Masks Is Nothing OrElse Addresses.Length = 0 Then Return InvalidInputParameter
                    If Not AreIPv4(Addresses) Then Return InvalidIPAddress
                    If Not AreIPv4(Masks) OrElse Not Masks.All(AddressOf IsMask) Then Return InvalidSubnetMask
                    Target.Values("IPAddress") = Addresses
                    Target.Values("IPSubnet") = Masks
                    Target.Values("DHCPEnabled") = False
                Case "setgateways"
                    Dim Gateways As String() = CType(Parameters("DefaultIPGateway"), String())
                    Dim Metrics As Array = CType(Parameters("GatewayCostMetric"), Array)
                    If Gateways IsNot Nothing AndAlso Gateways.Length > 5 Then Return MoreThanFiveGateways
                    If Not AreIPv4(Gateways) Then Return InvalidGateway
                    Target.Values("DefaultIPGateway") = Gateways
                    Target.Values("GatewayCostMetric") = If(Metrics Is Nothing, Nothing, Metrics.Cast(Of Object).Select(Function(Metric) Convert.ToUInt16(Metric)).ToArray())
            End Select
            Return Successful
        End Function

        ''' <summary>True for Nothing, and for entries that are all dotted IPv4 addresses.</summary>
        Private Shared Function AreIPv4(ByVal Addresses As String()) As Boolean
            If Addresses Is Nothing Then Return True
            Return Addresses.All(Function(Address) Address IsNot Nothing AndAlso Text.RegularExpressions.Regex.IsMatch(Address, "^\d{1,3}(\.\d{1,3}){3}$") AndAlso Net.IPAddress.TryParse(Address, Nothing))
        End Function

        ''' <summary>A mask is a run of one bits followed by zero bits.</summary>
        Private Shared Function IsMask(ByVal Mask As String) As Boolean
            Dim Bytes As Byte() = Net.IPAddress.Parse(Mask).GetAddressBytes()
            Dim Zeros As ULong = Not ((CULng(Bytes(0)) << 24) Or (CULng(Bytes(1)) << 16) Or (CULng(Bytes(2)) << 8) Or Bytes(3)) And &HFFFFFFFFUL
            Return (Zeros And (Zeros + 1UL)) = 0
        End Function
    End Class

End Namespace
