Imports RMS_Link_Test
Imports Xunit

Public Class JsonSerializerTests
    <Fact>
    Public Sub RoundTripKeepsInheritedMembers()
        ' The round trip must keep every member that was set, and the JSON key must keep the
        ' property's spelling "TelentServerOnline".
        Dim response As New CmsAvailabilityResponse With {.ErrorCode = 7, .ServerName = "cms", .TelentServerOnline = True}

        Dim json = JsonSerializer(Of CmsAvailabilityResponse).Serialize(response)
        Dim copy = JsonSerializer(Of CmsAvailabilityResponse).DeSerialize(json)

        Assert.Contains("""TelentServerOnline"":true", json)
        Assert.Equal(7, copy.ErrorCode)
        Assert.Equal("cms", copy.ServerName)
        Assert.True(copy.TelentServerOnline)
    End Sub
End Class
