' Holds an immutable set of ten Boolean flags about the editor, covering add or edit mode, answers
' that are not Yes, whether a spouse is excluded, nationality, pro forma cases, final status and
' version 1. The properties are read-only, so the only way to set them is through the constructor.
Namespace TaxReturn_FEIE.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property FEIEYNAnswerIDComboBox_IsNotYes As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property IsProformaFEIE As Boolean
    Public ReadOnly Property IsProformaSpouseFEIE As Boolean
    Public ReadOnly Property SpouseFEIEYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean

    ''' <summary>
    ''' All ten parameters are positional Booleans. Swapping two arguments at a call site still
    ''' compiles but silently assigns the wrong flags, so callers must follow this exact order.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, FEIEYNAnswerIDComboBox_IsNotYes As Boolean, InclSpouse_IsNo As Boolean, IsNotValidNationality As Boolean, IsProformaFEIE As Boolean, IsProformaSpouseFEIE As Boolean, SpouseFEIEYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.FEIEYNAnswerIDComboBox_IsNotYes = FEIEYNAnswerIDComboBox_IsNotYes
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.IsNotValidNationality = IsNotValidNationality
        Me.IsProformaFEIE = IsProformaFEIE
        Me.IsProformaSpouseFEIE = IsProformaSpouseFEIE
        Me.SpouseFEIEYNAnswerID_IsNotYes = SpouseFEIEYNAnswerID_IsNotYes
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1
    End Sub
End Structure
End Namespace
