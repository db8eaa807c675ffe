Imports System.Net
Imports System.Threading
Imports DNS.Server
Imports RMS_Link_Test
Imports Xunit

' Every test that touches strDNSServer or queDisplayQueue stays in this class, which xunit runs
' one test at a time. Each test serves its own records from a DNS server on 127.0.0.1 port 53.
Public Class DnsManagementTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts its own server in Serve, and Dispose stops it.
    ''' </summary>
    Private server As DnsServer

    ''' <summary>
    ''' The records alternate host name and address, so the count must be even; the SeveralRecords
    ''' test passes one name three times.
    ''' </summary>
    Private Sub Serve(ParamArray records As String())
        Dim masterFile As New MasterFile
        For intIndex = 0 To records.Length - 1 Step 2
            masterFile.AddIPAddressResourceRecord(records(intIndex), records(intIndex + 1))
        Next
        server = New DnsServer(masterFile)
        Dim listening As New ManualResetEventSlim
        ' Waiting for the Listening event, for at most 5 seconds, keeps a lookup from running
        ' before the socket on port 53 is bound.
        AddHandler server.Listening, Sub() listening.Set()
        server.Listen(53, IPAddress.Loopback)
        Assert.True(listening.Wait(5000))
        ' Both globals are shared by every test, so each test points lookups at the local server
        ' and clears warnings left by earlier tests.
        strDNSServer = "127.0.0.1"
        queDisplayQueue.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The SystemResolver test never calls Serve, so server can be Nothing here; resetting
        ' strDNSServer sends later lookups back to the system resolver.
        server?.Dispose()
        strDNSServer = ""
    End Sub

    <Fact>
    Public Sub ServedNamesFillTheirSites()
        Serve("cms.winlink.org", "127.0.0.2", "www.winlink.org", "127.0.0.3", "autoupdate.winlink.org", "127.0.0.4")
        Dim dnsManagement As New DnsManagement

        Assert.True(dnsManagement.LoadCMSAddresses())
        Assert.True(dnsManagement.LoadWEBAddress())
        Assert.True(dnsManagement.LoadAutoupdateAddress())

        Dim cmsSite = Assert.Single(dnsManagement.CMSSites)
        Assert.Equal("cms.winlink.org", cmsSite.HostName)
        Assert.Equal("127.0.0.2", cmsSite.DottedAddress)
        Assert.Equal("www.winlink.org", dnsManagement.WEBSite.HostName)
        Assert.Equal("127.0.0.3", dnsManagement.WEBSite.DottedAddress)
        Assert.Equal("autoupdate.winlink.org", dnsManagement.AutoupdateSite.HostName)
        Assert.Equal("127.0.0.4", dnsManagement.AutoupdateSite.DottedAddress)
        ' When all three names resolve, no warning is queued.
        Assert.Empty(queDisplayQueue)
    End Sub

    <Fact>
    Public Sub NamesNotServedQueueWarningsAndKeepOldValues()
        Serve("other.example", "127.0.0.5")
        Dim dnsManagement As New DnsManagement
        dnsManagement.WEBSite.HostName = "old"
        dnsManagement.AutoupdateSite.DottedAddress = "127.0.0.9"

        ' LoadCMSAddresses still returns True when its name is not served and CMSSites stays
        ' empty, while the other two loads return False; the three warnings appear in call order.
        Assert.True(dnsManagement.LoadCMSAddresses())
        Assert.False(dnsManagement.LoadWEBAddress())
        Assert.False(dnsManagement.LoadAutoupdateAddress())

        Assert.Empty(dnsManagement.CMSSites)
        Assert.Equal("old", dnsManagement.WEBSite.HostName)
        Assert.Equal("127.0.0.9", dnsManagement.AutoupdateSite.DottedAddress)
        Assert.Equal({"*** WARNING: DNS lookup of 'cms.winlink.org' failed.",
                      "*** WARNING: DNS lookup of 'www.winlink.org' failed.",
                      "*** WARNING: DNS lookup of 'autoupdate.winlink.org' failed."}, queDisplayQueue.ToArray)
    End Sub

    <Fact>
    Public Sub SeveralRecordsGiveEachAddressOnce()
        Serve("cms.winlink.org", "127.0.0.2", "cms.winlink.org", "127.0.0.3", "cms.winlink.org", "127.0.0.2")

        Assert.Equal({"127.0.0.2", "127.0.0.3"}, New DnsManagement().TranslateDomainName("cms.winlink.org"))
    End Sub

    <Fact>
    Public Sub SystemResolverGivesIPv4AddressesOnly()
        ' No server runs here, so localhost goes to the system resolver; the IPv6 loopback ::1
        ' must not appear in the result.
        strDNSServer = ""

        Assert.Equal({"127.0.0.1"}, New DnsManagement().TranslateDomainName("localhost"))
    End Sub
End Class
