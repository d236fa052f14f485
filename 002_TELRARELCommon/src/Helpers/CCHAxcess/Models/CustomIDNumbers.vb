' Holds one custom identifier entry as a plain data record with audit fields, which Json.NET and
' .NET serialization can round-trip; it has no logic of its own.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class CustomIDNumbers

        Public Property TimeStampString As String
        ''' <summary>
        ''' Guid is a value type, so it reads as Guid.Empty rather than Nothing when not set.
        ''' </summary>
        Public Property Guid As System.Guid
        Public Property ParentGuid As System.Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTim As Date
        Public Property IsNew As Boolean
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property CustomCd As String
        Public Property CustomValue As String
        Public Property CustomDate As Date
        Public Property DisplaySeqNo As Integer

    End Class
End Namespace
