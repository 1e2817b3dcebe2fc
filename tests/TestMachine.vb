''' <summary>
''' Points the stores that the library writes at temporary copies, so that no test touches the
''' machine's own: Mono's registry through MONO_REGISTRY_PATH, read at its first use.
''' </summary>
Module TestMachine

    Private ReadOnly RegistryFolder As String = UseTemporaryRegistry()

    Private Function UseTemporaryRegistry() As String
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "zalsano-registry-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Folder)
        Return Folder
    End Function

    ''' <summary>Called first by every test that reaches the registry.</summary>
    Public Sub UseTemporaryStores()
        Assert.Equal(RegistryFolder, Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"))
    End Sub

End Module
