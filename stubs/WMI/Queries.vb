' Stands in for WMI: the ways the library asks for instances (a class's instances, or a WQL query
' of the form SELECT * FROM <class> [WHERE <property> =|!=|<> NULL|TRUE|FALSE|<number>|'<text>']).

Namespace System.Management

    Public Class ManagementClass
        Inherits ComponentModel.Component
        Private ReadOnly ClassName As String

        ''' <summary>Path is a class name, with or without a "namespace:" prefix.</summary>
        Public Sub New(ByVal path As String)
            ClassName = path.Substring(path.LastIndexOf(":"c) + 1)
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return New ManagementObjectSearcher("SELECT * FROM " & ClassName).Get()
        End Function
    End Class

    Public Class SelectQuery
        Friend ReadOnly QueryString As String

        Public Sub New(ByVal queryString As String)
            Me.QueryString = queryString
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Inherits ComponentModel.Component
        Private Shared ReadOnly Wql As New Text.RegularExpressions.Regex("^\s*SELECT\s+\*\s+FROM\s+(\w+)(?:\s+WHERE\s+(\w+)\s*(=|!=|<>)\s*(\S+|'[^']*'))?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Private ReadOnly QueryString As String

        Public Sub New(ByVal queryString As String)
            Me.QueryString = queryString
        End Sub

        Public Sub New(ByVal query As SelectQuery)
            Me.New(query.QueryString)
        End Sub

        ''' <summary>Evaluates the query on the machine as it is now.</summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim Query As Text.RegularExpressions.Match = Wql.Match(QueryString)
            If Not Query.Success Then Throw New ArgumentException("Invalid query: " & QueryString)
            Dim Found As New List(Of MachineInstance)
            For Each Instance As MachineInstance In Machine.Load()
                If Not Instance.IsOf(Query.Groups(1).Value) Then Continue For
                If Query.Groups(2).Success AndAlso Not Matches(Instance(Query.Groups(2).Value), Query.Groups(3).Value, Query.Groups(4).Value) Then Continue For
                Found.Add(Instance)
            Next
            Return New ManagementObjectCollection(Found)
        End Function

        ''' <summary>As in WQL, a null property matches only "= NULL" and "!= NULL"; text compares without case.</summary>
        Private Shared Function Matches(ByVal Value As Object, ByVal Operation As String, ByVal Literal As String) As Boolean
            Dim Equal As Boolean
            If Literal.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then
                Equal = Value Is Nothing
            ElseIf Value Is Nothing Then
                Return False
            Else
                Equal = String.Equals(Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture), Literal.Trim("'"c), StringComparison.OrdinalIgnoreCase)
            End If
            Return Equal = (Operation = "=")
        End Function
    End Class

End Namespace
