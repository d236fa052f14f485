' Carries a fixed set of yes/no conditions about the record being edited, such as add versus edit
' mode, proforma data, version number, return status and several answer values. All thirteen flags
' are given once through the constructor and exposed as read-only properties, so a State cannot
' change after it is built. Being a structure, it is copied by value wherever it is passed.
Imports RalnoRo.WinForms.Base

Namespace TaxProperty.Editor

Public Structure State
    ''' <summary>
    ''' Add and Edit are set independently. Nothing here stops both, or neither, from being True.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property EverRentedYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property HasNoPropertyAddressID As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    ''' <summary>
    ''' Passed in as its own argument. The constructor does not check it against HasProformaData.
    ''' </summary>
    Public ReadOnly Property HasProformaDataAndHasPrevConvertToRentDate As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property PropertyExpenseDocYNAnswerID_IsNotNo As Boolean
    Public ReadOnly Property SharedOwnershipYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxRelationshipID_IsNotOther As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNo_GreaterThan1 As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean

    ''' <summary>
    ''' All thirteen parameters are Booleans taken by position, so swapping two arguments still
    ''' compiles. Callers must keep the declared order.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, EverRentedYNAnswerID_IsNotYes As Boolean, HasNoPropertyAddressID As Boolean, HasProformaData As Boolean, HasProformaDataAndHasPrevConvertToRentDate As Boolean, InclSpouse_IsNo As Boolean, PropertyExpenseDocYNAnswerID_IsNotNo As Boolean, SharedOwnershipYNAnswerID_IsNotYes As Boolean, TaxRelationshipID_IsNotOther As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_GreaterThan1 As Boolean, VersionNoEquals1 As Boolean)

        _Add = Add
        _Edit = Edit
        _EverRentedYNAnswerID_IsNotYes = EverRentedYNAnswerID_IsNotYes
        _HasNoPropertyAddressID = HasNoPropertyAddressID
        _HasProformaData = HasProformaData
        _HasProformaDataAndHasPrevConvertToRentDate = HasProformaDataAndHasPrevConvertToRentDate
        _InclSpouse_IsNo = InclSpouse_IsNo
        _PropertyExpenseDocYNAnswerID_IsNotNo = PropertyExpenseDocYNAnswerID_IsNotNo
        _SharedOwnershipYNAnswerID_IsNotYes = SharedOwnershipYNAnswerID_IsNotYes
        _TaxRelationshipID_IsNotOther = TaxRelationshipID_IsNotOther
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        _VersionNo_GreaterThan1 = VersionNo_GreaterThan1
        _VersionNoEquals1 = VersionNoEquals1

    End Sub

End Structure

End Namespace
