Namespace MM
    Public Class OS

        ''' <summary>
        ''' True on Windows XP (NT 5.1, and 5.2 for the x64 edition).
        ''' </summary>
        Public Shared ReadOnly Property Is_WinXP As Boolean
            Get
                With Environment.OSVersion
                    Return .Platform = PlatformID.Win32NT AndAlso .Version.Major = 5 AndAlso .Version.Minor >= 1
                End With
            End Get
        End Property

        Public Shared ReadOnly Property IsOS64bit As Boolean
            Get
                Return Environment.Is64BitOperatingSystem
            End Get
        End Property

    End Class
End Namespace
