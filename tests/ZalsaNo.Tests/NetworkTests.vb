Imports ZalsaNo.MM

Public Class NetworkTests

    <Fact>
    Public Sub FlushesTheDnsCacheThroughCmdAndIpconfig()
        Assert.True(Network.NetworkHelper.FlushDNSCache())
        Dim Path As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", "/nonexistent")
        Try
            Assert.False(Network.NetworkHelper.FlushDNSCache())
        Finally
            Environment.SetEnvironmentVariable("PATH", Path)
        End Try
    End Sub

End Class
