' Carries descriptive information about one tax return as plain strings: office, business unit,
' year, identifiers, type, status and related names. It is marked both for .NET serialization and
' for Json.NET so it can be stored or transmitted as an object. The only constructor fills all
' twelve properties at once.
Imports Newtonsoft.Json

Namespace Helpers.CCHAxcess.Models
    <Serializable()> _
    <JsonObject>
    Public Class TaxReturnInfo
        Public Property OfficeName As String
        Public Property BusinessUnitName As String
        ''' <summary>
        ''' Year values are kept as strings, so any format checking or numeric use happens
        ''' elsewhere.
        ''' </summary>
        Public Property TaxYear As String
        Public Property ReturnID As String
        Public Property ReturnGroupName As String
        Public Property ReturnType As String
        Public Property Description As String
        Public Property Signer As String
        Public Property ClientName As String
        Public Property YearEnd As String
        Public Property ReturnConfigurationSetName As String
        Public Property ReturnStatus As String
        ''' <summary>
        ''' Assigns the arguments by position, so callers must pass the twelve strings in exactly
        ''' this order. Swapping two of them compiles without error because every parameter is a
        ''' String.
        ''' </summary>
        Public Sub New(officeName As String, businessUnitName As String, taxYear As String, returnID As String, returnGroupName As String, returnType As String, description As String, signer As String, clientName As String, yearEnd As String, returnConfigurationSetName As String, returnStatus As String)
            Me.OfficeName = officeName
            Me.BusinessUnitName = businessUnitName
            Me.TaxYear = taxYear
            Me.ReturnID = returnID
            Me.ReturnGroupName = returnGroupName
            Me.ReturnType = returnType
            Me.Description = description
            Me.Signer = signer
            Me.ClientName = clientName
            Me.YearEnd = yearEnd
            Me.ReturnConfigurationSetName = returnConfigurationSetName
            Me.ReturnStatus = returnStatus
        End Sub
    End Class
End Namespace
