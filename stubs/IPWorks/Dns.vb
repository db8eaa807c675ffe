' Stand-in for the commercial nsoftware IPWorks DNS component, with only the members that
' DnsManagement calls. Query asks DNSServer on port 53 for the name's address (A) records through
' the DNS package (MIT) and fills Records with their addresses.
Imports DNS.Protocol
Imports DNS.Protocol.ResourceRecords

Namespace nsoftware.IPWorks
    Public Enum DnsQueryTypes
        qtAddress = 1
    End Enum

    Public Class DNSRecord
        Public Property FieldValue As String
    End Class

    Public Class Dns
        Public Property DNSServer As String
        Public Property QueryType As DnsQueryTypes
        Public ReadOnly Property Records As New List(Of DNSRecord)

        Public Sub Query(name As String)
            Records.Clear()
            Dim response = New Global.DNS.Client.DnsClient(DNSServer).Resolve(name, RecordType.A).Result
            For Each record In response.AnswerRecords.OfType(Of IPAddressResourceRecord)()
                Records.Add(New DNSRecord With {.FieldValue = record.IPAddress.ToString})
            Next
        End Sub
    End Class
End Namespace
