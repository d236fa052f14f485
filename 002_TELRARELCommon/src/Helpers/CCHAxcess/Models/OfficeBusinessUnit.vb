' Links an office to a business unit, holding both sides' Guids and names, a selection flag and
' the audit fields shared by the other records.
Namespace Helpers.CCHAxcess.Models
    <Serializable()>
    <Newtonsoft.Json.JsonObject>
    Public Class OfficeBusinessUnit
        Public Property TimeStampString As String
        Public Property Guid As System.Guid
        Public Property ParentGuid As System.Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property BusinessUnitGuid As System.Guid
        Public Property BusinessUnitName As String
        ''' <summary>
        ''' Defaults to False when not set.
        ''' </summary>
        Public Property IsSelectedForAssociation As Boolean
        ''' <summary>
        ''' A separate Long from InternalId; nothing in this class ties the two values together.
        ''' </summary>
        Public Property OfficeBusinessUnitIntID As Long
        Public Property OfficeGuid As System.Guid
        Public Property OfficeName As String
    End Class
End Namespace
