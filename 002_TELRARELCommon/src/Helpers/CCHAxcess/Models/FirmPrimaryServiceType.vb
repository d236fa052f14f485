' Holds a firm's primary service type, with a name, a description and a display order, alongside
' the shared audit fields and internal and parent IDs.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class FirmPrimaryServiceType

        Public Property TimeStampString As String
        Public Property Guid As System.Guid
        Public Property ParentGuid As System.Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property Description As String
        Public Property DisplaySeqNo As Long
        ''' <summary>
        ''' FirmGuid reads as Guid.Empty when not supplied, since Guid is a value type.
        ''' </summary>
        Public Property FirmGuid As System.Guid
        Public Property Name As String

    End Class
End Namespace
