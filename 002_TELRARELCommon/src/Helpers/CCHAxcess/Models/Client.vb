' Describes client data in a shape that Newtonsoft.Json can read and write. Client groups one
' individual with correspondence and residential addresses, a home email and a business phone.
' ClientAddress holds a full address record, and ClientAddressRequest wraps a single address with
' its client id. ClientAddress adds value equality over its properties and a copy built through
' its full constructor, so a caller can keep a copy, edit the original and test whether it
' differs. The full constructor, Clone and Equals each list the same properties, so a new property
' must be added to all three to be copied and compared.
Namespace Helpers.CCHAxcess.Models

    ''' <summary>
    ''' Plain container with no serialization attributes, and each part stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Public Class Client
        Public Property ClientIndividual As ClientIndividual
        Public Property CorrespondenceAddress As ClientAddress
        Public Property [ResidentialAddress] As ClientAddress
        Public Property HomeEmail As ClientEmail
        Public Property BusinessPhone As ClientPhone
    End Class

    ''' <summary>
    ''' Every member is a String, Guid, Date, Long or Boolean, and none of these can be changed in
    ''' place through another reference, so a copy made by Clone shares no mutable state with its
    ''' source.
    ''' </summary>
    <Serializable()>
    <Newtonsoft.Json.JsonObjectAttribute()>
    Public Class ClientAddress
        Implements IEquatable(Of ClientAddress)
        Implements ICloneable

        Public Property TimeStampString As String
        Public Property Guid As Guid
        Public Property ParentGuid As Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As Date
        Public Property CreatedBy As String
        Public Property CreatedDateTime As Date
        Public Property IsNew As Boolean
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
        ''' <summary>
        ''' Leaves every property at its default value (Nothing strings, empty Guids, Date.MinValue,
        ''' zero, False), which gives deserializers and callers an empty instance to fill.
        ''' </summary>
        Public Sub New()
            'do nothing
        End Sub
        ''' <summary>
        ''' Assigns all 24 properties by position. Many neighbouring parameters are strings, so
        ''' swapping two arguments still compiles and silently moves data between fields.
        ''' </summary>
        Public Sub New(timeStampString As String, guid As Guid, parentGuid As Guid, lastUpdatedBy As String, lastUpdatedDateTime As Date, createdBy As String, createdDateTime As Date, isNew As Boolean, internalId As Long, parentInternalId As Long, addressLine1 As String, addressLine2 As String, addressLine3 As String, city As String, country As String, postalCode As String, stateOrRegion As String, addressType As String, isMailingAddress As Boolean, isPrimary As Boolean, employeePlanSubEntityTypeCd As String, stateCode As String, aptOrSuiteNo As String, countryName As String)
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
            Me.AddressLine1 = addressLine1
            Me.AddressLine2 = addressLine2
            Me.AddressLine3 = addressLine3
            Me.City = city
            Me.Country = country
            Me.PostalCode = postalCode
            Me.StateOrRegion = stateOrRegion
            Me.AddressType = addressType
            Me.IsMailingAddress = isMailingAddress
            Me.IsPrimary = isPrimary
            Me.EmployeePlanSubEntityTypeCd = employeePlanSubEntityTypeCd
            Me.StateCode = stateCode
            Me.AptOrSuiteNo = aptOrSuiteNo
            Me.CountryName = countryName
        End Sub
        ''' <summary>
        ''' Nothing compares unequal. Every property is compared, so two addresses that differ
        ''' in any property, StateCode included, are unequal. Dates must match to the tick, because
        ''' Date.Compare has to return 0.
        ''' </summary>
        Public Overloads Function Equals(other As ClientAddress) As Boolean Implements IEquatable(Of ClientAddress).Equals
            ' AndAlso stops at the first mismatch, and the Nothing check comes first so no member
            ' of other is read when other is Nothing. As an overload, this method runs for callers
            ' that hold a ClientAddress and for IEquatable-aware collections, while a call through
            ' Object uses the inherited Equals.
            Return (other IsNot Nothing AndAlso
                 GeneralHelpers.ExactMatch(TimeStampString, other.TimeStampString) AndAlso
                 Guid.Equals(other.Guid) AndAlso
                 ParentGuid.Equals(other.ParentGuid) AndAlso
                 GeneralHelpers.ExactMatch(LastUpdatedBy, other.LastUpdatedBy) AndAlso
                 Date.Compare(LastUpdatedDateTime, other.LastUpdatedDateTime) = 0 AndAlso
                  GeneralHelpers.ExactMatch(CreatedBy, other.CreatedBy) AndAlso
                  Date.Compare(CreatedDateTime, other.CreatedDateTime) = 0 AndAlso
                                             IsNew = other.IsNew AndAlso
                                             InternalId = other.InternalId AndAlso
                                             ParentInternalId = other.ParentInternalId AndAlso
                                             GeneralHelpers.ExactMatch(AddressLine1, other.AddressLine1) AndAlso
                                             GeneralHelpers.ExactMatch(AddressLine2, other.AddressLine2) AndAlso
                                             GeneralHelpers.ExactMatch(AddressLine3, other.AddressLine3) AndAlso
                                             GeneralHelpers.ExactMatch(City, other.City) AndAlso
                                             GeneralHelpers.ExactMatch(Country, other.Country) AndAlso
                                             GeneralHelpers.ExactMatch(PostalCode, other.PostalCode) AndAlso
                                             GeneralHelpers.ExactMatch(StateOrRegion, other.StateOrRegion) AndAlso
                                             GeneralHelpers.ExactMatch(AddressType, other.AddressType) AndAlso
                                             IsMailingAddress = other.IsMailingAddress AndAlso
                                             IsPrimary = other.IsPrimary AndAlso
                                             GeneralHelpers.ExactMatch(EmployeePlanSubEntityTypeCd, other.EmployeePlanSubEntityTypeCd) AndAlso
                                             GeneralHelpers.ExactMatch(StateCode, other.StateCode) AndAlso
                                             GeneralHelpers.ExactMatch(AptOrSuiteNo, other.AptOrSuiteNo) AndAlso
                                             GeneralHelpers.ExactMatch(CountryName, other.CountryName)
            )
        End Function

        ''' <summary>
        ''' Passes the properties in the same order as the full constructor's parameters, so each
        ''' value lands in its own field. The caller receives Object and must cast the result back
        ''' to ClientAddress.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New ClientAddress(Me.TimeStampString, Me.Guid, Me.ParentGuid, Me.LastUpdatedBy, Me.LastUpdatedDateTime, Me.CreatedBy, Me.CreatedDateTime, Me.IsNew, Me.InternalId, Me.ParentInternalId, Me.AddressLine1, Me.AddressLine2, Me.AddressLine3, Me.City, Me.Country, Me.PostalCode, Me.StateOrRegion, Me.AddressType, Me.IsMailingAddress, Me.IsPrimary, Me.EmployeePlanSubEntityTypeCd, Me.StateCode, Me.AptOrSuiteNo, Me.CountryName)
        End Function

    End Class

    ''' <summary>
    ''' Request body that sends addresses for one client, and its constructor always wraps exactly
    ''' one address.
    ''' </summary>
    <Serializable()>
    <Newtonsoft.Json.JsonObjectAttribute()>
    Public Class ClientAddressRequest
        ''' <summary>
        ''' The property is an array although the constructor puts one element in it, so the
        ''' serialized form is a list of addresses.
        ''' </summary>
        Public Property ClientAddress() As ClientAddress()
        Public Property ClientId() As String
        Public Property ClientSubordinateId() As String
        ''' <summary>
        ''' Passing Nothing for clientAddress still gives a one-element array that holds Nothing.
        ''' </summary>
        Public Sub New(clientAddress As ClientAddress, clientId As String)
            Me.ClientAddress = New ClientAddress() {clientAddress}
            Me.ClientId = clientId
            ' Set to an empty string rather than left Nothing, so Newtonsoft.Json writes an empty
            ' value for it instead of null.
            Me.ClientSubordinateId = String.Empty
        End Sub

    End Class


End Namespace
