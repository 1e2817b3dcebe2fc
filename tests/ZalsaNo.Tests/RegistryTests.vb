''' <summary>
''' Tests the registry-backed DNS store in DNSregistreySettingsAndTasks: the two automatic pairs
''' selected by a Boolean, the per-SID user pairs, deletion, and the check that validates and
''' gathers both automatic pairs. Every test runs against the temporary registry folder that
''' TestMachine points Mono at. That folder is made once per test process, so stored values carry
''' over from test to test. For this reason, each test that asserts a stored value either writes it
''' first or uses a key that no other test writes.
''' </summary>
Public Class RegistryTests

    ''' <summary>
    ''' Touching TestMachine runs its field initializer, which sets MONO_REGISTRY_PATH before the
    ''' library's first registry access. Mono reads that variable only at first use, so this has to
    ''' come before any store call.
    ''' </summary>
    Public Sub New()
        TestMachine.UseTemporaryStores()
    End Sub

    ''' <summary>
    ''' Two entries is the only size the save methods accept, as RefusesPairsOfOtherThanTwo shows.
    ''' </summary>
    Private Shared Function Pair(ByVal First As String, ByVal Second As String) As Collection(Of String)
        Return New Collection(Of String) From {First, Second}
    End Function

    <Fact>
    Public Sub SavesBuiltInAutomaticPairs()
        ' With no pair given, each mode stores its built-in pair under its own key, so True and
        ' False can be read back separately.
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True))
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False))
        Assert.Equal({"208.67.222.222", "208.67.220.220"}, DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(True))
        Assert.Equal({"208.67.222.123", "208.67.220.123"}, DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(False))
    End Sub

    <Fact>
    Public Sub StrictPairIsForStandardUsersOnly()
        ' The extra True asks for the strict pair, but only the False mode takes it; the True mode
        ' still gets its usual pair, as the reads below show.
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True, True))
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False, True))
        Assert.Equal({"208.67.222.222", "208.67.220.220"}, DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(True))
        Assert.Equal({"199.85.126.30", "199.85.127.30"}, DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(False))
    End Sub

    <Fact>
    Public Sub SavesAndReadsAGivenAutomaticPair()
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True, Pair("127.0.0.5", "127.0.0.6")))
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(True))
    End Sub

    <Fact>
    Public Sub ChecksAndCollectsBothAutomaticPairs()
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True, Pair("127.0.0.5", "127.0.0.6"))
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False, Pair("127.0.0.7", "127.0.0.8"))
        ' The seeded "kept" entry shows that the check appends to the caller's collection rather
        ' than replacing it.
        Dim AutoDNSes As New Collection(Of String) From {"kept"}
        Assert.True(DNSregistreySettingsAndTasks.isAutomaticDNSsettingsInRegistryOK(AutoDNSes))
        ' The True pair comes before the False pair.
        Assert.Equal({"kept", "127.0.0.5", "127.0.0.6", "127.0.0.7", "127.0.0.8"}, AutoDNSes)
        ' Passing Nothing only runs the check, with nothing collected.
        Assert.True(DNSregistreySettingsAndTasks.isAutomaticDNSsettingsInRegistryOK(Nothing))
    End Sub

    <Fact>
    Public Sub CheckFailsOnANonIPv4EntryAndCollectsNothing()
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True, Pair("127.0.0.5", "127.0.0.6"))
        ' "::1" is not IPv4, so the whole check fails. The valid True pair is not collected
        ' either, which shows that both pairs are checked before anything is added.
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False, Pair("127.0.0.7", "::1"))
        Dim AutoDNSes As New Collection(Of String)
        Assert.False(DNSregistreySettingsAndTasks.isAutomaticDNSsettingsInRegistryOK(AutoDNSes))
        Assert.Empty(AutoDNSes)
    End Sub

    <Fact>
    Public Sub DeletesAutomaticPairsAndSucceedsWhenNoneExist()
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(True)
        DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False)
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniSil())
        Assert.Null(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(True))
        Assert.Null(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniOku(False))
        ' With neither pair stored, the check fails.
        Assert.False(DNSregistreySettingsAndTasks.isAutomaticDNSsettingsInRegistryOK(Nothing))
        ' Deleting when nothing is stored still counts as success.
        Assert.True(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniSil())
    End Sub

    <Fact>
    Public Sub SavesReadsAndDeletesAUsersPair()
        Dim SID As String = "S-1-5-21-1000-2000-3000-1001"
        Assert.True(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniKaydet(SID, Pair("127.0.0.5", "127.0.0.6")))
        Assert.Equal({"127.0.0.5", "127.0.0.6"}, DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniOku(SID))
        Assert.True(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniSil(SID))
        Assert.Null(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniOku(SID))
        Assert.True(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniSil(SID))
    End Sub

    <Fact>
    Public Sub RefusesPairsOfOtherThanTwo()
        Dim One As New Collection(Of String) From {"127.0.0.5"}
        Dim Three As New Collection(Of String) From {"127.0.0.5", "127.0.0.6", "127.0.0.7"}
        Assert.False(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False, One))
        ' The cast picks the collection overload, because a bare Nothing could also convert to
        ' Boolean and match the other overload.
        Assert.False(DNSregistreySettingsAndTasks.KullaniciAutomaticDNSAyarlariniKaydet(False, CType(Nothing, Collection(Of String))))
        Assert.False(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniKaydet("S-1-5-21-1", Three))
        ' A refused save stores nothing under that SID.
        Assert.Null(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniOku("S-1-5-21-1"))
    End Sub

    <Fact>
    Public Sub RefusesAnEmptySID()
        Assert.False(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniKaydet("", Pair("127.0.0.5", "127.0.0.6")))
        Assert.Null(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniOku(""))
        ' Nothing is refused like an empty SID.
        Assert.False(DNSregistreySettingsAndTasks.KullaniciDNSAyarlariniSil(Nothing))
    End Sub

End Class
