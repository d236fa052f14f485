' A plain data holder for one phone record. It carries its own identifiers, the parent's Guid and
' internal id, audit fields, and number details. The Newtonsoft attributes let it be read and
' written as a JSON object.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models

  <Serializable, JsonObject>
  Public Class Phone

    Public Property TimeStampString As String
    Public Property Guid As Guid
    Public Property ParentGuid As Guid
    Public Property LastUpdatedBy As String
    Public Property LastUpdatedDateTime As Date
    Public Property CreatedBy As String
    Public Property CreatedDateTime As Date
    Public Property InternalId As Long
    Public Property ParentInternalId As Long
    Public Property Number As String
    Public Property Extension As String
    Public Property PhoneType As String
    Public Property CountryCode As String
    Public Property IsSIPNumber As Boolean
    Public Property IsPrimary As Boolean
    Public Property EmployeePlanSubEntityTypeCd As String

    ''' <summary>
    ''' The empty constructor lets a deserializer create the object first and then fill each
    ''' settable property.
    ''' </summary>
    Public Sub New()

    End Sub
  End Class
End Namespace
