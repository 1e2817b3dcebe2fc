Namespace MM
    Public Class ProcessH

        ''' <summary>
        ''' Starts FileName with its standard output redirected and returns the running process,
        ''' whose StandardOutput the caller reads and which the caller disposes. An empty
        ''' WorkingDirectory keeps the current folder.
        ''' </summary>
        Public Shared Function Run_Process_and_Read_Outputs(ByVal FileName As String, ByVal Arguments As String, ByVal ShowWindow As Boolean, ByVal WorkingDirectory As String) As Process
            Dim StartInfo As New ProcessStartInfo(FileName, Arguments)
            StartInfo.UseShellExecute = False
            StartInfo.RedirectStandardOutput = True
            StartInfo.CreateNoWindow = Not ShowWindow
            StartInfo.WorkingDirectory = WorkingDirectory
            Return Process.Start(StartInfo)
        End Function

    End Class
End Namespace
