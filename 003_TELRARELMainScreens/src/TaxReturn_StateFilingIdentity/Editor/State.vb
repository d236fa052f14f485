' Holds a fixed set of nine boolean flags describing the editor's situation, such as add or edit
' mode, final return status and missing identification for the taxpayer or spouse.
Namespace TaxReturn_StateFilingIdentity.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoStateFilingIdentity_IsAllSpouse As Boolean
    Public ReadOnly Property HasNoStateFilingIdentity_IsAllTaxPayer As Boolean
    Public ReadOnly Property IdentityTypeID_IsNoIdentification As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property SpouseIdentityTypeID_IsNoIdentification As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean


    ''' <summary>
    ''' Arguments map one to one, in order, onto the read-only properties, which can be set only
    ''' here. Because this is a Structure, a default instance has every flag False.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoStateFilingIdentity_IsAllSpouse As Boolean, ByVal HasNoStateFilingIdentity_IsAllTaxPayer As Boolean, ByVal IdentityTypeID_IsNoIdentification As Boolean, ByVal IsNotValidNationality As Boolean, ByVal SpouseIdentityTypeID_IsNoIdentification As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoStateFilingIdentity_IsAllSpouse = HasNoStateFilingIdentity_IsAllSpouse
        Me.HasNoStateFilingIdentity_IsAllTaxPayer = HasNoStateFilingIdentity_IsAllTaxPayer
        Me.IdentityTypeID_IsNoIdentification = IdentityTypeID_IsNoIdentification
        Me.IsNotValidNationality = IsNotValidNationality
        Me.SpouseIdentityTypeID_IsNoIdentification = SpouseIdentityTypeID_IsNoIdentification
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1

    End Sub

End Structure

End Namespace
