' Holds one email address record tied to a parent record by ParentGuid and ParentInternalId, with
' created and updated audit stamps, and is serialized through Json.NET attributes. Equality is
' value-based over every property, and Clone builds a fresh instance through the full constructor.
' The constructor, Equals and Clone each list the properties, so they must stay in step. Because
' strings are immutable and the other members are value types, a clone shares no mutable state
' with its source.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable>
    <JsonObject>
    Public Class ClientEmail
        Implements IEquatable(Of ClientEmail)
        Implements ICloneable

#Region "Properties"
        ''' <summary>
        ''' Equals checks each property below and Clone copies each one; adding a property means
        ''' extending the full constructor, Equals and Clone together, or clones will drop it and
        ''' equality will ignore it.
        ''' </summary>
        Public Property TimeStampString As String
        Public Property Guid As Guid
        Public Property ParentGuid As Guid
        Public Property LastUpdatedBy As String
        Public Property LastUpdatedDateTime As DateTime
        Public Property CreatedBy As String
        Public Property CreatedDateTime As DateTime
        Public Property IsNew As Boolean
        Public Property InternalId As Long
        Public Property ParentInternalId As Long
        Public Property EmailAddress As String
        Public Property EmailType As String
        Public Property Status As Boolean
        Public Property IsPrimary As Boolean
        Public Property EmployeePlanSubEntityTypeCd As String
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Leaves every property at its type default, giving an empty instance for serializers and
        ''' for callers that set properties afterward.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Clone passes arguments by position, so reordering or inserting parameters here must be
        ''' mirrored in Clone, or same-typed values such as the two Guids or the string fields would
        ''' be swapped.
        ''' </summary>
        Public Sub New(ByVal timeStampString As String, ByVal guid As Guid, ByVal parentGuid As Guid, ByVal lastUpdatedBy As String, ByVal lastUpdatedDateTime As DateTime, ByVal createdBy As String, ByVal createdDateTime As DateTime, ByVal isNew As Boolean, ByVal internalId As Long, ByVal parentInternalId As Long, ByVal emailAddress As String, ByVal emailType As String, ByVal status As Boolean, ByVal isPrimary As Boolean, ByVal employeePlanSubEntityTypeCd As String)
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
            Me.EmailAddress = emailAddress
            Me.EmailType = emailType
            Me.Status = status
            Me.IsPrimary = isPrimary
            Me.EmployeePlanSubEntityTypeCd = employeePlanSubEntityTypeCd
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Performs a field-by-field comparison of the two objects, exact match on the strings and Guids.
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns>Boolean</returns>
        Overloads Function Equals(ByVal other As ClientEmail) As Boolean Implements IEquatable(Of ClientEmail).Equals
            ' A Nothing argument skips every check and reaches the final False.
            If other IsNot Nothing Then
                If GeneralHelpers.ExactMatch(Me.TimeStampString, other.TimeStampString) Then
                    If Me.Guid.Equals(other.Guid) Then
                        ' DateTime.Compare looks only at ticks, so two timestamps with equal ticks
                        ' but a different Kind still count as equal.
                        If Me.ParentGuid.Equals(other.ParentGuid) AndAlso
                           GeneralHelpers.ExactMatch(Me.LastUpdatedBy, other.LastUpdatedBy) AndAlso
                           DateTime.Compare(Me.LastUpdatedDateTime, other.LastUpdatedDateTime) = 0 AndAlso
                           GeneralHelpers.ExactMatch(Me.CreatedBy, other.CreatedBy) AndAlso
                           DateTime.Compare(Me.CreatedDateTime, other.CreatedDateTime) = 0 AndAlso
                           Me.IsNew = other.IsNew AndAlso
                           Me.InternalId = other.InternalId AndAlso
                           Me.ParentInternalId = other.ParentInternalId AndAlso
                           GeneralHelpers.ExactMatch(Me.EmailAddress, other.EmailAddress) AndAlso
                           GeneralHelpers.ExactMatch(Me.EmailType, other.EmailType) AndAlso
                           Me.Status = other.Status AndAlso
                           Me.IsPrimary = other.IsPrimary Then
                            If GeneralHelpers.ExactMatch(Me.EmployeePlanSubEntityTypeCd, other.EmployeePlanSubEntityTypeCd) Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        Function Clone() As Object Implements ICloneable.Clone
            ' The result is typed as Object, so callers must cast it back to ClientEmail.
            Return New ClientEmail(Me.TimeStampString, Me.Guid, Me.ParentGuid, Me.LastUpdatedBy, Me.LastUpdatedDateTime, Me.CreatedBy, Me.CreatedDateTime, Me.IsNew, Me.InternalId, Me.ParentInternalId, Me.EmailAddress, Me.EmailType, Me.Status, Me.IsPrimary, Me.EmployeePlanSubEntityTypeCd)
        End Function
#End Region

    End Class

End Namespace
