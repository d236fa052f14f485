' Holds a snapshot of eleven Boolean flags for the editor, fixed at construction. Each property is
' a read-only auto-property set only in the constructor, so a changed condition needs a new State
' value. Being a Structure, it is copied on assignment, and its default value has every flag
' False.
#Region " " 'Options

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region " Imports "


#End Region

Namespace TaxDependent.Editor

Public Structure State
    ''' <summary>
    ''' Add and Edit are independent flags; nothing here stops both being True or both being False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property HouseholdDaysNot0OrGreaterThan364 As Boolean
    Public ReadOnly Property HouseholdYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IsProformaAndHasPrevYearData As Boolean
    Public ReadOnly Property IsProformaAndIsNotPlaceholderSocialSecurityNo As Boolean
    Public ReadOnly Property TaxRelationshipID_IsNotOther As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property USCitizenYNAnswerID_IsNotNo As Boolean

    ''' <summary>
    ''' Parameters share the properties' names, so Me. is needed to assign the property rather than
    ''' the parameter to itself. All eleven must be passed, in this order, with no defaults.
    ''' </summary>
    Public Sub New(Add As Boolean, 
                   Edit As Boolean, 
                   GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes As Boolean, 
                   HasProformaData As Boolean, 
                   HouseholdDaysNot0OrGreaterThan364 As Boolean, 
                   HouseholdYNAnswerID_IsNotYes As Boolean, 
                   IsProformaAndHasPrevYearData As Boolean, 
                   IsProformaAndIsNotPlaceholderSocialSecurityNo As Boolean, 
                   TaxRelationshipID_IsNotOther As Boolean, 
                   TaxReturnStatusID_IsFinal As Boolean, 
                   USCitizenYNAnswerID_IsNotNo As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes = GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes
        Me.HasProformaData = HasProformaData
        Me.HouseholdDaysNot0OrGreaterThan364 = HouseholdDaysNot0OrGreaterThan364
        Me.HouseholdYNAnswerID_IsNotYes = HouseholdYNAnswerID_IsNotYes
        Me.IsProformaAndHasPrevYearData = IsProformaAndHasPrevYearData
        Me.IsProformaAndIsNotPlaceholderSocialSecurityNo = IsProformaAndIsNotPlaceholderSocialSecurityNo
        Me.TaxRelationshipID_IsNotOther = TaxRelationshipID_IsNotOther
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.USCitizenYNAnswerID_IsNotNo = USCitizenYNAnswerID_IsNotNo
    End Sub

End Structure

End Namespace
