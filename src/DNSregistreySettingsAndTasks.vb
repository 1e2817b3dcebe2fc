' Stores and retrieves pairs of DNS server addresses as registry string values: one pair per user,
' keyed by SID, plus two automatic default pairs, one for administrators and one for standard
' users. Each save method creates any missing keys along the way. Each read method opens them
' read-only and returns a two-item collection, or Nothing when a key is absent. Each delete method
' removes only keys it finds. isAutomaticDNSsettingsInRegistryOK reads both automatic pairs
' through the read method and accepts them only if all four values parse as IPv4 addresses, so the
' defaults must be saved before that check can succeed.
Imports System.Collections.ObjectModel

''' <summary>
''' Keeps DNS pairs in HKLM under SOFTWARE\&lt;DorteDor&gt;\products\DNS-Settings-For-Users. Each
''' user has a subkey named by SID, and the automatic defaults sit under
''' AutomaticDNS4Users\StandardUsers and AutomaticDNS4Users\Administrators. Each key holds the
''' string values DNS1 and DNS2. Every method turns an exception into False or Nothing.
''' </summary>
Public Class DNSregistreySettingsAndTasks
    ''' <summary>
    ''' Used only to build RegRootPath, so it fixes the top of every key path used in this class.
    ''' </summary>
    Private Shared DorteDor As String = "{5835D56F-8930-4754-89B2-6E20B51E02EB}"
    ''' <summary>
    ''' Any change to this path or to DorteDor makes entries written under the old path unreachable
    ''' to every method here.
    ''' </summary>
    Private Shared RegRootPath As String = "SOFTWARE\" & DorteDor & "\products"

    ''' <summary>
    ''' Parent key shared by the per-user SID subkeys and the AutomaticDNSfolder subtree, so a SID
    ''' subkey and the automatic folder are siblings here.
    ''' </summary>
    Private Shared KullanicilarKlasoru As String = "DNS-Settings-For-Users"
    Private Shared AutomaticDNSfolder As String = "AutomaticDNS4Users"
    ''' <summary>
    ''' Despite its name, this holds the relative path AutomaticDNS4Users\StandardUsers, two levels
    ''' below KullanicilarKlasoru, while AutomaticDNSfolder holds just the folder name.
    ''' </summary>
    Private Shared AutomaticDNS4Users As String = AutomaticDNSfolder & "\" & "StandardUsers"
    Private Shared AutomaticDNS4Admins As String = AutomaticDNSfolder & "\" & "Administrators"

    ''' <summary>
    ''' Picks a built-in address pair and hands it to the collection overload. isStrictlyFiltered
    ''' only matters when is4Administrators is False; for administrators the same pair is always
    ''' chosen.
    ''' </summary>
    Public Shared Function KullaniciAutomaticDNSAyarlariniKaydet(is4Administrators As Boolean, Optional isStrictlyFiltered As Boolean = False) As Boolean
        ' Built with exactly two entries on every branch, so the Count check in the overload
        ' always passes for calls coming from here.
        Dim DnsCollection = New Collection(Of String)
        If (is4Administrators = True) Then
            DnsCollection.Add("208.67.222.222")
            DnsCollection.Add("208.67.220.220")
        Else
            If isStrictlyFiltered = True Then
                DnsCollection.Add("199.85.126.30")
                DnsCollection.Add("199.85.127.30")
            Else
                DnsCollection.Add("208.67.222.123")
                DnsCollection.Add("208.67.220.123")
            End If
        End If
        Return KullaniciAutomaticDNSAyarlariniKaydet(is4Administrators, DnsCollection)
    End Function
    ''' <summary>
    ''' Writes DNSler(0) as DNS1 and DNSler(1) as DNS2 under the chosen automatic subkey. The values
    ''' are stored as given, without IPv4 validation, so bad input only surfaces later in
    ''' isAutomaticDNSsettingsInRegistryOK.
    ''' </summary>
    Public Shared Function KullaniciAutomaticDNSAyarlariniKaydet(is4Administrators As Boolean, DNSler As Collection(Of String)) As Boolean
        Try
            If DNSler Is Nothing Then Return False
            ' Anything but exactly two addresses is rejected before the registry is touched, so a
            ' stored pair never has a missing half written by this method.
            If DNSler.Count <> 2 Then Return False
            Dim KullaniciDNSpath As String = RegRootPath & "\" & KullanicilarKlasoru
            Dim SubKeyName As String = AutomaticDNS4Users
            If is4Administrators Then SubKeyName = AutomaticDNS4Admins
            Using regKey As Microsoft.Win32.RegistryKey = ZalsaNo.MM.Registery.OpenRegKey(Microsoft.Win32.RegistryHive.LocalMachine, True, ZalsaNo.MM.Registery.RegisterBitnes.Auto)
                If regKey IsNot Nothing Then
                    ' CreateSubKey opens the key if it already exists and creates it otherwise, so
                    ' saving a second time overwrites DNS1 and DNS2 rather than failing.
                    Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = regKey.CreateSubKey(KullaniciDNSpath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                        'createSubKey sanki eğer yoksa yaratıyor, varsa da zaten dönüyor
                        If userDNScollectionRegkey IsNot Nothing Then
                            ' SubKeyName is a two-level relative path, so this call also creates
                            ' the AutomaticDNSfolder key when it does not yet exist.
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.CreateSubKey(SubKeyName, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    specificUserDNSsettingsRegKey.SetValue("DNS1", DNSler(0), Microsoft.Win32.RegistryValueKind.[String])
                                    specificUserDNSsettingsRegKey.SetValue("DNS2", DNSler(1), Microsoft.Win32.RegistryValueKind.[String])
                                    Return True
                                End If
                            End Using    'Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = 
                        Else
                            Return False
                        End If
                    End Using    'Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = 
                End If
            End Using    'Using regKey As Microsoft.Win32.RegistryKey =
            ' Reached when the key from OpenRegKey or the innermost CreateSubKey is Nothing; both
            ' cases are reported the same way as a missing parent key.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the automatic pair for administrators or standard users as DNS1 then DNS2, or
    ''' Nothing if any key on the path is missing. Only the innermost keys are opened read-only.
    ''' </summary>
    Public Shared Function KullaniciAutomaticDNSAyarlariniOku(is4Administrators As Boolean) As Collection(Of String)
        Try
            Dim DnsCollection = New Collection(Of String)

            Dim KullaniciDNSpath As String = RegRootPath & "\" & KullanicilarKlasoru
            Dim SubKeyName As String = AutomaticDNS4Users
            If is4Administrators Then SubKeyName = AutomaticDNS4Admins
            Using regKey As Microsoft.Win32.RegistryKey = ZalsaNo.MM.Registery.OpenRegKey(Microsoft.Win32.RegistryHive.LocalMachine, True, ZalsaNo.MM.Registery.RegisterBitnes.Auto)
                If regKey IsNot Nothing Then
                    Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(KullaniciDNSpath, False)
                        If userDNScollectionRegkey IsNot Nothing Then
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.OpenSubKey(SubKeyName, False)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    ' The "" default keeps ToString from running on Nothing when a
                                    ' value is missing. If a key has only DNS1, the result is
                                    ' (DNS1, ""), which still has two entries and so passes a
                                    ' Count check.
                                    Dim DNS1 As String = specificUserDNSsettingsRegKey.GetValue("DNS1", "", Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames).ToString()
                                    Dim DNS2 As String = specificUserDNSsettingsRegKey.GetValue("DNS2", "", Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames).ToString()
                                    DnsCollection.Add(DNS1)
                                    DnsCollection.Add(DNS2)
                                    Return DnsCollection
                                End If
                            End Using    'Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = 
                        Else
                            Return Nothing
                        End If
                    End Using    'Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = 
                End If
            End Using    'Using regKey As Microsoft.Win32.RegistryKey =
            ' Also reached when the root key or the automatic subkey does not exist, so callers
            ' cannot tell a missing pair from a missing path.
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes both automatic pairs and their folder but leaves every per-user SID subkey in place.
    ''' It returns True when none of these keys existed, too.
    ''' </summary>
    Public Shared Function KullaniciAutomaticDNSAyarlariniSil() As Boolean
        Try
            Dim KullaniciDNSpath As String = RegRootPath & "\" & KullanicilarKlasoru
            Using regKey As Microsoft.Win32.RegistryKey = ZalsaNo.MM.Registery.OpenRegKey(Microsoft.Win32.RegistryHive.LocalMachine, True, ZalsaNo.MM.Registery.RegisterBitnes.Auto)
                If regKey IsNot Nothing Then
                    Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(KullaniciDNSpath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                        If userDNScollectionRegkey IsNot Nothing Then
                            ' Each key is opened first only to test that it exists, because
                            ' DeleteSubKey on a missing name throws and would turn the whole call
                            ' into False.
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.OpenSubKey(AutomaticDNS4Users, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    userDNScollectionRegkey.DeleteSubKey(AutomaticDNS4Users)
                                End If
                            End Using
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.OpenSubKey(AutomaticDNS4Admins, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    userDNScollectionRegkey.DeleteSubKey(AutomaticDNS4Admins)
                                End If
                            End Using    'Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey =
                            ' The folder is deleted last because DeleteSubKey throws on a key that
                            ' still has subkeys. If any other subkey remained under it, the call
                            ' would throw and the method would return False after having already
                            ' deleted both pairs.
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.OpenSubKey(AutomaticDNSfolder, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    userDNScollectionRegkey.DeleteSubKey(AutomaticDNSfolder)
                                End If
                            End Using
                        End If
                    End Using    'Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = 
                End If
            End Using    'Using regKey As Microsoft.Win32.RegistryKey =
            ' True means no exception occurred, not that something was deleted.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Succeeds only if both automatic pairs exist and all four values are IPv4 addresses.
    ''' AutoDNSes is appended to, never cleared or replaced, and only on success. Its new items are
    ''' the administrator pair first, then the standard pair: four items added, as (admin DNS1,
    ''' admin DNS2, standard DNS1, standard DNS2). Passing Nothing performs the check alone.
    ''' </summary>
    Public Shared Function isAutomaticDNSsettingsInRegistryOK(ByRef AutoDNSes As Collection(Of String)) As Boolean
        Try
            Dim RegAvantaj As Collection(Of String) = KullaniciAutomaticDNSAyarlariniOku(True)
            If RegAvantaj Is Nothing Then Return False
            If RegAvantaj.Count <> 2 Then Return False
            ' An empty string from a missing value fails here, so a half-written pair makes the
            ' whole check return False.
            For Each registrySetting As String In RegAvantaj
                If IsValidIPV4address(registrySetting) = False Then Return False
            Next

            Dim RegNonAvantaj As Collection(Of String) = KullaniciAutomaticDNSAyarlariniOku(False)
            If RegNonAvantaj Is Nothing Then Return False
            If RegNonAvantaj.Count <> 2 Then Return False
            For Each registrySetting As String In RegNonAvantaj
                If IsValidIPV4address(registrySetting) = False Then Return False
            Next


            ' Filling happens only after both pairs passed, so a failed check leaves the caller's
            ' collection untouched.
            If AutoDNSes IsNot Nothing Then
                For i As Integer = 0 To RegAvantaj.Count - 1 Step 1
                    AutoDNSes.Add(RegAvantaj(i))
                Next
                For i As Integer = 0 To RegNonAvantaj.Count - 1 Step 1
                    AutoDNSes.Add(RegNonAvantaj(i))
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Accepts a string only if it parses as an address of the InterNetwork family. IPv6 text
    ''' parses but is rejected; Nothing or unparsable text returns False.
    ''' </summary>
    Private Shared Function IsValidIPV4address(ipAddress As String) As Boolean
        Try
            ' The parsed value from TryParse is discarded, so the string is parsed a second time
            ' by Parse below; Parse cannot throw here because TryParse has already succeeded on
            ' the same text.
            If Net.IPAddress.TryParse(ipAddress, Nothing) Then
                Dim address = Net.IPAddress.Parse(ipAddress)
                If address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    ' Here, need the ipAddress need to be an IPv4 address.
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Per-user counterpart of the automatic save: same two-item rule and same DNS1/DNS2 layout,
    ''' stored under a subkey named by SID directly below KullanicilarKlasoru.
    ''' </summary>
    Public Shared Function KullaniciDNSAyarlariniKaydet(SID As String, DNSler As Collection(Of String)) As Boolean
        Try
            If DNSler Is Nothing Then Return False
            If DNSler.Count <> 2 Then Return False
            ' Checked after the collection checks, so an empty SID with a bad collection also
            ' returns False.
            If String.IsNullOrEmpty(SID) Then Return False
            Dim KullaniciDNSpath As String = RegRootPath & "\" & KullanicilarKlasoru
            Using regKey As Microsoft.Win32.RegistryKey = ZalsaNo.MM.Registery.OpenRegKey(Microsoft.Win32.RegistryHive.LocalMachine, True, ZalsaNo.MM.Registery.RegisterBitnes.Auto)
                If regKey IsNot Nothing Then
                    Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = regKey.CreateSubKey(KullaniciDNSpath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                        'createSubKey sanki eğer yoksa yaratıyor, varsa da zaten dönüyor
                        If userDNScollectionRegkey IsNot Nothing Then
                            ' The SID is used verbatim as the subkey name and CreateSubKey accepts
                            ' paths, so a SID containing a backslash would produce nested keys.
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.CreateSubKey(SID, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    specificUserDNSsettingsRegKey.SetValue("DNS1", DNSler(0), Microsoft.Win32.RegistryValueKind.[String])
                                    specificUserDNSsettingsRegKey.SetValue("DNS2", DNSler(1), Microsoft.Win32.RegistryValueKind.[String])
                                    Return True
                                End If
                            End Using    'Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = 
                        Else
                            Return False
                        End If
                    End Using    'Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = 
                End If
            End Using    'Using regKey As Microsoft.Win32.RegistryKey =
            ' Also reached when the SID subkey could not be created, matching the automatic save.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Per-user counterpart of KullaniciAutomaticDNSAyarlariniOku, with the same "" defaults for
    ''' missing values and Nothing for any missing key.
    ''' </summary>
    Public Shared Function KullaniciDNSAyarlariniOku(SID As String) As Collection(Of String)
        Try
            If String.IsNullOrEmpty(SID) Then Return Nothing
            Dim DnsCollection = New Collection(Of String)
            Dim KullaniciDNSpath As String = RegRootPath & "\" & KullanicilarKlasoru
            Using regKey As Microsoft.Win32.RegistryKey = ZalsaNo.MM.Registery.OpenRegKey(Microsoft.Win32.RegistryHive.LocalMachine, True, ZalsaNo.MM.Registery.RegisterBitnes.Auto)
                If regKey IsNot Nothing Then
                    Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(KullaniciDNSpath, False)
                        If userDNScollectionRegkey IsNot Nothing Then
                            ' The SID key is opened read-only; a user with no saved pair yields
                            ' Nothing rather than an empty collection.
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.OpenSubKey(SID, False)
                                If specificUserDNSsettingsRegKey IsNot Nothing Then
                                    Dim DNS1 As String = specificUserDNSsettingsRegKey.GetValue("DNS1", "", Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames).ToString()
                                    Dim DNS2 As String = specificUserDNSsettingsRegKey.GetValue("DNS2", "", Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames).ToString()
                                    DnsCollection.Add(DNS1)
                                    DnsCollection.Add(DNS2)
                                    Return DnsCollection
                                End If
                            End Using    'Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = 
                        Else
                            Return Nothing
                        End If
                    End Using    'Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = 
                End If
            End Using    'Using regKey As Microsoft.Win32.RegistryKey =
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes one user's SID subkey if present. It returns True when the key or its parent is
    ''' absent, and False only on an exception, for example when the SID key has subkeys of its own.
    ''' </summary>
    Public Shared Function KullaniciDNSAyarlariniSil(SID As String) As Boolean
        Try
            If String.IsNullOrEmpty(SID) Then Return False
            Dim KullaniciDNSpath As String = RegRootPath & "\" & KullanicilarKlasoru
            Using regKey As Microsoft.Win32.RegistryKey = ZalsaNo.MM.Registery.OpenRegKey(Microsoft.Win32.RegistryHive.LocalMachine, True, ZalsaNo.MM.Registery.RegisterBitnes.Auto)
                If regKey IsNot Nothing Then
                    Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(KullaniciDNSpath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                        If userDNScollectionRegkey IsNot Nothing Then
                            ' The existence test closes its handle when its Using block ends,
                            ' before DeleteSubKey runs on the name.
                            Dim exists As Boolean = False
                            Using specificUserDNSsettingsRegKey As Microsoft.Win32.RegistryKey = userDNScollectionRegkey.OpenSubKey(SID, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                                exists = (specificUserDNSsettingsRegKey IsNot Nothing)
                            End Using
                            ' Skipping the delete for a missing key avoids the exception
                            ' DeleteSubKey raises for a nonexistent name.
                            If exists Then userDNScollectionRegkey.DeleteSubKey(SID)
                        End If
                    End Using    'Using userDNScollectionRegkey As Microsoft.Win32.RegistryKey = 
                End If
            End Using    'Using regKey As Microsoft.Win32.RegistryKey =
            ' As in the automatic delete, True reports that no exception occurred, not that a key
            ' was removed.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
