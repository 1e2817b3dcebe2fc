' Stands in for WMI: the machine whose instances the stand-in serves, read from and written to a
' plain text file. WMI_MACHINE_FILE names the file; without it, machine.txt beside this assembly.
' Each "[Class]" line starts an instance, and each "Name:Type=Value" line below it is one property
' (arrays are written Type[] with their items separated by commas); a property without a line is null.

Friend Class MachineInstance
    Public ReadOnly ClassName As String
    Public ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal ClassName As String)
        Me.ClassName = ClassName
    End Sub

    ''' <summary>The property's value, or Nothing when it is null or absent.</summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As Object
        Get
            Dim Value As Object = Nothing
            Values.TryGetValue(Name, Value)
            Return Value
        End Get
    End Property

    Public Function IsOf(ByVal Name As String) As Boolean
        Return ClassName.Equals(Name, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Friend Module Machine

    Private ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    Public Function FilePath() As String
        Dim Configured As String = Environment.GetEnvironmentVariable("WMI_MACHINE_FILE")
        If Not String.IsNullOrEmpty(Configured) Then Return Configured
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(MachineInstance).Assembly.Location), "machine.txt")
    End Function

    ''' <summary>Reads every instance afresh, so each caller gets a snapshot of its own.</summary>
    Public Function Load() As List(Of MachineInstance)
        Dim Instances As New List(Of MachineInstance)
        For Each RawLine As String In IO.File.ReadAllLines(FilePath())
            Dim Line As String = RawLine.Trim()
            If Line = "" OrElse Line.StartsWith("#") Then Continue For
            If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                Instances.Add(New MachineInstance(Line.Substring(1, Line.Length - 2)))
            Else
                Dim Colon As Integer = Line.IndexOf(":"c)
                Dim Equal As Integer = Line.IndexOf("="c, Colon)
                Instances(Instances.Count - 1).Values(Line.Substring(0, Colon)) = ParseValue(Line.Substring(Colon + 1, Equal - Colon - 1), Line.Substring(Equal + 1))
            End If
        Next
        Return Instances
    End Function

    ''' <summary>Writes the instances back under the file's leading comment lines.</summary>
    Public Sub Save(ByVal Instances As List(Of MachineInstance))
        Dim Lines As New List(Of String)(IO.File.ReadAllLines(FilePath()).TakeWhile(Function(Line) Line.StartsWith("#")))
        For Each Instance As MachineInstance In Instances
            Lines.Add("")
            Lines.Add("[" & Instance.ClassName & "]")
            For Each Pair As KeyValuePair(Of String, Object) In Instance.Values
                If Pair.Value IsNot Nothing Then Lines.Add(Pair.Key & ":" & Pair.Value.GetType().Name & "=" & FormatValue(Pair.Value))
            Next
        Next
        IO.File.WriteAllLines(FilePath(), Lines)
    End Sub

    Private Function ParseValue(ByVal TypeName As String, ByVal Text As String) As Object
        If Not TypeName.EndsWith("[]") Then Return Convert.ChangeType(Text, Type.GetType("System." & TypeName, True), Invariant)
        Dim ElementType As Type = Type.GetType("System." & TypeName.Substring(0, TypeName.Length - 2), True)
        Dim Items As String() = If(Text = "", New String() {}, Text.Split(","c))
        Dim Result As Array = Array.CreateInstance(ElementType, Items.Length)
        For i As Integer = 0 To Items.Length - 1
            Result.SetValue(Convert.ChangeType(Items(i), ElementType, Invariant), i)
        Next
        Return Result
    End Function

    Private Function FormatValue(ByVal Value As Object) As String
        If Not TypeOf Value Is Array Then Return Convert.ToString(Value, Invariant)
        Dim Items As New List(Of String)
        For Each Item As Object In DirectCast(Value, Array)
            Items.Add(Convert.ToString(Item, Invariant))
        Next
        Return String.Join(",", Items)
    End Function

End Module
