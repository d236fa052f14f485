' Data models for JSON exchanged with a client service: office and phone records, a request that
' posts one phone for a client, a result summary with record counts, and a paged search request
' with its response. Each class is marked Serializable and JsonObject and has no JsonProperty
' names, so Json.NET writes every public property under its own name, and renaming a property
' changes its key in the JSON. ClientPhone is the only type with behaviour: its full constructor
' backs Clone, and Equals compares the same fields one by one.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models

    <Serializable>
    <JsonObject>
    Public Class ClientOffice

        Public Property TimeStampString As String
        Public Property Guid As Guid
        Public Property ParentGuid As Guid
        Public Property LastUpdatedBy As String
        ''' <summary>
        ''' Date here and DateTime in ClientPhone are the same .NET type, so values move between the
        ''' two classes without conversion.
        ''' </summary>
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property BillingName As String
        ''' <summary>
        ''' Json.NET leaves a property at its default when the payload omits it, so BusinessUnits,
        ''' OfficeAddress and OfficePhone can be Nothing after deserialization and need a check
        ''' before use.
        ''' </summary>
        Public Property BusinessUnits As BusinessUnit()
        Public Property DisplaySeqNo As Integer
        Public Property EmailDisclosureNote As String
        Public Property EmailDisclosureNoteFormat As String
        Public Property EmailID As String
        Public Property FirmEmailDisclosureNote As String
        Public Property FirmGuid As Guid
        Public Property FirmRegionGuid As Guid
        Public Property FirmRegionName As String
        Public Property IsPrimary As Boolean
        Public Property IsSelectedForAssociation As Boolean
        Public Property Name As String
        Public Property OfficeAddress As OfficeAddress
        Public Property OfficePhone As OfficePhone
        Public Property Status As String
        Public Property UILabelSettings As String
        Public Property UseFirmNoteFlag As Boolean
        Public Property WebPageURL As String

    End Class

    <Serializable>
    <JsonObject>
    Public Class ClientPhone
        Implements IEquatable(Of ClientPhone)
        Implements ICloneable

        Public property TimeStampString As String
        Public property Guid As Guid
        Public property ParentGuid As Guid
        Public property LastUpdatedBy As String
        Public property LastUpdatedDateTime As DateTime
        Public property CreatedBy As String
        Public property CreatedDateTime As DateTime
        Public property IsNew as Boolean
        Public property InternalId As Long
        Public property ParentInternalId As Long
        Public property Number As String
        Public property Extension As string
        Public property PhoneType As string
        Public property CountryCode As String
        Public property IsSIPNumber As Boolean
        Public property IsPrimary As Boolean
        Public property EmployeePlanSubEntityTypeCd as string

        ''' <summary>
        ''' When a public parameterless constructor exists, Json.NET uses it and then fills each
        ''' property through its setter, so the seventeen-argument constructor is not used while
        ''' reading JSON.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Each argument is assigned to the property of the same name, and Clone calls this
        ''' constructor by position. If a parameter is reordered or added, Clone must be changed to
        ''' match. Adjacent parameters of the same type, such as number and extension (both String),
        ''' can be swapped without a compile error.
        ''' </summary>
        Public Sub New(timeStampString As String,guid As Guid,parentGuid As Guid,lastUpdatedBy As String,lastUpdatedDateTime As DateTime,createdBy As String,createdDateTime As DateTime,isNew As Boolean,internalId As Long,parentInternalId As Long,number As String,extension As string,phoneType As string,countryCode As String,isSIPNumber As Boolean,isPrimary As Boolean,employeePlanSubEntityTypeCd As string)
            Me.TimeStampString = timeStampString
            Me.Guid = guid
            Me.ParentGuid = parentGuid
            Me.LastUpdatedBy = lastUpdatedBy
            Me.LastUpdatedDateTime = lastUpdatedDateTime
            Me.CreatedBy = createdBy
            Me.CreatedDateTime = createdDateTime
            Me.IsNew = isNew
            Me.InternalId = internalId
            Me.ParentInternalId = parentInternalId
            Me.Number = number
            Me.Extension = extension
            Me.PhoneType = phoneType
            Me.CountryCode = countryCode
            Me.IsSIPNumber = isSIPNumber
            Me.IsPrimary = isPrimary
            Me.EmployeePlanSubEntityTypeCd = employeePlanSubEntityTypeCd
        End Sub


        ''' <summary>
        ''' Returns False for Nothing, and AndAlso stops there before any member of other is read.
        ''' The dates are compared with DateTime.Compare, which looks only at ticks, so two values
        ''' with equal ticks but a different Kind count as equal. CountryCode is part of this
        ''' comparison, so two phones that differ only there are not equal.
        ''' </summary>
        Public Overloads Function Equals(other As ClientPhone) as Boolean Implements System.IEquatable(Of ClientPhone).Equals
            Return Not other Is Nothing AndAlso
                GeneralHelpers.ExactMatch(TimeStampString, other.TimeStampString) AndAlso
                   Guid.Equals(other.Guid) AndAlso
                   ParentGuid.Equals(other.ParentGuid) AndAlso
                   GeneralHelpers.ExactMatch(LastUpdatedBy, other.LastUpdatedBy) AndAlso
                   DateTime.Compare(LastUpdatedDateTime, other.LastUpdatedDateTime) = 0 AndAlso
                   GeneralHelpers.ExactMatch(CreatedBy, other.CreatedBy) AndAlso
                   DateTime.Compare(CreatedDateTime, other.CreatedDateTime) = 0 AndAlso
                   IsNew = other.IsNew AndAlso
                   InternalId = other.InternalId AndAlso
                   ParentInternalId = other.ParentInternalId AndAlso
                   GeneralHelpers.ExactMatch(Number, other.Number) AndAlso
                   GeneralHelpers.ExactMatch(Extension, other.Extension) AndAlso
                   GeneralHelpers.ExactMatch(PhoneType, other.PhoneType) AndAlso
                   GeneralHelpers.ExactMatch(CountryCode, other.CountryCode) AndAlso
                   IsSIPNumber = other.IsSIPNumber AndAlso
                   IsPrimary = other.IsPrimary AndAlso
                   GeneralHelpers.ExactMatch(EmployeePlanSubEntityTypeCd, other.EmployeePlanSubEntityTypeCd)
        End Function

        ''' <summary>
        ''' Builds a new instance from all seventeen properties, the same ones Equals compares.
        ''' Every property is a String, Guid, DateTime, Long or Boolean, so setting a property on
        ''' the copy never changes the original. Clone returns Object, so callers cast it back with
        ''' DirectCast(x, ClientPhone).
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New ClientPhone(TimeStampString,Guid,ParentGuid,LastUpdatedBy,LastUpdatedDateTime,CreatedBy,CreatedDateTime,
                                   IsNew,InternalId,ParentInternalId,Number,Extension,PhoneType,
                                   CountryCode,IsSIPNumber,IsPrimary,EmployeePlanSubEntityTypeCd)
        End Function
    End Class

    <Serializable>
    <JsonObject>
    Public Class ClientPhoneRequest

        Public Property ClientPhone As ClientPhone()
        Public Property ClientId As String
        Public Property ClientSubordinateId As String
        ''' <summary>
        ''' The given phone is stored by reference as the only element of a new one-item array, so
        ''' later changes to that object still show through this request. ClientSubordinateId is set
        ''' to String.Empty instead of being left as Nothing, so Json.NET writes an empty string
        ''' rather than null.
        ''' </summary>
        Public Sub New(clientPhone As ClientPhone, clientId As String)
            Me.ClientPhone = new ClientPhone(){clientPhone}
            Me.ClientId = clientId
            Me.ClientSubordinateId = string.Empty
        End Sub


    End Class

    <Serializable>
    <JsonObject>
    Public Class ClientResponse

        Public Property DetailedErrorMessage As String
        Public Property ErrorReport As ClientErrorReport
        ''' <summary>
        ''' FailedRecordCount and SucceededRecordCount are independent Long values, and nothing in
        ''' this code ties them to each other or gives a meaning to SucceededLevel.
        ''' </summary>
        Public Property FailedRecordCount As Long
        Public Property Message As String
        Public Property SucceededLevel As Integer
        Public Property SucceededRecordCount As Long

    End Class

    <Serializable>
    <JsonObject>
    Public Class ClientSearchItem
        Public Property ClientId As String
        Public Property ClientSubordinateID As String
        Public Property ClientName As String
        ''' <summary>
        ''' The three codes are Integer, so a payload with non-numeric text in any of them makes
        ''' Json.NET throw during deserialization instead of keeping the raw text.
        ''' </summary>
        Public Property ClientTypeCode As Integer
        Public Property ClientStatusCode As Integer
        Public Property ClientClassCd As Integer
        Public Property OfficeName As String
        Public Property BusinessUnit As String
        Public Property ClientGuid As Guid
        Public Property ClientSortName As String

    End Class

    <Serializable>
    <JsonObject>
    Public Class ClientSearchRequest

        Public Property DeleteFlag As Boolean
        Public Property Filters As Filter()
        ''' <summary>
        ''' PageIndex and PageSize are sent as given. Nothing here checks their range or fixes
        ''' whether the first page is zero or one.
        ''' </summary>
        Public Property PageIndex As Integer
        Public Property PageSize As Integer
        Public Property RecordCountRequired As Boolean

    End Class

    <Serializable>
    <JsonObject>
    public Class ClientSearchResponse

        Public Property ClientList As ClientSearchItem()
        ''' <summary>
        ''' TotalRecordCount is a separate field from the length of ClientList, and nothing here
        ''' keeps the two in step. Count the returned rows with ClientList.Length, after checking
        ''' that ClientList is not Nothing.
        ''' </summary>
        Public Property TotalRecordCount As Long

    End Class

End Namespace
