' Carries one business unit record as plain serializable properties: audit stamps, the unit's own
' and parent identifiers, its display order, its email disclosure-note settings and its office
' links. There is no logic. With the JsonObject attribute in its default opt-out mode,
' Newtonsoft.Json reads and writes every public property by name.
Namespace Helpers.CCHAxcess.Models

    <Serializable()>
    <Newtonsoft.Json.JsonObjectAttribute()>
    Public Class BusinessUnit
        Public Property TimeStampString As String
        Public Property Guid As Guid
        Public Property ParentGuid As Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property BusinessUnitGUID As Guid
        Public Property DefaultFlg As Boolean
        Public Property Description As String
        Public Property DisplaySeqNo As Integer
        Public Property EmailDisclosureNote As String
        Public Property EmailDisclosureNoteFormat As String
        Public Property FirmEmailDisclosureNote As String
        Public Property IsSelectedForAssociation As Boolean
        Public Property Name As String
        ''' <summary>
        ''' Stays Nothing unless a caller or deserializer sets it, so code that loops over it must
        ''' check for that first.
        ''' </summary>
        Public Property OfficeBusinessUnitList As OfficeBusinessUnit()
        Public Property UseFirmNoteFlag As Boolean

    End Class

End Namespace
