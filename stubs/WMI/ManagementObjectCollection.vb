' Stands in for WMI: the instances a query returned. Once disposed it hands out no enumerator,
' while an enumerator it already handed out goes on.

Namespace System.Management

    Public Class ManagementObjectCollection
        Implements IEnumerable, IDisposable

        Private ReadOnly Objects As New List(Of ManagementBaseObject)
        Private Disposed As Boolean

        Friend Sub New(ByVal Instances As List(Of MachineInstance))
            For Each Instance As MachineInstance In Instances
                Objects.Add(New ManagementObject(Instance))
            Next
        End Sub

        Public Function GetEnumerator() As ManagementObjectEnumerator
            If Disposed Then Throw New ObjectDisposedException(NameOf(ManagementObjectCollection))
            Return New ManagementObjectEnumerator(Objects)
        End Function

        Private Function GetAnyEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Disposed = True
        End Sub

        Public Class ManagementObjectEnumerator
            Implements IEnumerator, IDisposable

            Private ReadOnly Objects As List(Of ManagementBaseObject)
            Private Position As Integer = -1

            Friend Sub New(ByVal Objects As List(Of ManagementBaseObject))
                Me.Objects = Objects
            End Sub

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If Position < Objects.Count Then Position += 1
                Return Position < Objects.Count
            End Function

            Public ReadOnly Property Current As ManagementBaseObject
                Get
                    Return Objects(Position)
                End Get
            End Property

            Private ReadOnly Property AnyCurrent As Object Implements IEnumerator.Current
                Get
                    Return Current
                End Get
            End Property

            Private Sub Reset() Implements IEnumerator.Reset
                Position = -1
            End Sub

            ''' <summary>
            ''' The body is empty here, whereas the System.Management enumerator releases its
            ''' underlying WMI enumerator when disposed.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
            End Sub
        End Class

    End Class

End Namespace
