Namespace MM
    ''' <summary>
    ''' Opens a registry hive in the view that the caller asks for.
    ''' </summary>
    Public Class Registery

        Public Enum RegisterBitnes
            ''' <summary>The view that matches the OS: the 64-bit view on a 64-bit OS, else the 32-bit one.</summary>
            Auto
        End Enum

        ''' <summary>
        ''' Opens the base key of Hive. A writable key lets the caller create and delete subkeys
        ''' under it; otherwise a read-only handle to it is returned.
        ''' </summary>
        Public Shared Function OpenRegKey(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Writable As Boolean, ByVal Bitnes As RegisterBitnes) As Microsoft.Win32.RegistryKey
            Dim View As Microsoft.Win32.RegistryView = Microsoft.Win32.RegistryView.Registry32
            If Environment.Is64BitOperatingSystem Then View = Microsoft.Win32.RegistryView.Registry64
            Dim BaseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Hive, View)
            If Writable Then Return BaseKey
            Return BaseKey.OpenSubKey("", False)
        End Function

    End Class
End Namespace
