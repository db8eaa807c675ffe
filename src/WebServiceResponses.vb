' Defines the JSON shapes of web service responses, plus a generic helper that converts them to
' and from JSON text with DataContractJsonSerializer. Only properties marked DataMember are
' written or read, under their property names.
Option Explicit On
Option Strict On
Imports System.Runtime.Serialization
Imports System.ServiceModel.Web

<DataContract()>
Public Class WebServiceResponse

    <DataMember()>
    Public Property ErrorCode As Integer

    <DataMember()>
    Public Property ErrorMessage As String

    <DataMember()>
    Public Property ServerName As String
End Class

<DataContract()>
Public Class CmsAvailabilityResponse
    Inherits WebServiceResponse

    <DataMember()>
    Public Property ServerOnline As Boolean

    <DataMember()>
    Public Property DatabaseOnline As Boolean

    <DataMember()>
    Public Property TelentServerOnline As Boolean

End Class

''' <summary>
''' T is limited to reference types so DeSerialize can use TryCast.
''' </summary>
Public NotInheritable Class JsonSerializer(Of T As Class)
    Public Shared Function Serialize(ByVal instance As T) As String
        Dim serializer = New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(T))

        Using memoryStream = New System.IO.MemoryStream()
            serializer.WriteObject(memoryStream, instance)
            Return System.Text.Encoding.UTF8.GetString(memoryStream.ToArray)
        End Using
    End Function

    Public Shared Function DeSerialize(ByVal json As String) As T
        Using memoryStream = New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(json))
            Dim serializer = New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(T))
            ' TryCast yields Nothing if the object read is not a T; malformed JSON makes
            ' ReadObject throw, and nothing here catches it.
            Return TryCast(serializer.ReadObject(memoryStream), T)
        End Using
    End Function
End Class
