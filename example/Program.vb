Imports RMS_Link_Test

' Usage: Example [DNS server: address, GOOGLE or empty for the system resolver] [CMS availability JSON]
Module Program
    Sub Main(args As String())
        ' The first argument sets the shared DNS server before any lookup runs; with no arguments
        ' strDNSServer keeps its empty default, so the system resolver is used.
        If args.Length > 0 Then strDNSServer = args(0)
        Dim dnsManagement As New DnsManagement
        ' A failed lookup does not stop the run: it queues a warning, which is printed below after
        ' the site lines, and that site keeps its earlier values.
        dnsManagement.LoadCMSAddresses()
        dnsManagement.LoadWEBAddress()
        dnsManagement.LoadAutoupdateAddress()
        For Each site In dnsManagement.CMSSites
            Console.WriteLine("CMS site: " & site.HostName & " " & site.DottedAddress)
        Next
        Console.WriteLine("WEB site: " & dnsManagement.WEBSite.HostName & " " & dnsManagement.WEBSite.DottedAddress)
        Console.WriteLine("Autoupdate site: " & dnsManagement.AutoupdateSite.HostName & " " & dnsManagement.AutoupdateSite.DottedAddress)
        ' Draining the shared queue here prints every warning from the three loads, in the order
        ' they were queued.
        While queDisplayQueue.Count > 0
            Console.WriteLine(queDisplayQueue.Dequeue())
        End While
        If args.Length > 1 Then
            ' A second argument is read as JSON and written back out, so any field the round trip
            ' drops shows up in the output.
            Dim response = JsonSerializer(Of CmsAvailabilityResponse).DeSerialize(args(1))
            Console.WriteLine(JsonSerializer(Of CmsAvailabilityResponse).Serialize(response))
        End If
    End Sub
End Module
