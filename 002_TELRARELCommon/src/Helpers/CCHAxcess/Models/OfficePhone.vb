' Groups an office's phone numbers with a Guid for the primary phone type, plus the shared audit
' fields and internal and parent IDs.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class OfficePhone

        Public Property TimeStampString As String
        Public Property Guid As System.Guid
        Public Property ParentGuid As System.Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property PrimaryPhoneTypeGuid As System.Guid
        ''' <summary>
        ''' Stays Nothing unless assigned or filled in by deserialization.
        ''' </summary>
        Public Property Phones As Phone()

    End Class
End Namespace
