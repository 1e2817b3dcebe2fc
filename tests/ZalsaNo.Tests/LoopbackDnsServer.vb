''' <summary>
''' A real DNS server for the tests: Debian's dnsmasq on 127.0.0.2, port 53, answering the names
''' the library asks for with 127.0.0.3 and asking no upstream server. Nothing listens on
''' 127.0.0.9, the dead server.
''' </summary>
Public Class LoopbackDnsServer
    Implements IDisposable

    Public Const Live As String = "127.0.0.2"
    Public Const Dead As String = "127.0.0.9"
    Private ReadOnly PidFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "zalsano-dnsmasq-" & Guid.NewGuid().ToString("N") & ".pid")

    Public Sub New()
        ' dnsmasq goes to the background once its socket is bound, so the server answers as soon as this returns.
        Dim Arguments As String = "--conf-file=/dev/null --no-resolv --no-hosts --bind-interfaces --listen-address=" & Live &
            " --port=53 --pid-file=" & PidFile & " --address=/wikipedia.org/amazon.com/ehow.com/about.com/ebay.com/ask.com/127.0.0.3"
        Using Server As Process = Process.Start(New ProcessStartInfo("dnsmasq", Arguments) With {.UseShellExecute = False})
            Server.WaitForExit()
            If Server.ExitCode <> 0 Then Throw New InvalidOperationException("dnsmasq exited with " & Server.ExitCode)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.GetProcessById(CInt(IO.File.ReadAllText(PidFile).Trim())).Kill()
    End Sub

End Class
