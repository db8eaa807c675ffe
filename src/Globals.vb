Public Module Globals
    ' Messages waiting for the user's display.
    Public queDisplayQueue As New Queue(Of String)
    ' DNS server for lookups: an address, "GOOGLE", or empty for the system resolver.
    Public strDNSServer As String = ""
End Module
