' Plain data shape for one address record. It is mapped to and from JSON through Newtonsoft's
' default public-property mapping and is also marked for .NET serialization.
Namespace Helpers.CCHAxcess.Models
    <Serializable()> <Newtonsoft.Json.JsonObject()>
    Public Class Address
        Public Property TimeStampString As String
        ''' <summary>
        ''' Guid is bracketed as the property name, and its type is written as System.Guid so it is
        ''' not taken to mean the property itself.
        ''' </summary>
        Public Property [Guid] As System.Guid
        Public Property ParentGuid As System.Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As DateTime
        Public Property CreatedBy As String
        Public Property CreatedDateTime As DateTime
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property AddressLine1 As String
        Public Property AddressLine2 As String
        Public Property AddressLine3 As String
        Public Property City As String
        Public Property Country As String
        Public Property PostalCode As String
        Public Property StateOrRegion As String
        Public Property AddressType As String
        Public Property IsMailingAddress As Boolean
        Public Property IsPrimary As Boolean
        Public Property EmployeePlanSubEntityTypeCd As String
        Public Property StateCode As String
        Public Property AptOrSuiteNo As String
        Public Property CountryName As String
    End Class
End Namespace
