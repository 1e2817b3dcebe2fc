''' <summary>
''' Points the stores that the library writes at temporary copies, so that no test touches the
''' machine's own: Mono's registry through MONO_REGISTRY_PATH, read at its first use, and the WMI
''' stand-in's machine file through WMI_MACHINE_FILE.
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

    ''' <summary>Gives the WMI stand-in a fresh copy of its machine file, and returns its path.</summary>
    Public Function UseFreshMachine() As String
        UseTemporaryStores()
        Dim Copy As String = IO.Path.Combine(IO.Path.GetTempPath(), "zalsano-machine-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "machine.txt"), Copy)
        Environment.SetEnvironmentVariable("WMI_MACHINE_FILE", Copy)
        Return Copy
    End Function

End Module
