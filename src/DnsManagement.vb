' Resolves fixed host names to IPv4 addresses and keeps the results in public SiteProperties
' fields for other code to read. Each Load function calls TranslateDomainName and stores the first
' address it returns. TranslateDomainName uses either a configured DNS server through the IPWorks
' Dns component or the system resolver. A failed lookup queues a warning onto the display queue
' instead of throwing. Option Compare Text makes the = string comparisons below case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On
Imports System.Net
Imports System.Net.NetworkInformation

Public Class DnsManagement
    Structure SiteProperties
        Dim HostName As String
        Dim DottedAddress As String
    End Structure

    ''' <summary>
    ''' Six empty entries until LoadCMSAddresses reallocates the array to hold only the names that
    ''' resolved.
    ''' </summary>
    Public CMSSites(5) As SiteProperties
    Public WEBSite As SiteProperties
    Public AutoupdateSite As SiteProperties
    Sub New()
        Dim intLoopIndex As Integer

        For intLoopIndex = 0 To CMSSites.GetUpperBound(0)
            CMSSites(intLoopIndex).HostName = ""
            CMSSites(intLoopIndex).DottedAddress = ""
        Next
    End Sub

    Dim lstCMSNames As New List(Of String) From {"cms.winlink.org"}

    Public Function LoadCMSAddresses() As Boolean
        Dim intSiteIndex As Integer
        Dim lstIPAddresses As List(Of String)

        ' Allocates Count+1 slots so every name fits; with one name that gives indexes 0 and 1,
        ' and the unused tail is cut off afterwards.
        ReDim CMSSites(lstCMSNames.Count)
        intSiteIndex = 0
        For Each CMSName As String In lstCMSNames
            lstIPAddresses = TranslateDomainName(CMSName)
            ' Nothing means the lookup threw, and an empty list means no IPv4 record came back;
            ' either way the name is skipped and intSiteIndex stays put, so the next success fills
            ' this slot.
            If lstIPAddresses Is Nothing OrElse lstIPAddresses.Count = 0 Then
                queDisplayQueue.Enqueue("*** WARNING: DNS lookup of '" & CMSName & "' failed.")
            Else
                CMSSites(intSiteIndex) = New SiteProperties
                CMSSites(intSiteIndex).HostName = CMSName
                CMSSites(intSiteIndex).DottedAddress = lstIPAddresses.Item(0)
                intSiteIndex += 1
            End If
        Next
        ' With one success intSiteIndex is 1 and the array keeps one element; with none this is
        ' ReDim to -1, an empty array. True is returned either way, so callers must check the
        ' length.
        ReDim Preserve CMSSites(intSiteIndex - 1)
        Return (True)
    End Function

    Public Function LoadWEBAddress() As Boolean
        Dim lstIPAddresses As List(Of String)

        lstIPAddresses = TranslateDomainName("www.winlink.org")
        If lstIPAddresses Is Nothing OrElse lstIPAddresses.Count = 0 Then
            queDisplayQueue.Enqueue("*** WARNING: DNS lookup of 'www.winlink.org' failed.")
            ' Unlike LoadCMSAddresses, failure is reported through the return value, and WEBSite
            ' is left unchanged.
            Return (False)
        End If
        WEBSite.DottedAddress = lstIPAddresses.Item(0)
        WEBSite.HostName = "www.winlink.org"
        Return (True)
    End Function

    Public Function LoadAutoupdateAddress() As Boolean
        Dim lstIPAddresses As List(Of String)

        lstIPAddresses = TranslateDomainName("autoupdate.winlink.org")
        If lstIPAddresses Is Nothing OrElse lstIPAddresses.Count = 0 Then
            queDisplayQueue.Enqueue("*** WARNING: DNS lookup of 'autoupdate.winlink.org' failed.")
            Return (False)
        End If
        AutoupdateSite.DottedAddress = lstIPAddresses.Item(0)
        AutoupdateSite.HostName = "autoupdate.winlink.org"
        Return (True)
    End Function

    ''' <summary>
    ''' Returns distinct IPv4 address strings in the order received, an empty list when none are
    ''' found, or Nothing when the lookup throws.
    ''' </summary>
    Public Function TranslateDomainName(strDomainName As String) As List(Of String)
        Dim lstIPAddresses As New List(Of String)

        If Not strDNSServer Is Nothing AndAlso Not strDNSServer = "" Then
            Try
                Dim dnsLocalDNS As nsoftware.IPWorks.Dns = New nsoftware.IPWorks.Dns
                ' The keyword GOOGLE, in any case and with surrounding spaces, selects a fixed
                ' public resolver; any other value is passed on as given.
                If strDNSServer.ToUpper.Trim = "GOOGLE" Then
                    dnsLocalDNS.DNSServer = "8.8.8.8"
                Else
                    dnsLocalDNS.DNSServer = strDNSServer
                End If
                dnsLocalDNS.QueryType = nsoftware.IPWorks.DnsQueryTypes.qtAddress
                dnsLocalDNS.Query(strDomainName)
                For Each drItem As nsoftware.IPWorks.DNSRecord In dnsLocalDNS.Records
                    ' A colon marks an IPv6 address, so those values are dropped, along with
                    ' duplicates.
                    If drItem.FieldValue.Contains(":") = False And lstIPAddresses.Contains(drItem.FieldValue) = False Then
                        lstIPAddresses.Add(drItem.FieldValue)
                    End If
                Next
            Catch ex As Exception
                Return (Nothing)
            End Try
        Else
            Try 'Get IPV4 Address
                Dim ip As System.Net.IPHostEntry
                ' GetHostEntry can return both IPv4 and IPv6 entries, so the same filter follows.
                ip = System.Net.Dns.GetHostEntry(strDomainName)
                For Each address As System.Net.IPAddress In ip.AddressList
                    Dim addressString As String = address.ToString
                    If addressString.Contains(":") = False And lstIPAddresses.Contains(addressString) = False Then
                        lstIPAddresses.Add(addressString)
                    End If
                Next
                ip = Nothing
            Catch ex As Exception
                Return (Nothing)
            End Try
        End If
        Return lstIPAddresses
    End Function
End Class
