Imports System.Diagnostics
Imports System.Management

Namespace WMI
Public Class MACaddress

#Region " Current MAC Address "
    '
    'current mac Address
    '
    Public Shared Function GetCurrentMACAddress(ByVal Adapter As ZalsaNo.WMI.Network.NetworkAdaptersRapidInfo, ByVal MacSeparator As Char) As String

        On Error Resume Next

        Dim wmiMgmtClass As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim wmiObject As ManagementObject
        Dim wmiMgmtClassInstances As ManagementObjectCollection = wmiMgmtClass.GetInstances
        Dim bIPEnabled As Boolean
        Dim sCaption As String
        Dim sMacAddress As String

        For Each wmiObject In wmiMgmtClassInstances
            bIPEnabled = False

            If wmiObject("IPEnabled") IsNot Nothing Then
                bIPEnabled = CBool(wmiObject("IPEnabled"))
            End If

            ' Adapters that are not IP-enabled are skipped, so a disabled adapter gives "".
            If bIPEnabled = True Then
                sCaption = ""

                If wmiObject("Caption") IsNot Nothing Then
                    sCaption = CStr(wmiObject("Caption"))
                End If

                If sCaption = Adapter.Caption Then
                    sMacAddress = wmiObject("MacAddress").ToString
                    Return MacAddressHelperClass.toMACaddress(sMacAddress, MacSeparator)
                End If
            End If
        Next
        Return ""
    End Function

#End Region 'current mac address
#Region " Enable/Disable Network Adapter "
    'win 8 en disable
    Public Shared Function EnableDisableAdapter(ByVal Adapter As ZalsaNo.WMI.Network.NetworkAdaptersRapidInfo, ByVal Disable As Boolean) As Boolean

        Try

            Dim wmicols As ManagementObjectCollection.ManagementObjectEnumerator
            Dim selrslt As ManagementObjectSearcher

            ' Only adapters that have a connection name are listed.
            Dim selqry As New SelectQuery("SELECT * FROM Win32_NetworkAdapter WHERE NetConnectionId != NULL")
            selrslt = New ManagementObjectSearcher(selqry)

            wmicols = selrslt.Get.GetEnumerator

            Try
                While wmicols.MoveNext
                    Dim current As ManagementObject = wmicols.Current
                    Dim Caption As String = CStr(current("Caption"))


                    ' Every adapter whose caption matches runs devcon, always with this Adapter's
                    ' own PNPDeviceID.
                    If Caption = Adapter.Caption Then


                        'Handle WinXP ve Yükseleri ayrılmış
                        If ZalsaNo.MM.OS.Is_WinXP = True Then
                            EnDisAdapterWithDevconExe(Adapter, Disable)
                        Else
                            EnDisAdapterWithDevconExe(Adapter, Disable)
                        End If

                    End If
                End While
            Finally
                If wmicols IsNot Nothing Then
                    wmicols.Dispose()
                End If
            End Try

            ' True means the WMI query ran and every devcon it started succeeded.
            Threading.Thread.Sleep(1000)

            Return True

        Catch ex As Exception
            Threading.Thread.Sleep(1000)
            Return False
        End Try

    End Function

    Private Shared Function EnDisAdapterWithDevconExe(ByVal Adapter As ZalsaNo.WMI.Network.NetworkAdaptersRapidInfo, Disable As Boolean) As Boolean

        EnableDisableAdapterWithDevconExe(Adapter, Disable)

        Return True

    End Function

    Private Sub NetworkAdapterNasilEnableDisableEdilir()

        'win32_Networkadapter sınıfının EnableDevice veyahut Disable device metodu win 64 bit: hem win 8, hem win 7 da çalışmıyor
        'win 32 bitte de ayrıca win 7 de çalışmıyor.
        'win xp de çalışıyor

        'win32_NetwotkAdapterConfiguration sınıfının EnableDhcp veya başkada hiç bir metodlar buna güzel çözüm değil. Yavaş
        'iş görüyor.  win 7,8, xp de çalışıyor.,

    End Sub

    Private Shared Sub EnableDisableAdapterWithDevconExe(ByVal Adapter As ZalsaNo.WMI.Network.NetworkAdaptersRapidInfo, Disable As Boolean)

        ' Any error here, such as a missing devcon file, or a devcon that fails, reaches
        ' EnableDisableAdapter, which then returns False.

        Dim PNPDeviceID As String = Adapter.PNPDeviceID


        ' With no device ID, nothing is run.
        If String.IsNullOrEmpty(PNPDeviceID) Then Exit Sub

        ' Quotes are removed because the ID is wrapped in quotes below; an inner quote would split
        ' the argument. The "@" prefix makes devcon match the exact device instance ID.
        PNPDeviceID = PNPDeviceID.Replace(Chr(34), "")

        Dim ProcStartInfo As New ProcessStartInfo()

        ' devcon runs in the application's startup folder, and is named below under that folder, so
        ' that it is found there whatever the current folder is.
        ProcStartInfo.WorkingDirectory = Application.StartupPath

        ProcStartInfo.WindowStyle = ProcessWindowStyle.Hidden

        ' A 64-bit system needs the 64-bit devcon build.
        If ZalsaNo.MM.OS.IsOS64bit = True Then
            ProcStartInfo.FileName = Application.StartupPath & "\devcon\devcon64.exe"
        Else
            ProcStartInfo.FileName = Application.StartupPath & "\devcon\devcon.exe"
        End If

        If Disable = True Then
            ProcStartInfo.Arguments = " disable " & Chr(34) & "@" & PNPDeviceID & Chr(34)
        Else
            ProcStartInfo.Arguments = " enable " & Chr(34) & "@" & PNPDeviceID & Chr(34)
        End If


        Using proc As New Process
            proc.StartInfo = ProcStartInfo
            proc.Start()

            Dim milSecCount As Integer = 45000

            ' Waits at most 45000 ms (45 s). Reading the exit code of a devcon still running then
            ' throws, like an exit code other than 0.
            proc.WaitForExit(milSecCount)
            If proc.ExitCode <> 0 Then Throw New InvalidOperationException("devcon exited with " & proc.ExitCode)
        End Using

        'Kısa süre beklet

        Threading.Thread.Sleep(1000)

    End Sub

#End Region 'Enable/Disable network Adapter

End Class
End Namespace
