' Groups an office's addresses under the shared audit fields and internal and parent IDs, with
' Guids marking the mailing and primary address types.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class OfficeAddress

        Public Property TimeStampString As String
        Public Property Guid As System.Guid
        Public Property ParentGuid As System.Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        ''' <summary>
        ''' Unset Guid fields read as Guid.Empty, not Nothing.
        ''' </summary>
        Public Property MailingAddrTypeGuid As System.Guid
        Public Property PrimaryAddrTypeGuid As System.Guid
        Public Property Addresses As Address()

    End Class
End Namespace
