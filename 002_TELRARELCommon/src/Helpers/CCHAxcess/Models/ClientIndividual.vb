' Plain data model for an individual client record, including a parallel set of spouse fields,
' with no logic of its own. The class is marked for both .NET serialization and Newtonsoft.Json.
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
''' <summary>
''' Serializable lets the runtime serializer persist the compiler-generated backing fields of every
''' auto-property below.
''' </summary>
<Serializable()>
<JsonObject()>
Public Class ClientIndividual

    Public Property TimeStampString As String
    ''' <summary>
    ''' Guid properties are value types, so one that is never set stays Guid.Empty rather than
    ''' Nothing.
    ''' </summary>
    Public Property Guid As Guid
    Public Property ParentGuid As Guid
    Public Property LastUpdatedBy As String
    ''' <summary>
    ''' Date properties likewise default to Date.MinValue when never assigned, so callers cannot
    ''' tell an unset date from a real one by a Nothing check.
    ''' </summary>
    Public Property LastUpdatedDateTime As Date
    Public Property CreatedBy As String
    Public Property CreatedDateTime As Date
    Public Property IsNew As Boolean
    Public Property InternalId As Long
    Public Property ParentInternalId As Long
    Public Property AccountId As Long
    Public Property ClientId As String
    Public Property ClientStatusCode As String
    Public Property ClientTypeCode As String
    Public Property CreatedByStaffId As Long
    Public Property DelinquentFlag As Boolean
    Public Property FiscalPeriod As String
    Public Property OfficeGuid As Guid
    Public Property AcquiredDateTime As Date
    Public Property IsFavorite As Boolean
    Public Property TermDateTime As Date
    Public Property WebPageURL As String
    Public Property ClientSubordinateID As String
    Public Property SubordinateDescription As String
    Public Property ClientSortName As String
    Public Property BusinessUnit As String
    Public Property ShareableFlag As Boolean
    Public Property PrimaryClientFlag As Boolean
    Public Property LastActiveDateTime As Date
    Public Property LastInActiveDateTime As Date
    Public Property LastOnHoldDateTime As Date
    Public Property LastLitigationHoldDateTime As Date
    Public Property ClientClassCd As String
    Public Property ReturnGroupCode As String
    Public Property AttentionText As String
    Public Property SalutationText As String
    Public Property FirmGuid As Guid
    Public Property BusinessUnitGUID As Guid
    Public Property OfficeName As String
    Public Property ClientName As String
    Public Property CorrespondenceName As String
    ''' <summary>
    ''' The array stays Nothing until assigned, so callers must check for Nothing before iterating
    ''' it.
    ''' </summary>
    Public Property CustomIDNumbers As CustomIDNumbers()

    Public Property SpouseSuffixCd As String


    Public Property FirstName As String

    Public Property LastName As String

    Public Property FederalTaxID As String

    Public Property BirthDateTime As Date

    Public Property DeceasedDateTime As Date

    Public Property Occupation As String

    ''' <summary>
    ''' Spouse properties mirror the primary person's name, tax ID, birth, death and occupation
    ''' fields.
    ''' </summary>
    Public Property SpouseFirstName As String

    Public Property SpouseLastName As String

    Public Property SpouseFederalTaxID As String

    Public Property SpouseBirthDateTime As Date

    Public Property SpouseDeceasedDateTime As Date

    Public Property SpouseOccupation As String

    Public Property SuffixCd As String

    Public Property HonorificCd As String

    Public Property MiddleName As String

    Public Property SpouseHonorificCode As String

    Public Property SpouseMiddleName As String

End Class
End Namespace
